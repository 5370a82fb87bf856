''' <summary>A user at the keyboard: each modal dialog that shows up gets the next of the given actions.</summary>
Friend Class DialogUser
    Implements IDisposable

    Private ReadOnly actions As Queue(Of Action(Of Form))
    Private WithEvents timer As New Timer With {.Interval = 100}

    Friend Sub New(ByVal ParamArray actions() As Action(Of Form))
        Me.actions = New Queue(Of Action(Of Form))(actions)
        timer.Start()
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
        ' The action runs from the message loop, so a dialog it opens gets the next action.
        If dialog IsNot Nothing AndAlso actions.Count > 0 Then dialog.BeginInvoke(actions.Dequeue(), dialog)
    End Sub

    Friend Shared Function Field(ByVal dialog As Form, ByVal name As String) As Control
        Return dialog.Controls.Find(name, True).Single()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class
