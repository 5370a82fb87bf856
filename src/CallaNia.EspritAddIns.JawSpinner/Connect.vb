Imports System.Runtime.InteropServices
Imports CallaNia.AnnexLibraries

''' <summary>The add-in's start: a JawManager follows the simulation of each open document.</summary>
<ProgId("JawSpinner.Connect"), ComVisible(True), ClassInterface(ClassInterfaceType.None), Guid("3A9F5C21-7D84-4B0E-A1C6-52E8F0D4B937")>
Public NotInheritable Class Connect
    Inherits EspritAddIn

    ''' <summary>
    ''' When the assembly is registered for COM, the host is told of this type as an add-in, with
    ''' the resource name and description.
    ''' </summary>
    <ComRegisterFunction()>
    Public Shared Sub RegisterFunction(ByVal t As Type)
        AddInRegistrationUtilities.RegisterEspritAddIn(t, My.Resources.AddInFriendlyName, My.Resources.AddInDescription, 1)
    End Sub

    Private WithEvents _ConnectionManager As IConnectionManager
    Private manager As JawManager

    Protected Overrides ReadOnly Property ConnectionManager As IConnectionManager
        Get
            ' The connection manager is created on the first read only, so the base class and the
            ' WithEvents handlers below work with one instance.
            If _ConnectionManager Is Nothing Then
                _ConnectionManager = New EspritAnnex.ConnectionManager()
            End If
            Return _ConnectionManager
        End Get
    End Property

    Public Overrides ReadOnly Property Description As String
        Get
            Return My.Resources.AddInDescription
        End Get
    End Property

    Public Overrides ReadOnly Property FriendlyName As String
        Get
            Return My.Resources.AddInFriendlyName
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetName().Name
        End Get
    End Property

    Public Overrides ReadOnly Property OutputWindowTraceLevel As TraceLevel
        Get
            Return My.Settings.OutputWindowTraceLevel
        End Get
    End Property

    Protected Overrides Property PreviousLanguage As Integer?
        Get
            Dim language As Integer
            ' The language is kept as a string setting; when it does not parse as an integer,
            ' Nothing tells the base class there is no previous language.
            If Integer.TryParse(My.Settings.PreviousLanguage, language) Then
                Return language
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            ' Setting Nothing leaves the stored language as it was; any other value is saved at
            ' once, so it outlasts the session.
            If value.HasValue Then
                My.Settings.PreviousLanguage = CStr(value.Value)
                My.Settings.Save()
            End If
        End Set
    End Property

    Protected Overrides Property ResourcesCulture As Globalization.CultureInfo
        Get
            Return My.Resources.Culture
        End Get
        Set(ByVal value As Globalization.CultureInfo)
            My.Resources.Culture = value
        End Set
    End Property

    Private Sub _ConnectionManager_DocumentInitialize(ByVal espritDocument As Esprit.Document, ByVal fileName As String) Handles _ConnectionManager.DocumentInitialize
        ' The old manager lets go of its simulation before a new one is made, so only one
        ' JawManager follows the current document's simulation.
        ReleaseManager()
        manager = New JawManager(espritDocument.Application, espritDocument)
    End Sub

    Private Sub _ConnectionManager_DocumentClosed(ByVal espritIsShuttingDown As Boolean) Handles _ConnectionManager.DocumentClosed
        ' Closing lets go of the manager whether or not the host is shutting down.
        ReleaseManager()
    End Sub

    Private Sub _ConnectionManager_AddInDisconnect() Handles _ConnectionManager.AddInDisconnect
        ReleaseManager()
    End Sub

    ''' <summary>
    ''' Does nothing when there is no manager, so a new document, a closed document and a disconnect
    ''' may each call it in any order.
    ''' </summary>
    Private Sub ReleaseManager()
        If manager IsNot Nothing Then
            manager.OnDisconnect()
            manager = Nothing
        End If
    End Sub

End Class
