' Represents a single turret holder file under OptionModels\Turret Holders; its DoCheck is empty,
' so running it writes no log record.
Imports System.IO
Imports Esprit = ESPRIT
Public Class TurretHolderChecker
    Inherits IChecker

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
        Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "OptionModels\Turret Holders"
        _TargetName = Path.GetFileName(TargetPath)
    End Sub

    Public Overrides Sub DoCheck()
    End Sub
End Class
