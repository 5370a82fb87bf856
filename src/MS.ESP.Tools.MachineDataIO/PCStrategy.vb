Imports MS.VB.Utils.ExplorerUtilities
Imports MS.VB.Utils.FormControls
Imports MS.ESP.Utils.PathUtilities
Public Class PCStrategy
    Inherits IStrategy

    Public Sub New()
        MyBase.New()
        Me._Type = Types.PC
    End Sub

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled.
    ''' </summary>
    Public Overrides Function GetExportFolderName() As String
        Dim strRetVal As String = Nothing
        Try

            Dim fbdFolders As New System.Windows.Forms.FolderBrowserDialog()
            If fbdFolders.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strRetVal = fbdFolders.SelectedPath
            End If

        Catch ex As Exception
            Throw
        End Try
        Return strRetVal
    End Function

    ''' <summary>
    ''' Returns Nothing when cancelled; only .cab files are offered.
    ''' </summary>
    Public Overrides Function GetImportFileName() As String
        Dim strRetVal As String = Nothing
        Try

            Dim ofdFolders As New System.Windows.Forms.OpenFileDialog()
            ofdFolders.Filter = "CAB File(*.cab)|*.cab"
            If ofdFolders.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strRetVal = ofdFolders.FileName
            End If

        Catch ex As Exception
            Throw
        End Try
        Return strRetVal
    End Function

    Public Overrides Sub ExportMachineData(ByVal DestinationFolder As String)

    End Sub

    Public Overrides Sub ImportMachineData(ByVal SourceFile As String)
        Dim strMoveToPath As String
        Dim strExtractedESPRITData As String = Nothing
        Try

            ' Progress goes 0, 5, 15, 40, then up to 85 while folders are moved, then 90 and
            ' 100; each step must stay above the one before it.
            ProgressChecker.SaveProgress(_ProgressCheckerName, 0)

            If System.IO.File.Exists(SourceFile) = False Then Throw New Exception("File is not existing")

            ProgressChecker.SaveProgress(_ProgressCheckerName, 5)

            'Prepare the extraction path.
            strExtractedESPRITData = IO.Path.Combine(System.IO.Path.GetTempPath, "$$$ESPRITMachineData$$$")
            ' The folder name is fixed, so it may still hold files from an earlier run. It is
            ' emptied next so those files are not moved along with this archive.
            FolderEx.Create(strExtractedESPRITData)

            'First clear the extraction folder.
            FolderEx.DeleteElements(strExtractedESPRITData)

            ProgressChecker.SaveProgress(_ProgressCheckerName, 15)

            'Extract the Machine Data.
            CabFile.Extract(SourceFile, strExtractedESPRITData)

            ' The folder to move is found from the extraction folder and the archive name
            ' without extension, e.g. "D:\Data\Mill5.cab" gives "Mill5".
            strMoveToPath = _GetTempDataFolder(strExtractedESPRITData, System.IO.Path.GetFileNameWithoutExtension(SourceFile))

            ProgressChecker.SaveProgress(_ProgressCheckerName, 40)

            MoveESPRITDataFolder(strMoveToPath)

            ProgressChecker.SaveProgress(_ProgressCheckerName, 90)

            ' This runs after the move, so matching old folders are deleted even if this
            ' archive has just brought them in.
            _CleanupOldDataFromE20011ToE2012()

            ProgressChecker.SaveProgress(_ProgressCheckerName, 100)

        Catch ex As Exception
            ' The caller sees the failure, and the Finally block still deletes the extraction
            ' folder.
            Throw
        Finally
            'Cleanup - Delete the Temp Cab Folder.
            FolderEx.Delete(strExtractedESPRITData)
        End Try
    End Sub
    ''' <summary>
    ''' A failed move is passed on, so the import stops before cleanup and does not report 100.
    ''' </summary>
    Protected Sub MoveESPRITDataFolder(ByVal Source As String)
        Try

            Dim MoveToFolder As String = PathUtilities.GetDataFolder("DataFolder")
            ' Only the top-level subfolders are matched by name. Their contents go along with
            ' the folder.
            Dim arrFolders() As String = System.IO.Directory.GetDirectories(Source)
            Dim counter As Integer = 0
            For Each SourceFolder As String In arrFolders
                Select Case IO.Path.GetFileName(SourceFolder)
                    ' Only Esprit_Files and NC_Files pass True as the third argument; all
                    ' other targets pass False.
                    Case "Esprit_Files"
                        'For "Esprit_Files" first old Esprit Test files need to be cleared up.
                        'Then all files should be put in the right place.
                        FolderEx.Move(SourceFolder, PathUtilities.GetDataFolder("Esprit_Files"), True, "old_", True)
                    Case "NC_Files"
                        'For "NC_Files" first old Esprit Test files need to be cleared up.
                        'Then all files should be put in the right place.
                        FolderEx.Move(SourceFolder, PathUtilities.GetDataFolder("NC_Files"), True, "old_", True)
                    Case "Post"
                        'For the 'Post' folder the user has to decide, if the fur plus files should replace the originals,
                        'or backups should be created. When just doing backups, we want to preserve the file extension in
                        'this case.
                        FolderEx.Move(SourceFolder, PathUtilities.GetDataFolder("Post"), False, "bak_", True)
                    Case "Technology"
                        'Same as for Post
                        FolderEx.Move(SourceFolder, PathUtilities.GetDataFolder("Technology"), False, "bak_", True)
                    Case "Templates"
                        'Same as for Post
                        FolderEx.Move(SourceFolder, PathUtilities.GetDataFolder("Templates"), False, "bak_", True)
                    ' An unknown folder keeps its name and goes directly under the data
                    ' folder.
                    Case Else
                        'Create any other Folder (which is unknown by Esprit).
                        FolderEx.Move(SourceFolder, IO.Path.Combine(MoveToFolder, IO.Path.GetFileName(SourceFolder)), False, "bak_", True)
                End Select
                counter += 1

                ' Here "/" is floating-point division and CInt rounds the result. With 4
                ' folders, the first gives 40 + CInt(11.25) = 51 and the last gives 85. The
                ' loop does not run when there are no subfolders, so Count is never zero here.
                ProgressChecker.SaveProgress(_ProgressCheckerName, 40 + CInt(45 / arrFolders.Count * counter))
            Next

            'Get all files from the data folder.
            arrFolders = System.IO.Directory.GetFiles(Source)
            ' Top-level files go to the data folder root and do not move the progress value.
            For Each SourceFolder As String In arrFolders
                'For the files we want backups to be created. When just doing backups, we want to preserve the file extension in
                'this case.
                FileEx.Move(SourceFolder, IO.Path.Combine(MoveToFolder, IO.Path.GetFileName(SourceFolder)), False, "bak_", True)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each sub-step has its own Try, so a failure in one does not skip the others.
    ''' </summary>
    Private Sub _CleanupOldDataFromE20011ToE2012()
        Try

            _CleanupOldDataFromE20011ToE2012_CustomSettings()
            _CleanupOldDataFromE20011ToE2012_PartTransfer()
            _CleanupOldDataFromE20011ToE2012_RotaryTables()

        Catch ex As Exception
            'Go on just in case errors occur. It is not really needed to clean up old data.
        End Try
    End Sub

    Private Sub _CleanupOldDataFromE20011ToE2012_CustomSettings()
        Try

            Dim strCustomSettingsPath As String = IO.Path.Combine(PathUtilities.GetDataFolder("Technology"), "Custom Settings")

            If IO.Directory.Exists(strCustomSettingsPath) = False Then Exit Sub

            Dim CustomSettingsFolder As New FolderEx(strCustomSettingsPath)
            Dim listFiles As New List(Of IElement)

            CustomSettingsFolder.GetFiles(listFiles)
            ' Contains is case-sensitive and needs the underscore, so a file named exactly
            ' "Custom_Settings.rsd" is kept.
            For Each currentFileEx As FileEx In listFiles
                'E20111 and E2012 both have the same 'Custom_Settings.rsd' file.
                'The problem is that there were several variants of this file - depending on the installed models.
                'So both systems have an individual version of this file.
                'Because of this, the files should be get deleted.
                If currentFileEx.Name.Contains("Custom_Settings_") Then
                    IO.File.Delete(currentFileEx.FullName)
                End If
            Next

        Catch ex As Exception
            'In case of an Exception do nothing of it.
        End Try
    End Sub
    Private Sub _CleanupOldDataFromE20011ToE2012_PartTransfer()
        Try

            Dim strPartTransferPath As String = IO.Path.Combine(PathUtilities.GetDataFolder("Technology"), "Part Transfer")

            If IO.Directory.Exists(strPartTransferPath) = False Then Exit Sub

            Dim PartTransferFolder As New FolderEx(strPartTransferPath)
            Dim listSubFolders As New List(Of IElement)

            PartTransferFolder.GetSubFolders(listSubFolders)
            ' Contains matches substrings, so every name holding "NT_S" is deleted, including
            ' the NT_SZ variants listed after it.
            For Each currentSubFolder As FolderEx In listSubFolders
                'To speed up the import of machine data, all E20011 NT-Folders should be removed.
                If currentSubFolder.Name.Contains("NT_S") OrElse _
                    currentSubFolder.Name.Contains("NT_SZ") OrElse _
                    currentSubFolder.Name.Contains("NT1000_S") OrElse _
                    currentSubFolder.Name.Contains("NT1000_SZ") OrElse _
                    currentSubFolder.Name.Contains("NT1000_SZM") OrElse _
                    currentSubFolder.Name.Contains("NT1000_W") OrElse _
                    currentSubFolder.Name.Contains("NT1000_WZ") OrElse _
                    currentSubFolder.Name.Contains("NT1000_WZM") OrElse _
                    currentSubFolder.Name.Contains("NTX_S") OrElse _
                    currentSubFolder.Name.Contains("NTX_SZ") OrElse _
                    currentSubFolder.Name.Contains("NTX_SZM") OrElse _
                    currentSubFolder.Name.Contains("NZ_T2") OrElse _
                    currentSubFolder.Name.Contains("NZ_T3") Then
                    FolderEx.Delete(currentSubFolder.FullName)
                End If
            Next

        Catch ex As Exception
            'In case of an Exception do nothing of it.
        End Try
    End Sub
    Private Sub _CleanupOldDataFromE20011ToE2012_RotaryTables()
        Try

            ' Four fixed sizes are removed under Metric and under Inch; the paths are built
            ' and deleted without checking that they exist.
            Dim strRotaries As String = IO.Path.Combine(PathUtilities.GetDataFolder("OptionModels"), "Rotary Tables")

            'To speed up the import of machine data, all E20011 Rotary-Folders should be removed.
            'Metric
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Metric\DDRT_200"))
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Metric\DDRT_260"))
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Metric\DDRT_300"))
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Metric\DDRT_400"))
            'Inch
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Inch\DDRT_200"))
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Inch\DDRT_260"))
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Inch\DDRT_300"))
            FolderEx.Delete(IO.Path.Combine(strRotaries, "Inch\DDRT_400"))

        Catch ex As Exception
            'In case of an Exception do nothing of it.
        End Try
    End Sub
    ''' <summary>
    ''' The PC strategy always returns an empty part number.
    ''' </summary>
    Public Overrides Function GetMachineDataPartNumber() As String
        Return ""
    End Function

    ''' <summary>
    ''' A single Try covers all steps, so the first failure silently skips the remaining
    ''' deletions.
    ''' </summary>
    Public Overrides Sub ClearESPRITDataFolder()
        Try

            ' Documents and OptionModels are built under the data folder, while the other
            ' folders come from their own named entries.
            FolderEx.DeleteElements(IO.Path.Combine(PathUtilities.GetDataFolder("DataFolder"), "Documents"))
            FolderEx.DeleteElements(PathUtilities.GetDataFolder("Esprit_Files"))
            FolderEx.DeleteElements(PathUtilities.GetDataFolder("NC_Files"))
            FolderEx.DeleteElements(IO.Path.Combine(PathUtilities.GetDataFolder("DataFolder"), "OptionModels"))
            FolderEx.DeleteElements(PathUtilities.GetDataFolder("Post"))
            FolderEx.DeleteElements(PathUtilities.GetDataFolder("Technology"))
            FolderEx.DeleteElements(PathUtilities.GetDataFolder("Templates"))

            ' File.Delete does not throw when the file is missing.
            System.IO.File.Delete(System.IO.Path.Combine(PathUtilities.GetDataFolder("DataFolder"), "ESPRITMachineData.xml"))

        Catch ex As Exception
            'In case of an Exception do nothing of it.
        End Try
    End Sub
End Class
