' Checks one template file against a fixed set of rules and logs each result. It first tests the
' file name pattern, then opens the file as the application's active document. Only after a
' successful open does it compare the document's unit with the file name, run a
' MachineSetupChecker on the same file, compare configuration colours with fixed values and test
' the KBM custom properties. The open replaces whatever document was active, so checkers that run
' afterwards see this template's document.
Imports ESPRIT = Esprit
Imports EspritConstants
Imports EspritProperties

Public Class TemplateChecker
    Inherits IChecker


#Region "Constructor"
    Public Sub New(ByRef Application As ESPRIT.Application, _
                  ByRef LogManager As LogManager, _
                  ByVal TargetPath As String, _
                  Optional ByVal CheckType As IChecker.CheckTypes = CheckTypes.Unknown, _
                  Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, Nothing, PackageName)

        ' Folder label for every entry; _TargetName, the bare file name, drives the name-based
        ' checks below.
        _FolderName = "Templates"
        _TargetName = System.IO.Path.GetFileName(TargetPath)
    End Sub
#End Region


#Region "Methods"
    Public Overrides Sub DoCheck()

        Call _CheckFileNameFormat()

        ' The unit, setup, colour and KBM checks all read the active document or configuration, so
        ' they must come after the template is opened. A failed open is logged, and those checks
        ' are skipped.
        If Not _OpenFile() Then
            Return
        End If

        Call _CheckUnit()
        Call _CheckMachineSetup()
        Call _CheckColors()
        Call _CheckKBMSettings()

    End Sub

    Private Sub _CheckFileNameFormat()

        ' The name must start with E1 and have an underscore as its fourth character:
        ' E1A_Metric.est and E12_x pass, while E1AB_x fails. Left returns a shorter name whole,
        ' and Mid past the end returns an empty string, so a name of three characters or fewer
        ' fails without an error.
        If Left(_TargetName, 2) <> "E1" OrElse Mid(_TargetName, 4, 1) <> "_" Then
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name format.", LogRecord.MessageTypes.Caution, "File name should be E1*_***.", Now)
        Else
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name format.", LogRecord.MessageTypes.Information, "File name format is correct.", Now)
        End If

    End Sub

    Private Function _OpenFile() As Boolean
        Try
            ' The current document, if there is one, is flagged as saved before the template is
            ' opened in its place.
            If Not CType(_Application, ESPRIT.IDualApplication).Document Is Nothing Then
                CType(_Application, ESPRIT.IDualApplication).Document.Saved = True
            End If

            ' Open template file
            CType(_Application, ESPRIT.IDualApplication).Configuration.ShowTemplateDialog = False
            CType(_Application, ESPRIT.IDualApplication).Open(_TargetPath)
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check reading template.", LogRecord.MessageTypes.Information, "Template is readable.", Now)
            Return True
        Catch ex As Exception
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check reading template.", LogRecord.MessageTypes.Warning, "Failed to read the template.", Now)
            Return False
        End Try
    End Function

    Private Sub _CheckUnit()
        Try
            ' This passes only when the name contains Inch and the unit is inch, or contains
            ' Metric and the unit is metric. E1A_Inch.est with a metric unit warns, and a name
            ' with neither word always warns. Both words are matched case-sensitively.
            If (_TargetName.Contains("Inch") AndAlso CType(_Application, ESPRIT.IDualApplication).Document.SystemUnit = EspritConstants.espUnitType.espInch) OrElse (_TargetName.Contains("Metric") AndAlso CType(_Application, ESPRIT.IDualApplication).Document.SystemUnit = EspritConstants.espUnitType.espMetric) Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check template unit.", LogRecord.MessageTypes.Information, "Template Unit is same as template file name.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check template unit.", LogRecord.MessageTypes.Warning, "Template Unit is different from template file name.", Now)
            End If
        Catch ex As Exception
            ' The exception's own message becomes the log text.
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check template unit.", LogRecord.MessageTypes.Warning, ex.Message, Now)
        End Try
    End Sub

    Private Sub _CheckMachineSetup()
        Try
            ' The template file itself is handed to MachineSetupChecker, the same checker the
            ' Technology folder uses for .ems files.
            Dim MachineSetupChecker As New MachineSetupChecker(_Application, _LogManager, _TargetPath, _CheckType, _PackageName)
            MachineSetupChecker.DoCheck()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each colour is compared with a fixed expected value, and a mismatch is logged as a Caution,
    ''' not a Warning. Nothing here is caught, so a failing read ends DoCheck and reaches the
    ''' caller.
    ''' </summary>
    Private Sub _CheckColors()

        ' Check background
        Dim ApplicationConfiguration As ESPRIT.Configuration
        ApplicationConfiguration = CType(_Application, ESPRIT.IDualApplication).Configuration

        With ApplicationConfiguration

            If .ConfigurationBackground.Color = &HC8A087UL Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check Background color.", LogRecord.MessageTypes.Information, "Background color is correct.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check Background color.", LogRecord.MessageTypes.Caution, "Background color is not correct.", Now)
            End If

            If .ConfigurationFeatureChains.Color = &HFF0000UL Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check FeatureChains color.", LogRecord.MessageTypes.Information, "FeatureChains color is correct.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check FeatureChains color.", LogRecord.MessageTypes.Caution, "FeatureChains color is not correct.", Now)
            End If

            If .ConfigurationFeaturePtops.Color = &HFF0000UL Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check FeaturePtops color.", LogRecord.MessageTypes.Information, "FeaturePtops color is correct.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check FeaturePtops color.", LogRecord.MessageTypes.Caution, "FeaturePtops color is not correct.", Now)
            End If

            If .ConfigurationGroupItems.Color = &HFFFFFFUL Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check GroupItems color.", LogRecord.MessageTypes.Information, "GroupItems color is correct.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check GroupItems color.", LogRecord.MessageTypes.Caution, "GroupItems color is not correct.", Now)
            End If

            If CULng(.ConfigurationLines.Color) = &H0UL Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check Lines color.", LogRecord.MessageTypes.Information, "Lines color is correct.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check Lines color.", LogRecord.MessageTypes.Caution, "Lines color is not correct.", Now)
            End If
        End With

    End Sub

    Private Sub _CheckKBMSettings()
        Dim CustomProperties As EspritProperties.CustomProperties
        ' This is read outside the Try blocks below, so a failure to get the custom properties is
        ' not logged and propagates out of DoCheck.
        CustomProperties = CType(_Application, ESPRIT.IDualApplication).Document.CustomProperties

        ' Check PartName
        Dim PartName As String
        ' Each test throws with its own message and the catch logs that message as a Caution, so
        ' only the first failed test is reported. A missing property is reported the same way.
        Try
            PartName = CStr(CustomProperties.Item("KBM_PartName").Value)
            ' The tests run in this order: the ZaldaNo marker, then a unit word matching the file
            ' name, then a machine type word matching the document's machining type. Example: for
            ' E1A_Inch.est with "ZaldaNo Metric Milling", the marker passes and the unit test
            ' throws "Unit of KBM_PartName is not correct."
            If Not PartName.Contains("ZaldaNo") Then
                Throw New Exception("KBM_PartName is not correct.")
            End If

            If _TargetName.Contains("Inch") AndAlso Not PartName.Contains("Inch") Then
                Throw New Exception("Unit of KBM_PartName is not correct.")
            End If

            If _TargetName.Contains("Metric") AndAlso Not PartName.Contains("Metric") Then
                Throw New Exception("Unit of KBM_PartName is not correct.")
            End If

            ' Only milling and mill-turn machining types are tested; for any other type the part
            ' name needs no machine type word.
            If CType(_Application, ESPRIT.IDualApplication).Document.MachiningType = espMachiningType.espMILLING AndAlso Not PartName.Contains("Milling") Then
                Throw New Exception("Machine type of KBM_PartName is not correct.")
            End If

            If CType(_Application, ESPRIT.IDualApplication).Document.MachiningType = espMachiningType.espMILLTURN AndAlso Not PartName.Contains("MillTurn") Then
                Throw New Exception("Machine type of KBM_PartName is not correct.")
            End If

            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check KBM_PartName.", LogRecord.MessageTypes.Information, "KBM_PartName is correct.", Now)
        Catch ex As Exception
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check KBM_PartName.", LogRecord.MessageTypes.Caution, ex.Message, Now)
        End Try


        ' Check StandardName
        Dim StandardName As String
        Try
            ' StandardName is checked in its own Try, so it is logged even when the PartName check
            ' failed; it only needs the ZaldaNo marker.
            StandardName = CStr(CustomProperties.Item("KBM_StandardName").Value)
            If Not StandardName.Contains("ZaldaNo") Then
                Throw New Exception("KBM_StandardName is not correct.")
            End If

            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check KBM_StandardName.", LogRecord.MessageTypes.Information, "KBM_StandardName is correct.", Now)
        Catch ex As Exception
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check KBM_StandardName.", LogRecord.MessageTypes.Caution, ex.Message, Now)
        End Try
    End Sub
#End Region

End Class
