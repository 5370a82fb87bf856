' Hooks the add-in into Esprit over COM. A connection manager, made on first read of
' ConnectionManager, raises the events that drive its lifetime. On connect, a shared
' AddInApplication is built and initialized, and other classes reach Esprit through
' Connect.AddInApp. On disconnect or Esprit shutdown, it is disposed and cleared.
Imports System.Runtime.InteropServices
Imports CallaNia.AnnexLibraries
Imports CallaNia.AnnexLibraries.EspritAnnex

<ProgId("TombstoneManagerPRIRODEX.Connect"), ComVisible(True), ClassInterface(ClassInterfaceType.None), Guid("2B90B902-38B0-412F-97E8-8B4CD251C8AE")> _
Public NotInheritable Class Connect
    Inherits EspritAddIn

#Region "COM Registration"
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        ' Runs when the assembly is registered for COM and passes the type with the friendly name
        ' and description from the resources.
        Call AddInRegistrationUtilities.RegisterEspritAddIn(t, _
                                                            My.Resources.AddInFriendlyName, _
                                                             My.Resources.AddInDescription, _
                                                             1)
    End Sub
#End Region

#Region "Data Members"
    ''' <summary>
    ''' Shared, so the command and utility classes reach the running add-in here; it is Nothing
    ''' before connect and after disconnect.
    ''' </summary>
    Friend Shared AddInApp As AddInApplication
#End Region

#Region "ConnectionManager Events"
    Private WithEvents _ConnectionManager As IConnectionManager

    Private Sub _ConnectionManager_AddInConnect(ByVal espritApplication As Esprit.Application) Handles _ConnectionManager.AddInConnect
        ' AddInApp is assigned before Initialize runs, so code reached from Initialize can already
        ' use Connect.AddInApp.
        AddInApp = New AddInApplication(espritApplication)
        AddInApp.Initialize()
    End Sub

    Private Sub _ConnectionManager_AddInDisconnect() Handles _ConnectionManager.AddInDisconnect
        ' Both this handler and the shutdown handler go through Disconnect, so the cleanup stays
        ' in one place.
        Call Disconnect()
    End Sub

    Private Sub _ConnectionManager_DocumentClosed(ByVal espritIsShuttingDown As Boolean) Handles _ConnectionManager.DocumentClosed
        'Not used, but you can put code here upon document being closed
    End Sub

    Private Sub _ConnectionManager_DocumentInitialize(ByVal espritDocument As Esprit.Document, ByVal fileName As String) Handles _ConnectionManager.DocumentInitialize
        'Not used, but you can put code here upon document being opened
    End Sub

    Private Sub _ConnectionManager_EspritApplicationShutdown() Handles _ConnectionManager.EspritApplicationShutdown
        Call Disconnect()
    End Sub
#End Region

#Region "Properties"
    Protected Overrides ReadOnly Property ConnectionManager() As IConnectionManager
        Get
            If Me._ConnectionManager Is Nothing Then
                ' Assigning the WithEvents field is what hooks up the handlers above, so no
                ' connection events arrive until the base class first reads this property.
                Me._ConnectionManager = New EspritAnnex.ConnectionManager()
            End If
            Return Me._ConnectionManager
        End Get
    End Property


#Region "AddInPropertyDialog Properties"

    Public Overrides ReadOnly Property Description() As String
        Get
            Return My.Resources.AddInDescription
        End Get
    End Property

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return My.Resources.AddInFriendlyName
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Name
        End Get
    End Property

    Public Overrides ReadOnly Property OutputWindowTraceLevel() As TraceLevel
        Get
            Return My.Settings.OutputWindowTraceLevel
        End Get
    End Property

    Protected Overrides Property PreviousLanguage() As Integer?
        Get
            Dim language As Integer
            ' The setting is kept as a string: "12" reads back as 12, while an empty or
            ' non-numeric value reads back as Nothing.
            If Integer.TryParse(My.Settings.PreviousLanguage, language) Then
                Return language
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            ' Nothing is ignored, so a stored language is never cleared; a value is written and
            ' saved at once.
            If value.HasValue Then
                With My.Settings
                    .PreviousLanguage = CStr(value.Value)
                    .Save()
                End With
            End If
        End Set
    End Property

    Protected Overrides Property ResourcesCulture() As System.Globalization.CultureInfo
        Get
            Return My.Resources.Culture
        End Get
        Set(ByVal value As System.Globalization.CultureInfo)
            My.Resources.Culture = value
        End Set
    End Property
#End Region
#End Region

#Region "Methods"
    Private Sub Disconnect()
        ' This check turns a second call, such as shutdown after disconnect, into a no-op.
        If AddInApp IsNot Nothing Then
            AddInApp.Dispose()
            AddInApp = Nothing
        End If
    End Sub

#End Region

End Class
