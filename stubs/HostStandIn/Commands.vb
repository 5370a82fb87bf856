' Stand-in for the host: the AddIn object through which add-ins register commands and receive
' their clicks. One AddIn serves every add-in; each add-in tells its commands apart by its cookie.
Namespace EspritCommands

    Public Class Command
        Public Property Id As Integer
        Public Property Cookie As Integer
        Public Property UserId As Integer
        Public Property Name As String
    End Class

    Public Class AddIn
        Public Event OnCommand(ByVal Cookie As Integer, ByVal UserId As Integer)
        Public Event OnCommandUI(ByVal Cookie As Integer, ByVal UserId As Integer, ByRef Enabled As Boolean, ByRef Checked As Boolean)
        Public Event OnContextHelp(ByVal Cookie As Integer, ByVal UserId As Integer)

        Public ReadOnly Property Commands As New List(Of Command)
        Private lastCookie As Integer
        Private lastId As Integer

        Public Function GetCookie() As Integer
            lastCookie += 1
            Return lastCookie
        End Function

        Public Function AddCommand(ByVal Cookie As Integer, ByVal UserId As Integer, ByVal Name As String) As Integer
            lastId += 1
            Commands.Add(New Command With {.Id = lastId, .Cookie = Cookie, .UserId = UserId, .Name = Name})
            Return lastId
        End Function

        Public Sub DeleteCommand(ByVal CommandId As Integer)
            If Commands.RemoveAll(Function(c) c.Id = CommandId) = 0 Then
                Throw New ArgumentException("No command " & CommandId)
            End If
        End Sub

        ''' <summary>What the host does when the user clicks the command.</summary>
        Public Sub Click(ByVal command As Command)
            RaiseEvent OnCommand(command.Cookie, command.UserId)
        End Sub

        ''' <summary>What the host asks before it draws the command's button.</summary>
        Public Sub QueryState(ByVal command As Command, ByRef enabled As Boolean, ByRef checked As Boolean)
            enabled = True
            checked = False
            RaiseEvent OnCommandUI(command.Cookie, command.UserId, enabled, checked)
        End Sub
    End Class

End Namespace
