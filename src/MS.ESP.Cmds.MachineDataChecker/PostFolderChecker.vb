' Checks the Post data folder. After logging whether the folder exists, it runs a PostChecker on
' each .pst file returned by FolderEx.GetFiles, then logs whether at least one such template was
' found. The per-file name checks and the summary share the caller's log manager, check type and
' package name, and any exception is rethrown to the caller.
Imports System.IO
Imports Esprit = ESPRIT
Imports EspritConstants = ESPRIT.Constants
Imports MS.VB.Utils.ExplorerUtilities

Public Class PostFolderChecker
    Inherits IChecker
    '机床后处理模型
    '机床后处理sub文件
    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
        Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "Post"
    End Sub

    Public Overrides Sub DoCheck()
        Try
            'check folder existence
            If Directory.Exists(_TargetPath) Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Information, "Folder is existing.", Now)
                'check template
                _CheckTemplates()
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Warning, "Folder is not existing.", Now)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub _CheckTemplates()
        Try

            Dim ifo As New FolderEx(_TargetPath)
            Dim iElements As New List(Of IElement)
            Dim iCount As Integer = 0
            ifo.GetFiles(iElements)
            For Each iele As FileEx In iElements
                ' The comparison ignores case, so .PST files are checked and counted too; other
                ' files are skipped without a record.
                If String.Compare(iele.Extension, ".pst", True) = 0 Then
                    Dim iChecker As IChecker = New PostChecker(_Application, _LogManager, iele.FullName, _CheckType, _PackageName)
                    iChecker.DoCheck()
                    iCount += 1
                End If
            Next
            ' The count includes files whose names fail the PostChecker format rules, so a folder
            ' holding only badly named .pst files still gets the Information record.
            If iCount > 0 Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of templates.", LogRecord.MessageTypes.Information, "Number of templates is one or more.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of templates.", LogRecord.MessageTypes.Warning, "Templates are not existing.", Now)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
