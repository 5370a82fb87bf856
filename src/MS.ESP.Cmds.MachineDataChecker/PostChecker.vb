' Checks that a single post processor file name follows the E1?MSP- pattern and contains no
' underscore, logging one record under the Post folder name.
Imports Esprit = ESPRIT
Imports EspritConstants = ESPRIT.Constants
Imports MS.ESP.Utils
Imports System.IO

Public Class PostChecker
    Inherits IChecker
    'pst

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
       Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "Post"
        _TargetName = System.IO.Path.GetFileName(TargetPath)
    End Sub

    Public Overrides Sub DoCheck()
        'check file name
        _CheckFileNameFormat()
    End Sub

    Private Sub _CheckFileNameFormat()
        ' Characters 1–2 must be E1 and characters 4–7 must be MSP-, while character 3 is free.
        ' E1AMSP-X.pst passes, but E1MSP-X.pst fails because Mid returns SP-X.
        If "E1" <> Left(_TargetName, 2) OrElse "MSP-" <> Mid(_TargetName, 4, 4) Then
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name format.", LogRecord.MessageTypes.Warning,
                            "File name should be E1*MSP-***.", Now)
            Exit Sub
        End If
        ' The whole name, extension included, is searched, and only the first failing rule is
        ' logged.
        If _TargetName.Contains("_") Then
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name format.", LogRecord.MessageTypes.Warning,
                            "File name should not contain _.", Now)
            Exit Sub
        End If
        _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name format.", LogRecord.MessageTypes.Information,
                            "File name format is correct.", Now)
    End Sub

End Class
