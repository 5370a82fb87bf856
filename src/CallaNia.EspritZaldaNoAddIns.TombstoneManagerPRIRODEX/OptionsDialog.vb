Partial Public Class OptionsDialog

    Private OptionsPropertyGrid As System.Windows.Forms.PropertyGrid
    Private sideSettings As SidePropertyGrid
    Private NumSides As Integer

    Private TSSides(0) As System.Windows.Forms.PropertyGrid

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.Text = "Tombstone Manager"

    End Sub

    Private Sub UpdateDefinition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateDefinition.Click
        ' Empty or non-numeric text leaves the definition as it is.
        If Not Integer.TryParse(Numberofsides.Text, NumSides) Then
            Return
        End If
        ' Each click makes the grids anew for the count entered.
        For Each grid As PropertyGrid In TSSides
            If grid IsNot Nothing Then grid.Dispose()
        Next
        ' Zero sides gives an empty array.
        ReDim Preserve TSSides(NumSides - 1)
        ' The grids stand side by side, 350 apart, so the width grows 350 per side; for example,
        ' 3 sides gives 1050.
        ClientSize = New System.Drawing.Size(Math.Max(682, 350 * NumSides), 448)
        Dim cnt As Integer
        ' A grid for each side.
        For cnt = 1 To NumSides
            TSSides(cnt - 1) = New PropertyGrid
            TSSides(cnt - 1).Size = New System.Drawing.Size(300, 300)
            sideSettings = New SidePropertyGrid(cnt)
            TSSides(cnt - 1).SelectedObject = sideSettings
            TSSides(cnt - 1).Location = New Point(25 + 350 * (cnt - 1), 100)
            TSSides(cnt - 1).CollapseAllGridItems()
            Me.Controls.Add(TSSides(cnt - 1))
        Next
    End Sub

End Class
