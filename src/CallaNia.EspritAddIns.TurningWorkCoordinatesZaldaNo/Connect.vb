Imports System.Runtime.InteropServices
Imports CallaNia.AnnexLibraries

''' <summary>
''' The add-in's start: one command that, with a lathe document open, opens the turning work
''' coordinates of that document; and the dialog's Autorun choice, which creates them before the
''' document's CL file output and/or simulation.
''' </summary>
<ProgId("TurningWorkCoordinatesZaldaNo.Connect"), ComVisible(True), ClassInterface(ClassInterfaceType.None), Guid("5E0C8A3D-2B7F-4C1E-9A66-3F0D2C8B7E41")>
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

    Private WithEvents _ConnectionManager As IConnectionManager
    ''' <summary>
    ''' The command handlers below act only on events whose cookie is addInCookie.
    ''' </summary>
    Private WithEvents hostAddIn As EspritCommands.AddIn
    ''' <summary>
    ''' Operations and simulation are set for each document; setting them to Nothing unhooks their
    ''' Handles handlers.
    ''' </summary>
    Private WithEvents operations As Esprit.Operations
    Private WithEvents simulation As Esprit.Simulation
    Private espritApplication As Esprit.Application
    Private addInCookie As Integer
    Private commandId As Integer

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

    Private Sub _ConnectionManager_AddInConnect(ByVal application As Esprit.Application) Handles _ConnectionManager.AddInConnect
        espritApplication = application
        hostAddIn = application.AddIn
        ' The cookie is needed before the command is added, and it is kept so this add-in's
        ' command events can be recognised.
        addInCookie = hostAddIn.GetCookie()
        commandId = hostAddIn.AddCommand(addInCookie, 0, My.Resources.TurningWorkCoordinate)
    End Sub

    Private Sub _ConnectionManager_AddInDisconnect() Handles _ConnectionManager.AddInDisconnect
        ' The command is deleted while hostAddIn is still set; clearing the WithEvents fields
        ' afterwards unhooks all their handlers.
        hostAddIn.DeleteCommand(commandId)
        hostAddIn = Nothing
        operations = Nothing
        simulation = Nothing
        espritApplication = Nothing
    End Sub

    Private Sub hostAddIn_OnCommandUI(ByVal Cookie As Integer, ByVal UserId As Integer, ByRef Enabled As Boolean, ByRef Checked As Boolean) Handles hostAddIn.OnCommandUI
        If Cookie = addInCookie Then
            ' The command is enabled only while a turning document is open.
            Enabled = IsLatheDocumentOpen()
        End If
    End Sub

    Private Sub hostAddIn_OnCommand(ByVal Cookie As Integer, ByVal UserId As Integer) Handles hostAddIn.OnCommand
        ' The same checks run again when the command is given, so another add-in's command or a
        ' non-turning document does nothing.
        If Cookie <> addInCookie OrElse Not IsLatheDocumentOpen() Then
            Return
        End If
        ' A fresh TurningWorkCoordinates reads the document's kept choices, and Using disposes of
        ' the form once the modal dialog closes.
        Using form As New TurningWC_form(New TurningWorkCoordinates(espritApplication.Document))
            form.ShowDialog(ApplicationWindow)
        End Using
    End Sub

    Private Sub _ConnectionManager_DocumentInitialize(ByVal document As Esprit.Document, ByVal fileName As String) Handles _ConnectionManager.DocumentInitialize
        ' Assigning these WithEvents fields moves the CL output and simulation handlers onto the
        ' new document's objects.
        operations = document.Operations
        simulation = document.Simulation
    End Sub

    Private Sub _ConnectionManager_DocumentClosed(ByVal espritIsShuttingDown As Boolean) Handles _ConnectionManager.DocumentClosed
        operations = Nothing
        simulation = Nothing
    End Sub

    ''' <summary>The CL file output begins with its first operation.</summary>
    Private Sub operations_BeforeClfileOutput(ByVal Operation As Object) Handles operations.BeforeClfileOutput
        ' The event can come for more than the first operation; comparing by reference with the
        ' first operation makes Autorun run once for each CL file output.
        If Operation Is operations(1) Then
            Autorun(1)
        End If
    End Sub

    Private Sub simulation_OnSimulationStart() Handles simulation.OnSimulationStart
        Autorun(2)
    End Sub

    ''' <summary>
    ''' Creates the work coordinates from the kept choices, as Apply does, when the Autorun choice
    ''' (0 none, 1 before post, 2 before simulation, 3 both) holds this moment's bit.
    ''' </summary>
    Private Sub Autorun(ByVal moment As Integer)
        ' AuRun is a set of bits. With 3, 3 And 1 = 1 and 3 And 2 = 2, so both moments run. With
        ' 1, 1 And 2 = 0, so the start of the simulation does nothing.
        If (My.Settings.AuRun And moment) <> 0 AndAlso IsLatheDocumentOpen() Then
            ' A new instance each time rereads the kept choices, and its kept keys make it update
            ' earlier work coordinates instead of adding more.
            Dim workCoordinates As New TurningWorkCoordinates(espritApplication.Document)
            workCoordinates.CreateTurningWorkCoordinates()
        End If
    End Sub

    Private Function IsLatheDocumentOpen() As Boolean
        ' AndAlso stops when there is no document, so MachiningMode is read only when a document
        ' is open.
        Return espritApplication.Document IsNot Nothing AndAlso espritApplication.Document.MachiningMode = EspritConstants.espMachiningMode.espTurning
    End Function

End Class
