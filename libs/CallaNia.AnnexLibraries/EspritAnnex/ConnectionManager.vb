Namespace EspritAnnex

    ''' <summary>
    ''' Raises the add-in's events from the host's: connect and disconnect, a document opened
    ''' (also the one already open at connect), a document closed, and the host shutting down.
    ''' </summary>
    Public Class ConnectionManager
        Implements IConnectionManager

        Public Event AddInConnect(ByVal espritApplication As Esprit.Application) Implements IConnectionManager.AddInConnect
        Public Event AddInDisconnect() Implements IConnectionManager.AddInDisconnect
        Public Event DocumentClosed(ByVal espritIsShuttingDown As Boolean) Implements IConnectionManager.DocumentClosed
        Public Event DocumentInitialize(ByVal espritDocument As Esprit.Document, ByVal fileName As String) Implements IConnectionManager.DocumentInitialize
        Public Event EspritApplicationShutdown() Implements IConnectionManager.EspritApplicationShutdown

        ''' <summary>
        ''' WithEvents attaches the Handles methods below whenever this field is assigned and
        ''' detaches them when it is set to Nothing.
        ''' </summary>
        Private WithEvents espritApplication As Esprit.Application

        ''' <summary>
        ''' The steps run in a fixed order. The application is stored first so host events are
        ''' handled. ActiveApplication is set before any handler runs, so handlers can write to the
        ''' output window. AddInConnect is raised next, and the document already open then gets the
        ''' same DocumentInitialize as one opened later.
        ''' </summary>
        Public Sub Connect(ByVal application As Esprit.Application) Implements IConnectionManager.Connect
            espritApplication = application
            OutputWindowUtilitiesActive.ActiveApplication = application
            RaiseEvent AddInConnect(application)
            If application.Document IsNot Nothing Then
                RaiseEvent DocumentInitialize(application.Document, application.Document.FileName)
            End If
        End Sub

        ''' <summary>
        ''' The event is raised before the field is cleared, so host events are still handled while
        ''' AddInDisconnect handlers run; clearing the field then stops them.
        ''' </summary>
        Public Sub Disconnect() Implements IConnectionManager.Disconnect
            RaiseEvent AddInDisconnect()
            espritApplication = Nothing
        End Sub

        ''' <summary>
        ''' The document passed on is the application's current Document when the event arrives, and
        ''' the file name comes from the host's event.
        ''' </summary>
        Private Sub espritApplication_AfterDocumentOpen(ByVal FileName As String) Handles espritApplication.AfterDocumentOpen
            RaiseEvent DocumentInitialize(espritApplication.Document, FileName)
        End Sub

        Private Sub espritApplication_AfterDocumentClose(ByVal ShuttingDown As Boolean) Handles espritApplication.AfterDocumentClose
            ' The host's shutting-down flag is passed on unchanged, so handlers can tell a normal
            ' close from one caused by shutdown.
            RaiseEvent DocumentClosed(ShuttingDown)
        End Sub

        Private Sub espritApplication_BeforeShutdown() Handles espritApplication.BeforeShutdown
            RaiseEvent EspritApplicationShutdown()
        End Sub

    End Class

End Namespace
