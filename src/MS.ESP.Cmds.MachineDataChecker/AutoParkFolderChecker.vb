' Checks the Auto Park technology folder of a package, but only when the open document is in
' turning mode. DoCheck logs whether the target folder exists. Only when it does, it looks for an
' XML file named after the first six characters of the package name. Every result goes to the
' shared log manager under the Technology\Auto Park folder name.
Imports System.IO
Imports Esprit = ESPRIT
Imports EspritConstants = ESPRIT.Constants
Imports MS.VB.Utils.ExplorerUtilities
Imports System.Xml
Imports MS.VB.Utils.XMLUtilities
Public Class AutoParkFolderChecker
    Inherits IChecker

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
       Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "Technology\Auto Park"
        _TargetName = Path.GetFileName(TargetPath)
    End Sub

    Public Overrides Sub DoCheck()
        Try
            '仅针对车床
            If _Application.Document.MachiningMode <> EspritConstants.espMachiningMode.espTurning Then
                ' Any other machining mode skips the check entirely and writes no log record.
                Return
            End If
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
            ' For a package name such as ABC123-lathe, the file looked for is ABC123.xml inside
            ' the target folder; a name of six characters or fewer is used whole.
            Dim iXMLFile As String = Path.Combine(_TargetPath, Left(PackageName, 6) & ".xml")
            '仅检查xml文件是否存在
            If File.Exists(iXMLFile) Then
                _LogManager.Add(_PackageName, _FolderName, "", "Check file existence.", LogRecord.MessageTypes.Information, "File is existing.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, "", "Check file existence.", LogRecord.MessageTypes.Warning, "File is not existing.", Now)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
