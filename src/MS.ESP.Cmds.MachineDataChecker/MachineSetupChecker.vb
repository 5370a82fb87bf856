' Checks an Esprit machine setup against a set of expected settings and records its findings
' through the shared LogManager as Information, Caution or Warning entries. DoCheck drives the
' run. For an .ems target it first checks the file name and loads the file into a new document,
' trying the mill setup first and falling back to the lathe setup. It then branches on the
' document's machining type into either the mill checks or the lathe checks, and both branches end
' with the part number check. Every check reads _Application.Document, so loading must come first;
' for other extensions the checks inspect whatever document is already open. Apart from the
' file-name check, each check wraps its work in its own Try block, so a failure ends only that
' check, often without any log entry.
Imports MS.ESP.Tools.MachineDataIO
Imports System.IO
Imports MS.ESP.Utils.PathUtilities
Imports MS.ESP.Cmds.PartTransfer
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Cmds.GlobalCustomSettingUtility.GlobalCustomSettingUtility
Imports MS.VB.Utils.ExplorerUtilities
Imports MS.VB.Utils.XMLUtilities
Imports MS.ESP.Utils.ESPRITUtilities

''' <summary>
''' Sets _FolderName and _TargetName, which appear as the folder and target columns in the log
''' entries written by the checks below. The Auto Park entries in the part number check are the one
''' exception: they pass an empty target name.
''' </summary>
Public Class MachineSetupChecker
    Inherits IChecker

#Region " Constructor "

    ''' <summary>
    ''' Passes the application, log manager, target path, check type and package name on to the base
    ''' constructor. CheckType defaults to Unknown. Within this class only PostSamples changes
    ''' behaviour, and it does so only in the part number check.
    ''' </summary>
    Public Sub New(ByRef [Application] As Esprit.Application, _
                    ByRef LogManager As LogManager, _
                    ByVal TargetPath As String, _
                    Optional ByVal CheckType As CheckTypes = CheckTypes.Unknown, _
                    Optional ByVal PackageName As String = Nothing)
        MyBase.New([Application], LogManager, TargetPath, CheckType, Nothing, PackageName)

        ' Every log entry written by this class is filed under the "Technology" folder label,
        ' including the Auto Park entries that leave the target name empty.
        _FolderName = "Technology"
        ' Only the file-name part of the path is kept, so "Setups\E1A_Mill.ems" gives
        ' "E1A_Mill.ems". The extension test in DoCheck, the name-format rule and the Metric/Inch
        ' clearance test all read this value, while opening the file uses the full _TargetPath.
        _TargetName = System.IO.Path.GetFileName(TargetPath)

    End Sub

#End Region

#Region "Method"

    ''' <summary>
    ''' Checks the esp file.
    ''' </summary>
    Public Overrides Sub DoCheck()
        ' The extension comparison ignores case, so ".EMS" also matches. Only then is the file
        ' name checked and the file loaded into a new document. Other targets, such as .esp
        ' documents, go straight to the setting checks and use the document that is already open.
        If String.Compare(Path.GetExtension(_TargetName), ".ems", True) = 0 Then
            _CheckFileNameFormat()
            _ReadFile()
        End If


        ' The branch reads MachiningType from the active document, so for an .ems target it
        ' reflects the document that _ReadFile just created and filled. Any machining type other
        ' than espMillMulti is handled as a lathe setup.
        If _Application.Document.MachiningType = EspritConstants.espMachiningType.espMillMulti Then
            _CheckMillMachineRotationAxes()
            _CheckMillMachineRTCPCoordinateMode()
            _CheckMillMachineAxisFeedrateMode()
            _CheckMillMachineRotaryRetractMovement()
            _CheckMillMachineName()
            _CheckMillMachineTemplates()
            ' Mill and lathe setups keep their custom properties on different setup objects, so
            ' each branch passes its own collection to the shared part number check.
            _CheckPartNumber(_Application.Document.MillMachineSetup.CustomProperties)
        Else
            ' The lathe checks run in this fixed order. Several of them call
            ' _IsMillMachineTurningMode and skip or change their tests when CustomSettingStr1
            ' marks a mill machine running in turning mode.
            _CheckLatheMachineSpindleCAxisDirection()
            _CheckLatheMachineTurretRadialOutput()
            _CheckLatheMachineTurretStationToolPosition()
            _CheckLatheMachineRTCPCoordinateMode()
            _CheckLatheMachineAxisFeedrateMode()
            _CheckLatheMachineRotaryRetractMovement()
            _CheckLatheMachineName()
            _CheckLatheMachineTemplates()
            ' Writes entries only for setups whose CustomSettingStr1 contains "NT" and whose
            ' CustomSettingStr3 contains "LBB"; all other setups pass through with no entry.
            _CheckNT6600LBBStations()
            ' Lathe setups reach the part number check through LatheMachineSetup.CustomProperties,
            ' so the same property group and item names are expected on both kinds of setup.
            _CheckPartNumber(_Application.Document.LatheMachineSetup.CustomProperties)
        End If

    End Sub

#Region "Others"

    ''' <summary>
    ''' Checks the file's name format.
    ''' </summary>
    Private Sub _CheckFileNameFormat()

        ' Accepts names whose first two characters are "E1" and whose fourth character is an
        ' underscore; the third character can be anything. For example, "E1A_Mill.ems" passes,
        ' "E12X_Mill.ems" fails on the underscore and "X1A_Mill.ems" fails on the prefix. Mid
        ' counts from 1 and returns an empty string for names shorter than four characters, so
        ' such names always draw the caution.
        If (Left(_TargetName, 2) <> "E1" OrElse Mid(_TargetName, 4, 1) <> "_") Then
            _LogManager.Add(_PackageName, _
                            _FolderName, _
                            _TargetName, _
                            "Check file name format.", _
                            LogRecord.MessageTypes.Caution, _
                            "File name should be E1*_***.", _
                            Now)
        Else
            _LogManager.Add(_PackageName, _
                            _FolderName, _
                            _TargetName, _
                            "Check file name format.", _
                            LogRecord.MessageTypes.Information, _
                            "File name format is correct.", _
                            Now)
        End If
    End Sub

    ''' <summary>
    ''' Reads the setup files.
    ''' </summary>
    Private Sub _ReadFile()
        ' Any exception raised while preparing the new document is swallowed here without a log
        ' entry, and the setting checks in DoCheck then run against whatever document is active.
        Try
            If _Application.Document IsNot Nothing Then
                ' Marks the currently open document as saved before the new document created below
                ' replaces it. When no document is open, this step is skipped.
                _Application.Document.Saved = True
            End If

            ' The template dialog setting is switched off before New("") runs, and nothing in this
            ' class switches it back on afterwards.
            _Application.Configuration.ShowTemplateDialog = False

            _Application.[New]("")

            ' The mill probe opens the file once as a test. If it succeeds,
            ' _ReadIntoMillMachineSetup opens the file again and sets the machining mode;
            ' otherwise the lathe reader tries the same file.
            If _IsMillMachineSetup() Then
                _ReadIntoMillMachineSetup()
            Else
                _ReadIntoLatheMachineSetup()
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns True when MillMachineSetup.Open accepts the target file and False when it throws. On
    ''' success, the open call also leaves the mill setup loaded in the document.
    ''' </summary>
    Private Function _IsMillMachineSetup() As Boolean
        Dim IsMillMachineSetup As Boolean = False
        Try
            ' Any exception from Open, whatever its cause, is treated as "not a mill setup", so
            ' the file is then handed to the lathe reader.
            _Application.Document.MillMachineSetup.Open(_TargetPath)
            IsMillMachineSetup = True
        Catch ex As Exception

        End Try
        Return IsMillMachineSetup
    End Function
    ''' <summary>
    ''' Checks the part number and revision stored under the "ZaldaNoProperties" custom
    ''' property group. With CheckType PostSamples it only checks that they are present and, for
    ''' turning documents, looks for the matching Auto Park file. Otherwise the combined value
    ''' must appear inside the part number string from MachinePackageChecker.GetPartNumber.
    ''' </summary>
    Private Sub _CheckPartNumber(ByVal customProperties As EspritProperties.CustomProperties)
        ' Version is declared without an initial value, so it stays Nothing until its property has
        ' been read. The catch block relies on this to tell how far the reads got before an
        ' exception occurred.
        Dim Version As String
        Dim PartNo As String = Nothing
        Try
            Dim zaldaNoProperties As EspritProperties.CustomProperties
            zaldaNoProperties = customProperties.Item("ZaldaNoProperties")
            ' CStr turns a Nothing value into an empty string, so an item that exists but has no
            ' value reads as "" rather than Nothing.
            PartNo = CStr(zaldaNoProperties.Item("ZaldaNo.PartNumber").Value)
            Version = CStr(zaldaNoProperties.Item("ZaldaNo.RevisionVersion").Value)
            ' Part number and revision are joined with no separator. For example, PartNo "ABC123"
            ' and Version "B" give "ABC123B"; when both read as "", FullVersion is "".
            Dim FullVersion As String = PartNo & Version

            ' This is fetched before the branch on check type, even though only the
            ' non-PostSamples branch uses it. An exception from GetPartNumber in either mode
            ' therefore goes to the catch block, which logs the exception message because Version
            ' has already been read.
            Dim partNoAndRevisionInSetup As String = MachinePackageChecker.GetPartNumber()

            ' In PostSamples mode the check only asks whether any part number text is present and
            ' then looks for the Auto Park file. In every other mode it compares the number
            ' against the package part number.
            If _CheckType = CheckTypes.PostSamples Then
                ' Whitespace-only values count as missing. For example, PartNo "" with Version " "
                ' gives " ", which draws the warning.
                If Not String.IsNullOrWhiteSpace(FullVersion) Then
                    _LogManager.Add(_PackageName, _
                                                _FolderName, _
                                                _TargetName, _
                                                "Check PartNo in machine setup.", _
                                                LogRecord.MessageTypes.Information, _
                                                "There is PartNo in machine Setup.", _
                                                Now)
                Else
                    _LogManager.Add(_PackageName, _
                                                _FolderName, _
                                                _TargetName, _
                                                "Check PartNo in machine setup.", _
                                                LogRecord.MessageTypes.Warning, _
                                                "NO PartNo in machine Setup.", _
                                                Now)
                End If
                Try
                    ' The Auto Park lookup runs only for documents whose MachiningMode is turning.
                    ' For .ems targets, that mode is set by _ReadIntoLatheMachineSetup.
                    If _Application.Document.MachiningMode = EspritConstants.espMachiningMode.espTurning Then
                        ' The folder is "Auto Park" under the Technology data folder returned by
                        ' PathUtilities.GetDataFolder. These entries pass an empty target name, so
                        ' they are logged against the folder rather than the setup file.
                        Dim autoParkDir As String = IO.Path.Combine(PathUtilities.GetDataFolder("Technology"), "Auto Park")
                        If (Directory.Exists(autoParkDir)) Then
                            _LogManager.Add(_PackageName, _
                                              _FolderName, "", _
                                              "Check Auto Park folder existence.", _
                                              LogRecord.MessageTypes.Information, _
                                              "Folder is existing.", _
                                              Now)
                            Try
                                ' The file name uses the first six characters of the combined
                                ' number, so "ABC123B" gives "ABC123.xml". Left returns the whole
                                ' string when it is shorter than six characters, so "AB1" gives
                                ' "AB1.xml" and an empty FullVersion gives ".xml".
                                Dim autoParkFile As String = IO.Path.Combine(autoParkDir, Left(FullVersion, 6) & ".xml")
                                ' Check if the file exists or not.
                                If File.Exists(autoParkFile) Then
                                    _LogManager.Add(_PackageName, _
                                                    _FolderName, "", _
                                                    "Check Auto Park file existence.", _
                                                    LogRecord.MessageTypes.Information, _
                                                    "File is existing.", _
                                                    Now)
                                Else
                                    ' No file
                                    _LogManager.Add(_PackageName, _
                                                    _FolderName, "", _
                                                    "Check Auto Park file existence.", _
                                                    LogRecord.MessageTypes.Warning, _
                                                    "File is not existing.", _
                                                    Now)
                                End If

                            Catch ex As Exception
                                ' Rethrown errors reach the outer catch, which logs their
                                ' message.
                                Throw
                            End Try

                        Else
                            _LogManager.Add(_PackageName, _
                                              _FolderName, "", _
                                              "Check Auto Park folder existence.", _
                                              LogRecord.MessageTypes.Warning, _
                                              "Folder is not existing.", _
                                              Now)
                        End If
                    End If

                Catch ex As Exception
                    Throw
                End Try



            Else
                ' String.Contains returns True for an empty search string, so when both values
                ' read as "" this branch logs the Information entry. If GetPartNumber returned
                ' Nothing, this call throws, and the catch block then logs that exception's
                ' message as a warning.
                If partNoAndRevisionInSetup.Contains(FullVersion) Then
                    _LogManager.Add(_PackageName, _
                                      _FolderName, _
                                      _TargetName, _
                                      "Check PartNo in machine setup.", _
                                      LogRecord.MessageTypes.Information, _
                                      "PartNo in machine setup is same as XML version.", _
                                      Now)
                Else
                    _LogManager.Add(_PackageName, _
                                      _FolderName, _
                                      _TargetName, _
                                      "Check PartNo in machine setup.", _
                                      LogRecord.MessageTypes.Warning, _
                                      "PartNo in machine setup is different from XML version.", _
                                      Now)

                End If

            End If


        Catch ex As Exception
            ' Reached on any exception in the block above, including a missing property group
            ' or item and errors rethrown from the Auto Park checks. Once both were read, the
            ' failure's own message is logged; otherwise whether PartNo was read decides
            ' between the caution and the warning.
            If Version IsNot Nothing Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check PartNo in machine setup.", LogRecord.MessageTypes.Warning, ex.Message, Now)
            ElseIf Not String.IsNullOrWhiteSpace(PartNo) Then
                _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check PartNo in machine setup.", _
                                        LogRecord.MessageTypes.Caution, _
                                        "There is PartNo, but No Version", _
                                        Now)
            Else
                ' Reached when the exception happened before Version was read and PartNo is still
                ' Nothing or blank, for example when the property group itself is absent from the
                ' collection.
                _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check PartNo in machine setup.", _
                                        LogRecord.MessageTypes.Warning, _
                                        "NO PartNo in machine Setup.", _
                                        Now)

            End If


        End Try

    End Sub

    ''' <summary>
    ''' Reads the mill machine setup.
    ''' </summary>
    Private Sub _ReadIntoMillMachineSetup()
        Try
            ' Opens the setup again after the successful probe and then sets milling mode. A
            ' failure in either step logs the read warning instead of the "readable" entry.
            _Application.Document.MillMachineSetup.Open(_TargetPath)
            ' _CheckPartNumber later tests the mode set here, so a mill setup loaded from an .ems
            ' file skips the Auto Park lookup.
            _Application.Document.MachiningMode = EspritConstants.espMachiningMode.espMilling
            _LogManager.Add(_PackageName, _
                            _FolderName, _
                            _TargetName, _
                            "Check reading machine setup.", _
                            LogRecord.MessageTypes.Information, _
                            "Machine setup is readable.", _
                            Now)
        Catch ex As Exception
            _LogManager.Add(_PackageName, _
                            _FolderName, _
                            _TargetName, _
                            "Check reading machine setup.", _
                            LogRecord.MessageTypes.Warning, _
                            "Failed to read the machine setup.", _
                            Now)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the lathe machine setup.
    ''' </summary>
    Private Sub _ReadIntoLatheMachineSetup()

        Try
            ' Reached only after the mill probe failed, so a file that neither reader accepts ends
            ' with a single read warning from this method.
            _Application.Document.LatheMachineSetup.Open(_TargetPath)
            ' The turning mode set here is what allows _CheckPartNumber to run the Auto Park
            ' lookup in PostSamples mode.
            _Application.Document.MachiningMode = EspritConstants.espMachiningMode.espTurning
            _LogManager.Add(_PackageName, _
                            _FolderName, _
                            _TargetName, _
                            "Check reading machine setup.", _
                            LogRecord.MessageTypes.Information, _
                            "Machine setup is readable.", _
                            Now)
        Catch ex As Exception

            _LogManager.Add(_PackageName, _
                            _FolderName, _
                            _TargetName, _
                            "Check reading machine setup.", _
                            LogRecord.MessageTypes.Warning, _
                            "Failed to read the machine setup.", _
                            Now)
        End Try

    End Sub


#End Region

#Region "MillMachineSetup"

    ''' <summary>
    ''' Checks whether mill machine rotation axes have right direction.
    ''' </summary>
    Private Sub _CheckMillMachineRotationAxes()
        Try
            Dim machineSetup As Esprit.MillMachineSetup = _Application.Document.MillMachineSetup
            Dim machineDefinition As Esprit.CustomMachine = machineSetup.CustomMachineDefinition
            Dim tableDefinition As Esprit.CustomTable = machineSetup.CustomTableDefinition
            Dim machineAxes As Esprit.CustomMachineAxes = tableDefinition.CustomMachineAxes

            ' Stays False unless some rotation axis draws a warning. The single Information entry
            ' at the end is written only when no axis component was positive.
            Dim didFind As Boolean = False
            ' Display Definitions
            For Each a As Esprit.CustomMachineAxis In machineAxes
                ' Axes of other types are skipped. Ux, Uy and Uz are each tested separately, so
                ' one axis can log up to three warnings, reported as A, B and C for the X, Y and Z
                ' components.
                If a.Type = EspritConstants.espMachineAxisType.espRotationAxis Then
                    ' CommonMath.IsGreater receives 0.000001 as its tolerance argument. Zero and
                    ' negative components never produce a warning here.
                    If CommonMath.IsGreater(a.Ux, 0, 0.000001) Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check direction of rotation axis.", _
                                        LogRecord.MessageTypes.Warning, _
                                        "A axis direction should be negative.", _
                                        Now)
                        didFind = True
                    End If
                    If CommonMath.IsGreater(a.Uy, 0, 0.000001) Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check direction of rotation axis.", _
                                        LogRecord.MessageTypes.Warning, _
                                        "B axis direction should be negative.", _
                                        Now)
                        didFind = True
                    End If
                    If CommonMath.IsGreater(a.Uz, 0, 0.000001) Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check direction of rotation axis.", _
                                        LogRecord.MessageTypes.Warning, _
                                        "C axis direction should be negative.", _
                                        Now)
                        didFind = True
                    End If
                End If
            Next

            ' A table with no rotation axes also reaches this entry, because the loop never sets
            ' didFind in that case.
            If Not didFind Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check direction of rotation axis.", _
                                LogRecord.MessageTypes.Information, _
                                "Rotation axes have negative direction correctly.", _
                                Now)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether RTCP coordinate mode is rotate with part.
    ''' </summary>
    Private Sub _CheckMillMachineRTCPCoordinateMode()
        Try
            ' Mill setups are expected to use espRotateWithPart, whereas the lathe check further
            ' down expects espFixed, so the two branches cannot share this test.
            If _Application.Document.MillMachineSetup.RTCPCoordinateMode = EspritConstants.espRTCPCoordinateMode.espRotateWithPart Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check RTCP coordinate mode.", _
                                LogRecord.MessageTypes.Information, _
                                "RTCP coordinate mode is correct.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check RTCP coordinate mode.", _
                                LogRecord.MessageTypes.Caution, _
                                "RTCP coordinate mode should be RotateWithPart.", _
                                Now)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether axial feedrate mode is axial only movement.
    ''' </summary>
    Private Sub _CheckMillMachineAxisFeedrateMode()
        Try
            ' Mill and lathe setups both expect espAxialOnStraightMovement; any other mode draws a
            ' caution.
            If _Application.Document.MillMachineSetup.AxialFeedrateMode = EspritConstants.espAxialFeedrateMode.espAxialOnStraightMovement Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check axis feedrate mode.", _
                                LogRecord.MessageTypes.Information, _
                                "Axis Feedrate mode is correct.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check axis feedrate mode.", _
                                LogRecord.MessageTypes.Caution, _
                                "Axis Feedrate mode should be AxialOnlyMovement.", _
                                Now)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether rotary retract movement is clearance.
    ''' </summary>
    Private Sub _CheckMillMachineRotaryRetractMovement()
        Try
            ' The retract position must first be espClearance. Only then is RotaryClearance
            ' compared: with 200 when the file name contains "Metric" after its first character,
            ' or with 10 when it contains "Inch". For example, "E1A_Metric.ems" with a clearance
            ' of 150 draws the clearance caution. A name containing neither word skips the value
            ' test and logs Information.
            If _Application.Document.MillMachineSetup.RotaryRetractPosition <> EspritConstants.espRotaryRetractPosition.espClearance Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check rotary retract movement.", _
                                LogRecord.MessageTypes.Caution, _
                                "Retract position should be Clearance.", _
                                Now)
            ElseIf ((_TargetName.IndexOf("Metric") > 0) AndAlso _Application.Document.MillMachineSetup.RotaryClearance <> 200) OrElse _
                   ((_TargetName.IndexOf("Inch") > 0) AndAlso _Application.Document.MillMachineSetup.RotaryClearance <> 10) Then
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check rotary retract movement.", _
                                  LogRecord.MessageTypes.Caution, _
                                  "Rotary clearance should be Metric:200, Inch:10.", _
                                  Now)
            Else
                ' Reached when the retract position is Clearance and the clearance value either
                ' matches the unit named in the file name or no unit name was found.
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check rotary retract movement.", _
                                  LogRecord.MessageTypes.Information, _
                                  "Retract position and rotary clearance are correct.", _
                                  Now)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether mill machine name is correct.
    ''' </summary>
    Private Sub _CheckMillMachineName()
        Try
            Dim machineSetup As Esprit.MillMachineSetup = _Application.Document.MillMachineSetup
            ' A blank or whitespace-only program name is the accepted state. Any other text draws
            ' a caution that quotes the current name.
            If String.IsNullOrWhiteSpace(machineSetup.ProgramName) Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check program name.", _
                                LogRecord.MessageTypes.Information, _
                                "Program name is blank.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check program name.", _
                                LogRecord.MessageTypes.Caution, _
                                "Program name should be blank. Present setting is " & machineSetup.ProgramName & ".", _
                                Now)
            End If
            ' The four custom strings are checked one after another, for "(" or ")" only. If a
            ' string is Nothing, Contains throws; the method then ends at the catch and skips the
            ' remaining checks without a log entry.
            If machineSetup.CustomSettingStr1.Contains("(") OrElse machineSetup.CustomSettingStr1.Contains(")") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString1.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString1 contains parentheses.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString1.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString1 does not contains parentheses.", _
                                  Now)
            End If
            If machineSetup.CustomSettingStr2.Contains("(") OrElse machineSetup.CustomSettingStr2.Contains(")") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString2.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString2 contains parentheses.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString2.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString2 does not contains parentheses.", _
                                  Now)
            End If
            If machineSetup.CustomSettingStr3.Contains("(") OrElse machineSetup.CustomSettingStr3.Contains(")") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString3.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString3 contains parentheses.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString3.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString3 does not contains parentheses.", _
                                  Now)
            End If
            If machineSetup.CustomSettingStr4.Contains("(") OrElse machineSetup.CustomSettingStr4.Contains(")") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString4.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString4 contains parentheses.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString4.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString4 does not contains parentheses.", _
                                  Now)
            End If
            ' CustomSettingStr5 passes through three gates. A blank value gives a caution, a name
            ' not in _MachineTypeNames gives an "unknown" caution, and a known name that is also
            ' in _OldMachineTypeNames gives an "old name" caution. Only a known, current name logs
            ' Information.
            If String.IsNullOrWhiteSpace(machineSetup.CustomSettingStr5) Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check machine type name in CustomString5.", _
                                LogRecord.MessageTypes.Caution, _
                                "CustomString5 does not have text.", _
                                Now)
            Else
                If Not _MachineTypeNames.Contains(machineSetup.CustomSettingStr5) Then
                    _LogManager.Add(_PackageName, _
                                    _FolderName, _
                                    _TargetName, _
                                    "Check post type name in CustomString5.", _
                                    LogRecord.MessageTypes.Caution, _
                                    "CustomString5 has unknown machine type name.", _
                                    Now)
                Else
                    ' The old-name test is reached only for names already found in
                    ' _MachineTypeNames, so a name must appear in both lists to draw this caution.
                    If _OldMachineTypeNames.Contains(machineSetup.CustomSettingStr5) Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check post type name in CustomString5.", _
                                        LogRecord.MessageTypes.Caution, _
                                        "CustomString5 has old machine type name. Please use the latest name.", _
                                        Now)
                    Else
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check post type name in CustomString5.", _
                                        LogRecord.MessageTypes.Information, _
                                        "CustomString5 has correct machine type name.", _
                                        Now)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks whether CMS.xml, custom setting xml and template on machine setup exist.
    ''' </summary>
    Private Sub _CheckMillMachineTemplates()
        Try
            Dim machineSetup As Esprit.MillMachineSetup = _Application.Document.MillMachineSetup
            ' Mill setups get only the custom setting file check; the part transfer folder check
            ' runs for lathe setups alone. A blank CustomSettingStr5 logs nothing here.
            _CheckCustomSettingFileExistence(machineSetup.CustomSettingStr5)
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "LatheMachineSetup"

    ''' <summary>
    ''' Checks whether spindle C Direction is right.
    ''' </summary>
    Private Sub _CheckLatheMachineSpindleCAxisDirection()
        Try
            ' Spindle directions are not checked at all for mill machines in turning mode, so such
            ' setups get no spindle entries.
            If _IsMillMachineTurningMode() Then
                Exit Sub
            End If

            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup

            ' Display Definitions
            For Each s As Esprit.Spindle In machineSetup.Spindles
                ' Spindle 1 must be espCW_Positive and spindle 2 must be espCCW_Positive. Spindles
                ' with other numbers are ignored, and a setup that has neither number logs
                ' nothing.
                If s.Number = 1 Then
                    If s.CAxisDirection = EspritConstants.espCAxisDirection.espCW_Positive Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check spindle1 direction.", _
                                        LogRecord.MessageTypes.Information, _
                                        "Spindle1 has correct direction.", _
                                        Now)
                    Else
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check spindle1 direction.", _
                                        LogRecord.MessageTypes.Warning, _
                                        "Spindle1 should be CWPositive.", _
                                        Now)
                    End If
                End If
                If s.Number = 2 Then
                    If s.CAxisDirection = EspritConstants.espCAxisDirection.espCCW_Positive Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check spindle2 direction.", _
                                        LogRecord.MessageTypes.Information, _
                                        "Spindle2 has correct direction.", _
                                        Now)
                    Else
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check spindle2 direction.", _
                                        LogRecord.MessageTypes.Warning, _
                                        "Spindle2 should be CCWPositive.", _
                                        Now)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks whether turret radial output is right.
    ''' </summary>
    Private Sub _CheckLatheMachineTurretRadialOutput()

        Try
            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup
            ' Normal lathes have their turrets checked by number. For a mill machine in turning
            ' mode, only the first turret is checked, and it must be espRadial rather than
            ' diametral.
            If Not _IsMillMachineTurningMode() Then
                ' Turrets 1 and 3 must be espDiametral and turret 2 must be espDiametralReversed.
                ' Turrets with any other number are skipped without an entry.
                For Each t As Esprit.Turret In machineSetup.Turrets
                    If t.Number = 1 Then
                        If t.Mode = EspritConstants.espRadialValueMode.espDiametral Then
                            _LogManager.Add(_PackageName, _
                                            _FolderName, _
                                            _TargetName, _
                                            "Check Turret1 radial output.", _
                                            LogRecord.MessageTypes.Information, _
                                            "Turret1 has correct radial output.", _
                                            Now)
                        Else
                            _LogManager.Add(_PackageName, _
                                            _FolderName, _
                                            _TargetName, _
                                            "Check Turret1 radial output.", _
                                            LogRecord.MessageTypes.Warning, _
                                            "Turret1 should be Diametral.", _
                                            Now)
                        End If
                    ElseIf t.Number = 2 Then
                        If t.Mode = EspritConstants.espRadialValueMode.espDiametralReversed Then
                            _LogManager.Add(_PackageName, _
                                            _FolderName, _
                                            _TargetName, _
                                            "Check Turret2 radial output.", _
                                            LogRecord.MessageTypes.Information, _
                                            "Turret2 has correct radial output.", _
                                            Now)
                        Else
                            _LogManager.Add(_PackageName, _
                                            _FolderName, _
                                            _TargetName, _
                                            "Check Turret2 radial output.", _
                                            LogRecord.MessageTypes.Warning, _
                                            "Turret2 should be DiametralRev.", _
                                            Now)
                        End If
                    ElseIf t.Number = 3 Then
                        If t.Mode = EspritConstants.espRadialValueMode.espDiametral Then
                            _LogManager.Add(_PackageName, _
                                            _FolderName, _
                                            _TargetName, _
                                            "Check Turret3 radial output.", _
                                            LogRecord.MessageTypes.Information, _
                                            "Turret3 has correct radial output.", _
                                            Now)
                        Else
                            _LogManager.Add(_PackageName, _
                                            _FolderName, _
                                            _TargetName, _
                                            "Check Turret3 radial output.", _
                                            LogRecord.MessageTypes.Warning, _
                                            "Turret3 should be Diametral.", _
                                            Now)
                        End If
                    End If
                Next
            Else
                ' If the turret collection has no item at index 1, this access throws and the
                ' catch ends the method without an entry.
                If machineSetup.Turrets(1).Mode = EspritConstants.espRadialValueMode.espRadial Then
                    _LogManager.Add(_PackageName, _
                                    _FolderName, _
                                    _TargetName, _
                                    "Check MillingHead radial output.", _
                                    LogRecord.MessageTypes.Information, _
                                    "Milling head has correct radial output.", _
                                    Now)
                Else
                    _LogManager.Add(_PackageName, _
                                    _FolderName, _
                                    _TargetName, _
                                    "Check MillingHead radial output.", _
                                    LogRecord.MessageTypes.Warning, _
                                    "Milling head should be Radial.", _
                                    Now)
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks whether turret station tool position is correct. ESP file does not have this parameter. Only checks setup file.
    ''' </summary>
    Private Sub _CheckLatheMachineTurretStationToolPosition()
        Try
            ' The comparison ignores case, so ".ESP" is skipped too; .ems and all other extensions
            ' continue.
            If String.Compare(Path.GetExtension(_TargetPath), ".esp", True) = 0 Then
                Exit Sub
            End If
            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup
            ' Set once any station draws a caution. The final Information entry is logged only
            ' when no station drew one, which includes a setup with no stations at all.
            Dim didFind As Boolean = False

            ' This is a workaround for MSS002.par which will become a master only if tool length of T1 is 0 and it does not have 8 stations.
            If _IsMillMachineTurningMode() OrElse (machineSetup.Turrets.Count = 1 AndAlso machineSetup.Turrets(1).Stations.Count < 8) Then
                ' Turrets(1) is read only when the count is 1, because AndAlso stops at a false
                ' first operand. For example, a single turret with 6 stations exits here, while a
                ' single turret with 12 stations is checked.
                Exit Sub
            End If

            For Each t As Esprit.Turret In machineSetup.Turrets
                For Each s As Esprit.Station In t.Stations
                    ' A station passes only when X, Y and Z are all zero within 0.000001. A
                    ' non-zero X skips this block, and a non-zero Y or Z falls through an empty
                    ' branch, so all three cases reach the caution. For example, (0, 5, 0) and (3,
                    ' 0, 0) are each reported, while (0, 0, 0) reaches Continue For.
                    If CommonMath.IsEqual(s.ToolPositionX, 0, 0.000001) Then
                        If Not CommonMath.IsEqual(s.ToolPositionY, 0, 0.000001) Then
                        ElseIf Not CommonMath.IsEqual(s.ToolPositionZ, 0, 0.000001) Then
                        Else
                            Continue For ' Valid as long as two of x, y and z are 0.
                        End If
                    End If

                    ' Each offending station gets its own caution naming its TurretID and
                    ' StationID, so a single turret can add many entries.
                    _LogManager.Add(_PackageName, _
                                    _FolderName, _
                                    _TargetName, _
                                    "Check tool position setting.", _
                                    LogRecord.MessageTypes.Caution, _
                                    "ToolPosition should be (0, 0, 0). TurretID=" & t.TurretID & ", StationID=" & s.StationID, _
                                    Now)
                    didFind = True
                Next
            Next

            If Not didFind Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check tool position setting.", _
                                   LogRecord.MessageTypes.Information, _
                                   "ToolPosition setting is correct.", _
                                   Now)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Function _IsMillMachineTurningMode() As Boolean
        Dim isMillMachineTurningMode As Boolean = False
        Try
            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup
            ' Contains is case-sensitive and matches anywhere in the string, so "ANMV1" or "XNMH"
            ' marks turning mode while "nmv" does not. If the setup or its string cannot be read,
            ' the exception is swallowed and the result is False.
            If machineSetup.CustomSettingStr1.Contains("NMV") OrElse machineSetup.CustomSettingStr1.Contains("NMH") Then
                isMillMachineTurningMode = True
            End If
        Catch ex As Exception

        End Try
        Return isMillMachineTurningMode
    End Function

    ''' <summary>
    ''' Checks whether RTCP Coordinate Mode is fixed.
    ''' </summary>
    Private Sub _CheckLatheMachineRTCPCoordinateMode()
        Try
            ' Lathe setups must use espFixed, unlike mill setups, which must use
            ' espRotateWithPart.
            If _Application.Document.LatheMachineSetup.RTCPCoordinateMode = EspritConstants.espRTCPCoordinateMode.espFixed Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check RTCP coordinate mode.", _
                                LogRecord.MessageTypes.Information, _
                                "RTCP coordinate mode is correct.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check RTCP coordinate mode.", _
                                LogRecord.MessageTypes.Caution, _
                                "RTCP coordinate mode should be Fixed.", _
                                Now)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks whether Axial feedrate mode is axial only movement.
    ''' </summary>
    Private Sub _CheckLatheMachineAxisFeedrateMode()
        Try
            If _Application.Document.LatheMachineSetup.AxialFeedrateMode = EspritConstants.espAxialFeedrateMode.espAxialOnStraightMovement Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check axis feedrate mode.", _
                                LogRecord.MessageTypes.Information, _
                                "Axis Feedrate mode is correct.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check axis feedrate mode.", _
                                LogRecord.MessageTypes.Caution, _
                                "Axis Feedrate mode should be AxialOnlyMovement.", _
                                Now)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether rotary retract movement is tool change.
    ''' </summary>
    Private Sub _CheckLatheMachineRotaryRetractMovement()
        Try
            ' Only the retract position is tested for lathes. Unlike the mill check, there is no
            ' clearance-value test and no dependence on the file name.
            If _Application.Document.LatheMachineSetup.RotaryRetractPosition = EspritConstants.espRotaryRetractPosition.espToolChange Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check rotary retract movement.", _
                                LogRecord.MessageTypes.Information, _
                                "Retract position is correct.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check rotary retract movement.", _
                                LogRecord.MessageTypes.Caution, _
                                "Retract position should be tool change.", _
                                Now)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether machine name does not contains special chars.
    ''' </summary>
    Private Sub _CheckLatheMachineName()
        Try
            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup

            ' The machine name must contain none of "(", ")" or "_". Any one of them anywhere in
            ' the name draws a single caution, and its message appends the current name directly
            ' after the fixed text.
            If Not machineSetup.MachineName.Contains("(") AndAlso Not machineSetup.MachineName.Contains(")") AndAlso Not machineSetup.MachineName.Contains("_") Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check machine name.", _
                                LogRecord.MessageTypes.Information, _
                                "Machine name does not contains (, ) and _.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check machine name.", _
                                LogRecord.MessageTypes.Caution, _
                                "Machine name contains (, ) or _." & machineSetup.MachineName & ".", _
                                Now)
            End If


            ' The same rule applies as for mill setups: a blank program name is the accepted
            ' state, and any text draws a caution quoting it.
            If String.IsNullOrWhiteSpace(machineSetup.ProgramName) Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check program name.", _
                                LogRecord.MessageTypes.Information, _
                                "program name is blank.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check program name.", _
                                LogRecord.MessageTypes.Caution, _
                                "Program Name should be blank. Present setting is " & machineSetup.ProgramName & ".", _
                                Now)
            End If

            '                -------------------------------------------------------
            '                T1 video station human interface name.
            '                -------------------------------------------------------
            If machineSetup.CustomSettingStr1.Contains("(") OrElse machineSetup.CustomSettingStr1.Contains(")") OrElse machineSetup.CustomSettingStr1.Contains("_") Then
                ' For lathes the underscore is rejected along with the parentheses in
                ' CustomSettingStr1 to CustomSettingStr4, which is stricter than the mill check.
                ' Each string gets its own Information or Caution entry, and a Nothing string ends
                ' the method at the catch.
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString1.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString1 contains (, ) or _.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString1.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString1 does not contains (, ) and _.", _
                                  Now)
            End If

            '                -------------------------------------------------------
            '                T2 video station human interface name.
            '                -------------------------------------------------------
            If machineSetup.CustomSettingStr2.Contains("(") OrElse machineSetup.CustomSettingStr2.Contains(")") OrElse machineSetup.CustomSettingStr2.Contains("_") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString2.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString2 contains (, ) or _.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString2.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString2 does not contains (, ) and _.", _
                                  Now)
            End If

            '                -------------------------------------------------------
            '                M1 video station human interface name.
            '                -------------------------------------------------------
            If machineSetup.CustomSettingStr3.Contains("(") OrElse machineSetup.CustomSettingStr3.Contains(")") OrElse machineSetup.CustomSettingStr3.Contains("_") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString3.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString3 contains (, ) or _.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString3.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString3 does not contains (, ) and _.", _
                                  Now)
            End If


            '                -------------------------------------------------------
            '                Rotary axis human interface name.
            '                -------------------------------------------------------
            If machineSetup.CustomSettingStr4.Contains("(") OrElse machineSetup.CustomSettingStr4.Contains(")") OrElse machineSetup.CustomSettingStr4.Contains("_") Then
                _LogManager.Add(_PackageName, _
                                   _FolderName, _
                                   _TargetName, _
                                   "Check parentheses in CustomString4.", _
                                   LogRecord.MessageTypes.Caution, _
                                   "CustomString4 contains (, ) or _.", _
                                   Now)
            Else
                _LogManager.Add(_PackageName, _
                                  _FolderName, _
                                  _TargetName, _
                                  "Check parentheses in CustomString4.", _
                                  LogRecord.MessageTypes.Information, _
                                  "CustomString4 does not contains (, ) and _.", _
                                  Now)
            End If

            '                -------------------------------------------------------
            '                Post_Intance_Id.
            '                -------------------------------------------------------
            If String.IsNullOrWhiteSpace(machineSetup.CustomSettingStr5) Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check machine type name in CustomString5.", _
                                LogRecord.MessageTypes.Caution, _
                                "CustomString5 does not have text.", _
                                Now)
            Else
                ' Uses the same three gates as the mill check: first the unknown-name test, then
                ' the old-name test, then Information for a known, current name.
                If Not _MachineTypeNames.Contains(machineSetup.CustomSettingStr5) Then
                    _LogManager.Add(_PackageName, _
                                    _FolderName, _
                                    _TargetName, _
                                    "Check post type name in CustomString5.", _
                                    LogRecord.MessageTypes.Caution, _
                                    "CustomString5 has unknown machine type name.", _
                                    Now)
                Else
                    If _OldMachineTypeNames.Contains(machineSetup.CustomSettingStr5) Then
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check post type name in CustomString5.", _
                                        LogRecord.MessageTypes.Caution, _
                                        "CustomString5 has old machine type name. Please use the latest name.", _
                                        Now)
                    Else
                        _LogManager.Add(_PackageName, _
                                        _FolderName, _
                                        _TargetName, _
                                        "Check post type name in CustomString5.", _
                                        LogRecord.MessageTypes.Information, _
                                        "CustomString5 has correct machine type name.", _
                                        Now)
                    End If

                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether templates specified by program names exist.
    ''' </summary>
    Private Sub _CheckLatheMachineTemplates()
        Try
            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup
            ' Both template checks read CustomSettingStr5, and each returns quietly when it is
            ' blank; the blank case is reported by _CheckLatheMachineName instead.
            _CheckCustomSettingFileExistence(machineSetup.CustomSettingStr5)
            ' The part transfer check runs second. Because _CheckCustomSettingFileExistence
            ' catches its own errors, a failure there does not prevent this check from running.
            _CheckPartTransferTemplateExistence(machineSetup.CustomSettingStr5)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks whether custom setting file exists or not.
    ''' </summary>
    ''' <param name="PostType"></param>
    Private Sub _CheckCustomSettingFileExistence(ByVal PostType As String)
        Try
            ' A blank post type ends the check with no entry, so a missing CustomSettingStr5 is
            ' reported only by the machine name checks.
            If String.IsNullOrWhiteSpace(PostType) Then
                Exit Sub
            End If

            Dim techDataFolder As String = PathUtilities.GetDataFolder("Technology")
            techDataFolder = IO.Path.Combine(techDataFolder, "Custom Settings")
            ' The resulting path is <Technology data folder>\Custom Settings\<PostType>.xml; for
            ' example, post type "P01" gives ...\Custom Settings\P01.xml. Only that exact file
            ' name is tested.
            techDataFolder = IO.Path.Combine(techDataFolder, PostType & ".xml")

            ' File.Exists returns False both for a missing file and for a directory with that
            ' name, so either case gives the warning.
            If File.Exists(techDataFolder) Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check custom setting xml.", _
                                LogRecord.MessageTypes.Information, _
                                "Custom setting xml is found.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check custom setting xml.", _
                                LogRecord.MessageTypes.Warning, _
                                "Custom setting xml is not found.", _
                                Now)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks whether part transfer template exists or not.
    ''' </summary>
    ''' <param name="PostType"></param>
    Private Sub _CheckPartTransferTemplateExistence(ByVal PostType As String)
        Try
            ' The folder is checked only when a post type is set and
            ' MachineSetupUtilities.IsSubSpindleExisting returns True for the document; otherwise
            ' nothing is logged.
            If String.IsNullOrWhiteSpace(PostType) OrElse Not MachineSetupUtilities.IsSubSpindleExisting(_Application.Document) Then
                Exit Sub
            End If

            Dim techDir As String = PathUtilities.GetDataFolder("Technology")
            techDir = IO.Path.Combine(techDir, "Part Transfer")
            ' The expected directory is <Technology data folder>\Part Transfer\<PostType>; for
            ' example, "P01" gives ...\Part Transfer\P01. Only its existence is tested, not its
            ' contents.
            techDir = IO.Path.Combine(techDir, PostType)

            ' Directory.Exists returns False both for a missing path and for a file at that path,
            ' so either case gives the warning.
            If IO.Directory.Exists(techDir) Then
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check part transfer folder.", _
                                LogRecord.MessageTypes.Information, _
                                "Part transfer folder is found.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check part transfer folder.", _
                                LogRecord.MessageTypes.Warning, _
                                "Part transfer folder is not found.", _
                                Now)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks NT6600 LBB stations have change.
    ''' </summary>
    Private Sub _CheckNT6600LBBStations()
        Try
            Dim machineSetup As Esprit.LatheMachineSetup = _Application.Document.LatheMachineSetup
            ' Both markers are required. A setup whose CustomSettingStr1 lacks "NT" or whose
            ' CustomSettingStr3 lacks "LBB" leaves without an entry. Both tests are case-sensitive
            ' substring matches, so any string containing "NT" qualifies.
            If Not machineSetup.CustomSettingStr1.Contains("NT") OrElse Not machineSetup.CustomSettingStr3.Contains("LBB") Then
                Exit Sub
            End If

            ' Only the first turret's station count is tested. Exactly 4 gives Information, and
            ' any other count, such as 3 or 8, gives a caution. If the setup has no turret at
            ' index 1, the access throws and nothing is logged.
            If machineSetup.Turrets(1).Stations.Count = 4 Then
                ' 102, 114, 126, 128 uses post L06
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check NT LBB stations.", _
                                LogRecord.MessageTypes.Information, _
                                "Station number is correct.", _
                                Now)
            Else
                _LogManager.Add(_PackageName, _
                                _FolderName, _
                                _TargetName, _
                                "Check NT LBB stations.", _
                                LogRecord.MessageTypes.Caution, _
                                "Station number is not correct.", _
                                Now)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region

End Class
