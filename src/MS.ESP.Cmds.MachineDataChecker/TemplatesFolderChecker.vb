' Checks a Templates folder: it logs whether the folder exists, hands each .est file to a
' TemplateChecker, and finally logs whether the number of templates is even and at least two. Each
' TemplateChecker opens its file as the active document, so templates are opened one after another
' in file-list order.
Imports System.IO
Imports ESPRIT = Esprit
Imports MS.VB.Utils.ExplorerUtilities

Public Class TemplatesFolderChecker
    Inherits IChecker


#Region "Constructor"
    Public Sub New(ByRef Application As ESPRIT.Application, _
                ByRef LogManager As LogManager, _
                ByVal TargetPath As String, _
                Optional ByVal CheckType As IChecker.CheckTypes = CheckTypes.Unknown, _
                Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, Nothing, PackageName)

        _FolderName = "Templates"
    End Sub
#End Region


#Region "Methods"
    Public Overrides Sub DoCheck()

        Try
            If Directory.Exists(_TargetPath) Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Information, "Folder is existing.", Now)
                Call _CheckTemplates()
            Else
                ' A missing Templates folder is a Caution, where a missing Technology folder is a
                ' Warning.
                _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Caution, "Folder is not existing.", Now)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub _CheckTemplates()
        Try
            Dim Folder As New FolderEx(_TargetPath)
            Dim Files As New List(Of IElement)
            Dim NumberOfTemplate As Integer

            NumberOfTemplate = 0

            Folder.GetFiles(Files)

            For Each File As FileEx In Files
                ' Only .est files count, matched without regard to case; other files are neither
                ' checked nor counted.
                If String.Compare(File.Extension, ".est", True) = 0 Then
                    Dim Checker As New TemplateChecker(_Application, _LogManager, File.FullName, _CheckType, _PackageName)
                    ' An exception escaping a template check is rethrown, so the remaining
                    ' templates and the count entry are skipped.
                    Checker.DoCheck()
                    NumberOfTemplate = NumberOfTemplate + 1
                End If
            Next

            ' An odd count of three or more is not even; one is less than two.
            If NumberOfTemplate > 1 AndAlso NumberOfTemplate Mod 2 = 0 Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of templates.", LogRecord.MessageTypes.Information, "Number of templates is two or more.", Now)
            ElseIf NumberOfTemplate > 1 Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of templates.", LogRecord.MessageTypes.Warning, "Number of templates is not even.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check number of templates.", LogRecord.MessageTypes.Warning, "Number of templates is less than two.", Now)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

End Class
