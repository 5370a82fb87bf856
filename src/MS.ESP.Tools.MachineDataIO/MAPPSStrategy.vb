' Implements the MAPPS variant of IStrategy, which backs up a fixed ESPRIT Data folder on drive D
' to a cab archive and restores it from one. Export and import run between
' DisableMAPPSScreenChange and EnableMAPPSScreenChange, which create and then remove a marker file
' in the user temp folder. Both report percentages through ProgressChecker under
' _ProgressCheckerName. Import extracts the archive into a Temp folder beside Data, locates the
' extracted data root through _GetTempDataFolder, and hands it to MoveESPRITDataFolder.
' GetMachineDataPartNumber and ClearESPRITDataFolder read and empty the same Data folder, and both
' discard any exception.
Imports MS.VB.Utils.ExplorerUtilities
Imports System.IO
Imports MS.VB.Utils.FormControls
Imports System.Xml
Imports MS.VB.Utils.XMLUtilities
Imports MS.VB.Utils.CommonResources

Public Class MAPPSStrategy
    Inherits IStrategy


    ''' <summary>
    ''' _Type is inherited from IStrategy; setting it here marks the instance as the MAPPS variant.
    ''' </summary>
    Public Sub New()
        _Type = Types.MAPPS
    End Sub
    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled, so callers must treat Nothing as no selection.
    ''' </summary>
    Public Overrides Function GetExportFolderName() As String

        Dim Folder As String = vbNullString
        Dim folderDialog As FolderBrowserDialogEx
        Try
            folderDialog = New FolderBrowserDialogEx()

            If folderDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Folder = folderDialog.SelectedPath
            End If
        Catch ex As Exception
            Throw
        End Try
        Return Folder
    End Function

    ''' <summary>
    ''' As with the export folder, a cancelled dialog yields Nothing.
    ''' </summary>
    Public Overrides Function GetImportFileName() As String
        Dim File As String = vbNullString
        Dim fileDialog As OpenFileDialogEx
        Try
            fileDialog = New OpenFileDialogEx()
            fileDialog.Filter = ".cab"
            If fileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                File = fileDialog.FileName
            End If
        Catch ex As Exception
            Throw
        End Try
        Return File
    End Function

    Public Overrides Sub ExportMachineData(DestinationFolder As String)
        Dim SourceElement As String = "D:\My Documents\DP Technology\ESPRIT\Data"
        Dim DestinationFile As String = Nothing
        Dim SourceFolderEx, DestinationFolderEx As FolderEx
        Try
            ' The marker is created before any check, so every early throw still reaches the
            ' Finally that removes it.
            DisableMAPPSScreenChange()
            ProgressChecker.SaveProgress(_ProgressCheckerName, 0)
            If Not Directory.Exists(SourceElement) Then
                Throw New Exception("ESPRIT Data Folder is not existing")
            End If

            If Not Directory.Exists(DestinationFolder) Then
                FolderEx.Create(DestinationFolder)
            End If
            ProgressChecker.SaveProgress(_ProgressCheckerName, 5)
            SourceFolderEx = New FolderEx(SourceElement)
            DestinationFolderEx = New FolderEx(DestinationFolder)
            ' Free space must be more than twice the source size. For example, a 3 GB Data folder
            ' needs over 6 GB free, otherwise the export stops with progress left at 5.
            If SourceFolderEx.GetSize * 2 > DestinationFolderEx.GetTotalFreeSpace Then
                Throw New Exception("Destination Drive does not have enough free space")
            End If
            ProgressChecker.SaveProgress(_ProgressCheckerName, 25)
            ' The name carries the local time to the second in yyyyMMdd_HH-mm-ss form, so
            ' successive exports normally produce separate archives.
            DestinationFile = Path.Combine(DestinationFolder, String.Concat("EspritMachineData_", DateTime.Now.ToString("yyyyMMdd_HH-mm-ss"), ".cab"))
            FolderEx.Compress(SourceElement, DestinationFile)
            ProgressChecker.SaveProgress(_ProgressCheckerName, 100)
        Catch ex As Exception
            Throw
        Finally
            EnableMAPPSScreenChange()
        End Try
    End Sub

    Public Overrides Sub ImportMachineData(SourceFile As String)
        Dim DestinationFolder As String = "D:\My Documents\DP Technology\ESPRIT\Data"
        Dim TempDataFolder As String
        Dim TempFolder As String = "D:\My Documents\DP Technology\ESPRIT\Temp"
        Try
            DisableMAPPSScreenChange()
            ProgressChecker.SaveProgress(_ProgressCheckerName, 0)
            If Not File.Exists(SourceFile) Then
                Throw New Exception("File is not existing")
            End If

            ProgressChecker.SaveProgress(_ProgressCheckerName, 5)

            If (Not (Directory.Exists(TempFolder))) Then
                FolderEx.Create(TempFolder)
            End If
            ' Emptying Temp first keeps files left from earlier runs out of the extracted tree
            ' that is searched next.
            FolderEx.DeleteElements(TempFolder)
            ProgressChecker.SaveProgress(_ProgressCheckerName, 10)
            CabFile.Extract(SourceFile, TempFolder)
            TempDataFolder = _GetTempDataFolder(TempFolder, Path.GetFileNameWithoutExtension(SourceFile))

            ProgressChecker.SaveProgress(_ProgressCheckerName, 50)
            MoveESPRITDataFolder(TempDataFolder, DestinationFolder)
            ProgressChecker.SaveProgress(_ProgressCheckerName, 100)
        Catch ex As Exception
            Throw
        Finally
            ' Temp is deleted on success and on failure alike, and the marker is removed only
            ' after that.
            FolderEx.Delete(TempFolder)
            EnableMAPPSScreenChange()
        End Try
    End Sub

    ''' <summary>
    ''' Moves every top-level subfolder of Source into Destination, then every top-level file, each
    ''' keeping its own name.
    ''' </summary>
    Protected Sub MoveESPRITDataFolder(Source As String, Destination As String)
        Dim DestinationEl As String
        Dim Count As Integer
        Dim SourceEl As String
        Dim SourceElements() As String
        ' Any exception stops the remaining moves and is passed to the caller, so
        ' ImportMachineData does not report 100.
        Try
            SourceElements = Directory.GetDirectories(Source)
            Count = 0
            For Each SourceEl In SourceElements
                DestinationEl = Path.Combine(Destination, Path.GetFileName(SourceEl))
                ' Esprit_Files and NC_Files are moved with True and the "old_" prefix. Every other
                ' folder is moved with False and "bak_".
                Select Case Path.GetFileName(SourceEl)
                    Case "Esprit_Files"
                        FolderEx.Move(SourceEl, DestinationEl, True, "old_", False)
                    Case "NC_Files"
                        FolderEx.Move(SourceEl, DestinationEl, True, "old_", False)
                    Case Else
                        FolderEx.Move(SourceEl, DestinationEl, False, "bak_", False)
                End Select

                Count += 1
                ' Folder moves fill the range from 50 to 95. With 3 folders, after the second move
                ' the value is 45 / 3 * 2 = 30, giving 80. When there are no folders the loop
                ' never runs, so no division by zero occurs.
                ProgressChecker.SaveProgress(_ProgressCheckerName, 50 + CInt(45 / SourceElements.Count * Count))
            Next

            ' The array is reused for files, but file moves add no progress; only the caller sets
            ' 100.
            SourceElements = Directory.GetFiles(Source)
            For Each SourceEl In SourceElements
                DestinationEl = Path.Combine(Destination, Path.GetFileName(SourceEl))
                FileEx.Move(SourceEl, DestinationEl, False, "bak_", False)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the Value attribute of /ESPRIT-INFO/ESPRITMachineData from ESPRITMachineData.xml in
    ''' the Data folder.
    ''' </summary>
    Public Overrides Function GetMachineDataPartNumber() As String
        Dim PartNumber As String = Nothing
        Dim DocPath As String = Path.Combine("D:\My Documents\DP Technology\ESPRIT\Data", "ESPRITMachineData.xml")
        Dim XMLDoc As New XmlDocument()
        Dim XMLNode As XmlNode = Nothing
        Dim ErrorMessage As String = Nothing
        Dim NodePath As String
        Try
            XMLDoc.Load(DocPath)
            NodePath = "/ESPRIT-INFO/ESPRITMachineData"
            XMLReadUtilities.GetSingleNode(XMLDoc, NodePath, XMLNode, False)
            NodePath = "Value"
            XMLReadUtilities.GetAttribute(XMLNode, NodePath, PartNumber, False)
        Catch ex As Exception

        End Try

        Return PartNumber
    End Function

    Public Overrides Sub ClearESPRITDataFolder()
        Dim DestinationFolder As String = "D:\My Documents\DP Technology\ESPRIT\Data"
        Try
            ' All steps share one Try, so an exception at any deletion skips the remaining ones
            ' and is discarded.
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "Documents"))
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "Esprit_Files"))
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "NC_Files"))
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "OptionModels"))
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "Post"))
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "Technology"))
            FolderEx.DeleteElements(Path.Combine(DestinationFolder, "Templates"))
            File.Delete(Path.Combine(DestinationFolder, "ESPRITMachineData.xml"))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty marker file and closes it at once, so only its existence matters. Failures
    ''' are ignored, which lets the export or import go ahead without the marker.
    ''' </summary>
    Private Sub DisableMAPPSScreenChange()
        Dim FileStream As FileStream = Nothing
        Try
            '$$$CAMFeatureChangeRestriction$$$.tmp
            Dim Path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "$$$CAMFeatureChangeRestriction$$$" + ".tmp")
            Try
                FileStream = File.Create(Path)
            Finally
                If Not FileStream Is Nothing Then
                    FileStream.Close()
                End If
            End Try
        Catch ex As Exception

        Finally
            If Not FileStream Is Nothing Then
                FileStream.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the marker if it exists. The Finally repeats the existence check and the delete
    ''' after the Catch has discarded any error from the first attempt.
    ''' </summary>
    Private Sub EnableMAPPSScreenChange()
        Dim Path As String = Nothing
        Try
            '$$$CAMFeatureChangeRestriction$$$.tmp
            Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "$$$CAMFeatureChangeRestriction$$$" + ".tmp")
            If System.IO.File.Exists(Path) Then
                System.IO.File.Delete(Path)
            End If
        Catch ex As Exception
        Finally
            If System.IO.File.Exists(Path) Then
                System.IO.File.Delete(Path)
            End If
        End Try
    End Sub

End Class
