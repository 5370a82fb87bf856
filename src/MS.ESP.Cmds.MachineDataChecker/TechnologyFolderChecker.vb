' Checks a Technology folder: it logs whether the folder exists and, if it does, runs the
' sub-checks chosen by the check type. A post package check only inspects Custom Settings. Any
' other type checks the machine setup (.ems) files in the folder, then the Part Transfer, Custom
' Settings and Auto Park subfolders, each through its own checker that shares this log and
' package. Exceptions from any sub-check are rethrown, so one failure stops the checks after it.
Imports System.IO
Imports ESPRIT = Esprit
Imports MS.VB.Utils.ExplorerUtilities

Public Class TechnologyFolderChecker
    Inherits IChecker


#Region "Constructor"
    Public Sub New(ByRef Application As ESPRIT.Application, _
                   ByRef LogManager As LogManager, _
                   ByVal TargetPath As String, _
                   Optional ByVal CheckType As IChecker.CheckTypes = CheckTypes.Unknown, _
                   Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, Nothing, PackageName)

        _FolderName = "Technology"
    End Sub
#End Region


#Region "Methods"
    Public Overrides Sub DoCheck()

        Try
            If Directory.Exists(_TargetPath) Then
                ' The empty file name marks a folder-level entry.
                _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Information, "Folder is existing.", Now)

                Call _CheckElements()
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Warning, "Folder is not existing.", Now)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub


    Private Sub _CheckElements()

        Try
            If CheckType = CheckTypes.PostPackages Then
                ' This is post package check.
                Call _CheckCustomSettings()
            Else
                ' Entries appear in the log in the order these checks run, and an exception thrown
                ' by one skips the ones after it.
                Call _CheckMachineSetups()
                Call _CheckPartTransfers()
                Call _CheckCustomSettings()
                Call _CheckAutoPark()
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub _CheckMachineSetups()

        Try
            Dim Folder As New FolderEx(_TargetPath)
            Dim Files As New List(Of IElement)
            Dim MachineSetups As New List(Of String)

            Folder.GetFiles(Files)

            For Each File As FileEx In Files
                ' The extension match ignores case, so .EMS and .ems are both checked.
                If String.Compare(File.Extension, ".ems", True) = 0 Then
                    ' Each setup file is checked on its own before the count is evaluated.
                    Dim EmsChecker As New MachineSetupChecker(_Application, _LogManager, File.FullName, _CheckType, _PackageName)
                    EmsChecker.DoCheck()
                    MachineSetups.Add(File.Name)
                End If
            Next

            ' An odd count of three or more is not even; one is less than two.
            If MachineSetups.Count > 1 AndAlso MachineSetups.Count Mod 2 = 0 Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of machine setups.", LogRecord.MessageTypes.Information, "Number of machine setups is two or more.", Date.Now)
            ElseIf MachineSetups.Count > 1 Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of machine setups.", LogRecord.MessageTypes.Warning, "Number of Machine Setup is not even.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of machine setups.", LogRecord.MessageTypes.Warning, "Number of machine setups is less than two.", Now)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub _CheckCustomSettings()
        Dim CustomSettingsChecker As CustomSettingsFolderChecker
        ' The sub-checker gets the Custom Settings path under this folder whether or not it
        ' exists; handling a missing folder is left to that checker.
        CustomSettingsChecker = New CustomSettingsFolderChecker(_Application, _LogManager, Path.Combine(_TargetPath, "Custom Settings"), _CheckType, _PackageName)
        CustomSettingsChecker.DoCheck()
    End Sub

    Private Sub _CheckPartTransfers()
        Dim PartTransferChecker As PartTransferFolderChecker
        ' PartTransferFolderChecker does nothing when this subfolder is missing, so no entry is
        ' logged for its absence.
        PartTransferChecker = New PartTransferFolderChecker(_Application, _LogManager, Path.Combine(_TargetPath, "Part Transfer"), _CheckType, _PackageName)
        PartTransferChecker.DoCheck()
    End Sub

    Private Sub _CheckAutoPark()
        Dim AutoParkChecker As AutoParkFolderChecker
        AutoParkChecker = New AutoParkFolderChecker(_Application, _LogManager, Path.Combine(_TargetPath, "Auto Park"), _CheckType, _PackageName)
        AutoParkChecker.DoCheck()
    End Sub
#End Region

End Class
