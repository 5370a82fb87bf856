' Checks a post package in four steps: clear the data folder, import the package's cab file, run
' the Documents, Post and Technology folder checkers over the resulting data folders, and clear
' the data folder again.
Imports EventDef = MS.ESP.Cmds.MachineDataChecker.CheckerEventsDef
Imports MS.ESP.Utils
Imports MS.ESP.Cmds.PartTransfer
Public Class PostPackageChecker
    Inherits IPackageChecker
    '后处理集合文件
    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String)
        MyBase.New(Application, LogManager, TargetPath, IChecker.CheckTypes.PostPackages)
        _FolderName = "Post Package"
    End Sub

    Public Overrides Sub DoCheck()
        '清空目录
        _DeleteDataFolder()
        _ImportCabFile()
        _CheckDataFolder()
        _DeleteDataFolder()
    End Sub

    Protected Overrides Sub _CheckDataFolder()
        Try
            Dim iChecker As IChecker
            ' The three checkers run in order through one variable. An exception from any of them
            ' is rethrown, which skips the later checkers and the final cleanup in DoCheck.
            iChecker = New DocumentsFolderChecker(_Application, _LogManager, PathUtilities.PathUtilities.GetDataFolder("Documents"), _CheckType, _PackageName)
            iChecker.DoCheck()
            iChecker = New PostFolderChecker(_Application, _LogManager, PathUtilities.PathUtilities.GetDataFolder("Post"), _CheckType, _PackageName)
            iChecker.DoCheck()
            iChecker = New TechnologyFolderChecker(_Application, _LogManager, PathUtilities.PathUtilities.GetDataFolder("Technology"), _CheckType, _PackageName)
            iChecker.DoCheck()
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
