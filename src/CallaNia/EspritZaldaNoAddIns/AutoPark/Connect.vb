' Hooks the add-in into the host application over COM: registration passes the friendly name,
' description and load behaviour, and the class overrides the members EspritAddIn requires. The
' connection manager is created lazily on the first read of ConnectionManager. Because it is
' declared WithEvents, its connect, document-initialize and shutdown events reach the handlers at
' the end of the class. Those handlers share state through fields of Main: a document initialize
' stores the active document and its lathe machine setup there before asking Main for park
' positions. Shutdown releases those same COM objects plus Main.graphicsCollection.
Imports System.Diagnostics.CodeAnalysis
Imports EspritAnnex = CallaNia.AnnexLibraries.EspritAnnex
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Globalization
Imports CallaNia.AnnexLibraries

Namespace EspritZaldaNoAddIns.AutoPark
  <ComVisible(True)>
  <Guid("4284189e-6556-40d0-a7c3-4d10edd3980e")>
  <ProgId("BraveFen.Connect")>
  <ClassInterface(ClassInterfaceType.None)>
  <SuppressMessage("Microsoft.Interoperability", "CA1405:ComVisibleTypeBaseTypeShouldBeComVisible")>
  Public NotInheritable Class Connect
    Inherits EspritAddIn

    ''' <summary>
    ''' Backing field for ConnectionManager; WithEvents is what lets the Handles clauses below
    ''' receive its events, and it stays Nothing until the property is first read.
    ''' </summary>
    Private WithEvents _ConnectionManager As IConnectionManager

    <ComRegisterFunction>
    Public Shared Sub RegisterFunction(ByVal t As Type)
      ' Called when the assembly is registered for COM; the -1 passed here matches the value
      ' LoadBehavior returns.
      AddInRegistrationUtilities.RegisterEspritAddIn(t, My.Resources.AddInFriendlyName, My.Resources.AddInDescription, -1)
    End Sub

    Protected Overrides ReadOnly Property ConnectionManager As IConnectionManager
      Get
        ' Created once and then reused, so every later read returns the same manager whose events
        ' are already wired to the handlers.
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

    Protected Overrides ReadOnly Property LoadBehavior As Integer
      Get
        Return -1
      End Get
    End Property

    Public Overrides ReadOnly Property Name As String
      Get
        Return Assembly.GetExecutingAssembly().GetName().Name
      End Get
    End Property

    Public Overrides ReadOnly Property OutputWindowTraceLevel As Diagnostics.TraceLevel
      Get
        Return My.Settings.OutputWindowTraceLevel
      End Get
    End Property

    Protected Overrides Property PreviousLanguage As Nullable(Of Integer)
      Get
        Dim cultureCode As Integer = 0
        ' When the stored setting does not parse as an integer, the getter falls through and
        ' returns Nothing.
        If Integer.TryParse(My.Settings.PreviousLanguage, cultureCode) Then
          Return cultureCode
        End If
      End Get
      Set(value As Nullable(Of Integer))
        ' A Nothing value is ignored, leaving the stored setting as it was; a real value is
        ' persisted immediately by Save.
        If (value.HasValue = True) Then
          With My.Settings
            .PreviousLanguage = value.Value
            .Save()
          End With
        End If
      End Set
    End Property

    Protected Overrides Property ResourcesCulture As CultureInfo
      Get
        Return My.Resources.Culture
      End Get
      Set(value As CultureInfo)
        ' Changes the culture used by later My.Resources lookups, such as Description,
        ' FriendlyName and the trace messages below.
        My.Resources.Culture = value
      End Set
    End Property

    Private Sub _ConnectionManager_AddInConnect(ByVal espritApplication As Esprit.Application) _
        Handles _ConnectionManager.AddInConnect
      ' The data folder path is traced in both branches; only when the Auto Park subfolder is
      ' missing is the error message added after it.
      If (UtilityAnnex.EspritAddInUtilities.HasUserTechnologySubFolder("Auto Park", Main.dataFolder) = True) Then
        EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Info, _
                                                     UtilityAnnex.StringUtilities.SafeFormat(My.Resources.DataFolder, "Data folder = {0}", Main.dataFolder))
      Else
        EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Info, _
                                                     UtilityAnnex.StringUtilities.SafeFormat(My.Resources.DataFolder, "Data folder = {0}", Main.dataFolder))
        EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Error, _
                                                     My.Resources.DataFolderNotFound)
      End If

    End Sub

    Private Sub _ConnectionManager_DocumentInitialize(ByVal espritDocument As Esprit.Document,
                                                      ByVal fileName As String) Handles _ConnectionManager.DocumentInitialize

      ' Assigned before the null check, so a Nothing document also clears the document stored in
      ' Main.
      Main.activeDocument = espritDocument
      If Main.activeDocument Is Nothing Then
        Return
      End If

      With Main.activeDocument
        Main.latheMachineSetup = .LatheMachineSetup
      End With

      ' Each early return here or below leaves activeDocument and latheMachineSetup stored in Main
      ' but skips the park position lookup.
      If (EspritAnnex.AddInUtilities.MemberExists(espritDocument, Main.latheMachineSetup, "Document.LatheMachineSetup") = False) Then
        Return
      End If

      If fileName Is Nothing Then
        Return
      End If

      Main.TryGetMachineToolParkPositions()
    End Sub


    Private Sub _ConnectionManager_EspritApplicationShutdown() Handles _ConnectionManager.EspritApplicationShutdown
      ' Each COM object held in Main is released fully with FinalReleaseComObject, and only if it
      ' was ever assigned.
      If (Main.latheMachineSetup IsNot Nothing) Then
        Marshal.FinalReleaseComObject(Main.latheMachineSetup)
      End If
      If (Main.graphicsCollection IsNot Nothing) Then
        Marshal.FinalReleaseComObject(Main.graphicsCollection)
      End If
      If (Main.activeDocument IsNot Nothing) Then
        Marshal.FinalReleaseComObject(Main.activeDocument)
      End If
    End Sub


  End Class
End Namespace
