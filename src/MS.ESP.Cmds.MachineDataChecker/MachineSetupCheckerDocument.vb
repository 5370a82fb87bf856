Imports CallaNia.AnnexLibraries.EspritAnnex

Partial Public Class MachineSetupChecker

    ''' <summary>
    ''' Checks the machine setup of a document as it opens; every result reaches the host's output
    ''' window as it is logged, its message type as the trace level.
    ''' </summary>
    Public Sub New(ByVal document As Esprit.Document)
        Me.New(document.Application, New LogManager(), document.FileName)
        AddHandler _LogManager.NewMessageAdded, AddressOf LogManager_NewMessageAdded
        DoCheck()
    End Sub

    ''' <summary>Lets go of the log and the application.</summary>
    Public Sub OnDisconnect()
        RemoveHandler _LogManager.NewMessageAdded, AddressOf LogManager_NewMessageAdded
        _Application = Nothing
    End Sub

    Private Sub LogManager_NewMessageAdded(ByRef record As LogRecord)
        Dim level() As TraceLevel = {TraceLevel.Info, TraceLevel.Warning, TraceLevel.Error}
        OutputWindowUtilities.WriteTrace(_Application, level(record.MessageType), record.CheckItem & " " & record.Message)
    End Sub

End Class
