Imports System.Globalization
Imports Extensibility

''' <summary>
''' Base of every add-in's Connect class. The host connects the add-in through this class: it
''' keeps the host's main window, makes the add-in's resources follow the host's language and
''' hands the application to the add-in's ConnectionManager, which raises the add-in's events.
''' </summary>
Public MustInherit Class EspritAddIn
    Implements IDTExtensibility2

    Private Shared _applicationWindow As IWin32Window

    ''' <summary>The host's main window, as owner of the add-ins' dialogs; Nothing without one.</summary>
    Public Shared ReadOnly Property ApplicationWindow As IWin32Window
        Get
            Return _applicationWindow
        End Get
    End Property

    Protected MustOverride ReadOnly Property ConnectionManager As IConnectionManager
    Public MustOverride ReadOnly Property Description As String
    Public MustOverride ReadOnly Property FriendlyName As String
    Public MustOverride ReadOnly Property Name As String
    Public MustOverride ReadOnly Property OutputWindowTraceLevel As TraceLevel
    Protected MustOverride Property PreviousLanguage As Integer?
    Protected MustOverride Property ResourcesCulture As CultureInfo

    ''' <summary>How the host loads the add-in; registration passes the same value.</summary>
    Protected Overridable ReadOnly Property LoadBehavior As Integer
        Get
            Return 1
        End Get
    End Property

    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
        Dim espritApplication As Esprit.Application = CType(Application, Esprit.Application)
        _applicationWindow = NativeWindow.FromHandle(New IntPtr(espritApplication.HWND))

        ' The host shows its texts in the UI language of its thread; the add-in's texts follow.
        Dim language As Integer = CultureInfo.CurrentUICulture.LCID
        If Not PreviousLanguage.HasValue OrElse PreviousLanguage.Value <> language Then
            PreviousLanguage = language
        End If
        ResourcesCulture = CultureInfo.GetCultureInfo(language)

        ConnectionManager.Connect(espritApplication)
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection
        ConnectionManager.Disconnect()
        _applicationWindow = Nothing
    End Sub

End Class
