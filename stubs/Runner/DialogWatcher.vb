' Stand-in for the host's user: while it is in use, every modal dialog that opens is reported
' (its title, and its message or the contents of its fields) and closed, as a user who reads it
' and presses OK or closes it.
Imports System.Reflection

Public Class DialogWatcher
    Implements IDisposable

    Private ReadOnly report As Action(Of String)
    Private WithEvents timer As New Timer With {.Interval = 100}

    Public Sub New(ByVal report As Action(Of String))
        Me.report = report
        timer.Start()
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
            ' A message box draws its message itself; its form keeps the text in a field.
            Dim messageField As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim message As String = If(messageField Is Nothing, String.Join(", ", Fields(dialog)), CStr(messageField.GetValue(dialog)))
            report("[dialog] " & dialog.Text & ": " & message.Replace(vbCrLf, " / "))
            dialog.Close()
        Next
    End Sub

    Private Shared Iterator Function Fields(ByVal parent As Control) As IEnumerable(Of String)
        For Each child As Control In parent.Controls
            If TypeOf child Is TextBoxBase OrElse TypeOf child Is ComboBox Then
                Yield child.Name & "=" & child.Text
            End If
            For Each field As String In Fields(child)
                Yield field
            Next
        Next
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class
