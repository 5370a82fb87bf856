Partial Public Class OptionsDialog

    Private OptionsPropertyGrid As System.Windows.Forms.PropertyGrid
    Private appset As SidePropertyGrid
    Private NumSides As Integer

    Private TSSides(0) As System.Windows.Forms.PropertyGrid
    Private FirstClick As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.Text = "Tombstone Manager"

    End Sub

    Private Sub UpdateDefinition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateDefinition.Click
        NumSides = CInt(Numberofsides.Text)
        ' Preserve keeps the grids already made. Zero sides gives an empty array, and non-numeric
        ' text makes CInt throw.
        ReDim Preserve TSSides(NumSides - 1)
        ' The height grows 500 per side; for example, 3 sides gives 148 + 1500 = 1648.
        ClientSize = New System.Drawing.Size(682, 148 + NumSides * 500)
        Dim cnt As Integer
        ' Grids are added only on the first click, so later clicks resize the form but add no
        ' grids.
        If FirstClick Then
            For cnt = 1 To NumSides
                TSSides(cnt - 1) = New PropertyGrid
                TSSides(cnt - 1).Size = New System.Drawing.Size(300, 300)
                appset = New SidePropertyGrid(CInt(cnt))
                TSSides(cnt - 1).SelectedObject = appset
                TSSides(cnt - 1).Location = New Point(25 + 350 * (cnt - 1), 100)
                TSSides(cnt - 1).CollapseAllGridItems()
                Me.Controls.Add(TSSides(cnt - 1))
            Next
            FirstClick = False
        End If
    End Sub

End Class
