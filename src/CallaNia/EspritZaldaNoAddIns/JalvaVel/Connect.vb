' Exposes a COM-visible add-in class to Esprit and reacts to the events of a lazily created
' connection manager. Registration stores the friendly name and description from the resources.
' When a document initializes, it builds a shared machine data manager from the document's machine
' setups folder, and it creates a MachineSetupChecker only when that folder holds the brand's
' machine data. Disconnect and application shutdown both clear the checker and the shared manager.
' The trace level and previous language are persisted in My.Settings.
Imports System.Runtime.InteropServices
Imports CallaNia.AnnexLibraries.EspritFieldMarshals
Imports CallaNia.My.Resources

Namespace EspritZaldaNoAddIns.JalvaVel
''' <summary>The entry point for the add-in that implements the connection with Esprit.</summary>
<Guid("7487b872-c5cc-4dc0-941b-010f91617d48")> _
<ProgId("JalvaVel.Connect")> _
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None)> _
Public NotInheritable Class Connect
    Inherits AnnexLibraries.EspritAddIn

#Region "AddIn Description and Registration"

    Public Overrides ReadOnly Property FriendlyName() As String
        Get
            Return AddInFriendlyName
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Return AddInDescription
        End Get
    End Property

    Protected Overrides ReadOnly Property LoadBehavior() As Integer
        Get
            ' The same -1 is passed to RegisterEspritAddIn during registration, so keep both
            ' values in step.
            Return -1
        End Get
    End Property

    ''' <summary>The name used in the registry to install the Add-in and as key in the ResourceManager.</summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            ' The assembly's simple name is used, so renaming the assembly changes both the
            ' registry key and the resource lookup key.
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName.Name
        End Get
    End Property

    Public Overrides ReadOnly Property OutputWindowTraceLevel() As Diagnostics.TraceLevel
        Get
            Return My.Settings.OutputWindowTraceLevel
        End Get
    End Property

    Protected Overrides Property PreviousLanguage() As Integer?
        Get
            Dim language As Integer

            ' A stored value of "1033" returns 1033, while a non-numeric value such as "abc"
            ' returns an empty Integer? instead of throwing.
            If Integer.TryParse(My.Settings.PreviousLanguage, language) Then
                Return language
            Else
                Return New Integer?()
            End If
        End Get
        Set(ByVal value As Integer?)
            ' Assigning Nothing leaves the stored setting unchanged, so this property cannot clear
            ' it, and each assignment of a value saves the settings at once.
            If value.HasValue Then
                My.Settings.PreviousLanguage = CStr(value.Value)
                My.Settings.Save()
            End If
        End Set
    End Property

    Protected Overrides Property ResourcesCulture() As Globalization.CultureInfo
        Get
            Return My.Resources.Culture
        End Get
        Set(ByVal value As Globalization.CultureInfo)
            ' This culture drives every My.Resources lookup, including the strings returned by
            ' FriendlyName and Description.
            My.Resources.Culture = value
        End Set
    End Property

    ' Called by the registration process during the registration of this add-in.
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As System.Type)
        ' A shared method has no instance to ask, so it reads the resource strings directly in
        ' whatever culture is current at registration.
        AnnexLibraries.AddInRegistrationUtilities.RegisterEspritAddIn(t, My.Resources.AddInFriendlyName, My.Resources.AddInDescription, -1)
    End Sub

#End Region

#Region "Connection Implementation"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach as soon as the getter assigns the
    ''' field.
    ''' </summary>
    Private WithEvents _ConnectionManager As AnnexLibraries.IConnectionManager

    Protected Overrides ReadOnly Property ConnectionManager() As AnnexLibraries.IConnectionManager
        Get
            ' The manager is created on first access, so no handler runs until something reads
            ' this property.
            If _ConnectionManager Is Nothing Then
                _ConnectionManager = New AnnexLibraries.EspritAnnex.ConnectionManager
            End If

            Return _ConnectionManager
        End Get
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Stays Nothing until an initialized document has the brand's machine data.
    ''' </summary>
    Private JalvaVel As MachineSetupChecker

    ''' <summary>The brand's machine data of the open document's machine setups folder.</summary>
    Friend Shared ZaldaNoMachineDataManager As ZaldaNoApplications.ZaldaNoMachineDataManager

#Region "Connection Manager Event Handlers"

    Private Sub _ConnectionManager_AddInConnect(ByVal espritApplication As Esprit.Application) Handles _ConnectionManager.AddInConnect

        ' Passes this add-in's resource culture to the shared library's resources manager when the
        ' add-in connects.
        AnnexLibraries.EspritFieldMarshals.ResourcesManager.SetCulture(ResourcesCulture)

    End Sub

    Private Sub _ConnectionManager_AddInDisconnect() Handles _ConnectionManager.AddInDisconnect

        ' No checker was made when no document had the brand's machine data.
        If JalvaVel IsNot Nothing Then JalvaVel.OnDisconnect()
        JalvaVel = Nothing
        ZaldaNoMachineDataManager = Nothing

    End Sub

    Private Sub _ConnectionManager_DocumentInitialize(ByVal espritDocument As Esprit.Document, _
                                                    ByVal fileName As String) Handles _ConnectionManager.DocumentInitialize

        Dim machineSetupsFolder As String = _
           AnnexLibraries.EspritAnnex.MachineSetupUtilities.GetMachineSetupsFolder(espritDocument.Application)

        ' The shared manager is replaced on every document initialize, so readers of this field
        ' see the folder of the most recent document.
        ZaldaNoMachineDataManager = New ZaldaNoApplications.ZaldaNoMachineDataManager(machineSetupsFolder)

        If ZaldaNoMachineDataManager.HasZaldaNoMachineData Then
            JalvaVel = New MachineSetupChecker(espritDocument)
        End If

    End Sub

    Private Sub _ConnectionManager_EspritApplicationShutdown() Handles _ConnectionManager.EspritApplicationShutdown

        ' Unlike disconnect, shutdown drops the references without calling OnDisconnect.
        JalvaVel = Nothing
        ZaldaNoMachineDataManager = Nothing

    End Sub

#End Region

#End Region

End Class
End Namespace
