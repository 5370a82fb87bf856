''' <summary>
''' Turns the host's application and document events into the add-in's events. EspritAddIn calls
''' Connect when the host connects the add-in and Disconnect when it lets it go.
''' </summary>
Public Interface IConnectionManager
    Event AddInConnect(ByVal espritApplication As Esprit.Application)
    Event AddInDisconnect()
    Event DocumentClosed(ByVal espritIsShuttingDown As Boolean)
    Event DocumentInitialize(ByVal espritDocument As Esprit.Document, ByVal fileName As String)
    Event EspritApplicationShutdown()

    Sub Connect(ByVal espritApplication As Esprit.Application)
    Sub Disconnect()
End Interface
