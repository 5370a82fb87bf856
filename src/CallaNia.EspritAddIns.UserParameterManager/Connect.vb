Imports System.Runtime.InteropServices
Imports CallaNia.AnnexLibraries

''' <summary>
''' The add-in's start: for a document whose machine setups folder holds the brand's machine
''' data, a UserParameterManager writes the brand's machine parameters into the operations.
''' </summary>
<ProgId("UserParameterManager.Connect"), ComVisible(True), ClassInterface(ClassInterfaceType.None), Guid("9C4D1E27-6A0B-4F3C-8E52-7B1A0D9C3F68")>
Public NotInheritable Class Connect
    Inherits EspritAddIn

    ''' <summary>
    ''' On COM registration, the host is told of this type as an add-in, with the resource name and
    ''' description.
    ''' </summary>
    <ComRegisterFunction()>
    Public Shared Sub RegisterFunction(ByVal t As Type)
        AddInRegistrationUtilities.RegisterEspritAddIn(t, My.Resources.AddInFriendlyName, My.Resources.AddInDescription, 1)
    End Sub

    ''' <summary>The brand's machine data of the open document's machine setups folder.</summary>
    Friend Shared ZaldaNoMachineDataManager As ZaldaNoApplications.ZaldaNoMachineDataManager

    Private WithEvents _ConnectionManager As IConnectionManager
    ''' <summary>
    ''' This is set only for a document whose machine setups folder holds the machine data;
    ''' otherwise it is Nothing.
    ''' </summary>
    Private manager As UserParameterManager

    Protected Overrides ReadOnly Property ConnectionManager As IConnectionManager
        Get
            ' The connection manager is created on the first read only; later reads return the
            ' same instance.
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
            ' A stored value that does not parse as an integer gives Nothing, meaning there is no
            ' previous language.
            If Integer.TryParse(My.Settings.PreviousLanguage, language) Then
                Return language
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            ' Nothing leaves the stored language as it was; any other value is saved at once.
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
        ' The previous document's manager lets go of its handlers before the new document's
        ' machine data is looked at.
        ReleaseManager()
        ' The machine data manager is rebuilt for each document from the application's machine
        ' setups folder; as a Friend Shared field it can be reached from the add-in's other
        ' classes.
        ZaldaNoMachineDataManager = New ZaldaNoApplications.ZaldaNoMachineDataManager(EspritAnnex.MachineSetupUtilities.GetMachineSetupsFolder(espritDocument.Application))
        ' Without that machine data no manager is made, and the document's operations get no
        ' parameters from this add-in.
        If ZaldaNoMachineDataManager.HasZaldaNoMachineData Then
            manager = New UserParameterManager(espritDocument)
        End If
    End Sub

    Private Sub _ConnectionManager_DocumentClosed(ByVal espritIsShuttingDown As Boolean) Handles _ConnectionManager.DocumentClosed
        ' The machine data manager stays until the next document replaces it or the add-in
        ' disconnects.
        ReleaseManager()
    End Sub

    Private Sub _ConnectionManager_AddInDisconnect() Handles _ConnectionManager.AddInDisconnect
        ReleaseManager()
        ' The machine data manager is cleared only here, after the manager is released.
        ZaldaNoMachineDataManager = Nothing
    End Sub

    Private Sub ReleaseManager()
        ' Does nothing when no manager was made, which is the case for documents without the
        ' machine data.
        If manager IsNot Nothing Then
            manager.OnDisconnect()
            manager = Nothing
        End If
    End Sub

End Class
