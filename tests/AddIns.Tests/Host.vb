Imports System.IO
Imports Extensibility
Imports Xunit

' The add-ins keep shared state, as in the host, where each is connected once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Connects an add-in to a stand-in application the way the host does.</summary>
Friend Class Host
    Implements IDisposable

    Friend ReadOnly App As New Esprit.Application With {.TempDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())}
    Friend ReadOnly AddIn As IDTExtensibility2
    Friend ReadOnly Dialogs As New List(Of String)

    Friend Sub New(ByVal progId As String, Optional ByVal document As String = Nothing)
        AddIn = CType(CreateObject(progId), IDTExtensibility2)
        AddIn.OnConnection(App, ext_ConnectMode.ext_cm_AfterStartup, Nothing, Nothing)
        If document IsNot Nothing Then App.OpenDocument(Data(document))
    End Sub

    Friend Shared Function Data(ByVal name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name)
    End Function

    Friend Function Command(ByVal name As String) As EspritCommands.Command
        Return App.AddIn.Commands.Single(Function(c) c.Name = name)
    End Function

    ''' <summary>Clicks the command; dialogs it opens are read and closed.</summary>
    Friend Sub Click(ByVal name As String)
        Using New Runner.DialogWatcher(AddressOf Dialogs.Add)
            App.AddIn.Click(Command(name))
        End Using
    End Sub

    Friend Function Enabled(ByVal name As String) As Boolean
        Dim isEnabled, isChecked As Boolean
        App.AddIn.QueryState(Command(name), isEnabled, isChecked)
        Return isEnabled
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        App.Quit()
        AddIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        If Directory.Exists(App.TempDir) Then Directory.Delete(App.TempDir, True)
    End Sub

End Class
