Imports System.IO
Imports Esprit = ESPRIT
Imports EspritConstants = ESPRIT.Constants
Imports MS.VB.Utils.ExplorerUtilities
Imports System.Xml
Imports MS.VB.Utils.XMLUtilities
Imports MS.ESP.Cmds.GlobalCustomSettingUtility
Public Class CustomSettingsFolderChecker
    Inherits IChecker

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
        Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "Technology\Custom Settings"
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
                ' The extension comparison ignores case, so Settings.XML counts as well as
                ' Settings.xml; files with other extensions are neither checked nor counted.
                If String.Compare(iele.Extension, ".xml", True) = 0 Then
                    Dim iChecker As IChecker = New CustomSettingTemplateChecker(_Application, _LogManager, iele.FullName, _CheckType, _PackageName)
                    iChecker.DoCheck()
                    iCount += 1
                End If
            Next
            ' With one XML file the count is 1 and an Information record is written. With none,
            ' the folder has passed its existence check but still gets a Warning here.
            If iCount > 0 Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check xml existence.", LogRecord.MessageTypes.Information, "Number of xml is one or more.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check xml existence.", LogRecord.MessageTypes.Warning, "Xml is not found.", Now)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
