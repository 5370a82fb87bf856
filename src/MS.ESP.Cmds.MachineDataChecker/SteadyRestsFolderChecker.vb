' Checks for the Steady Rests option model folder only on machines whose type name, from
' IPackageChecker, contains NT, NZ or NL. For those machines it logs whether the folder exists. A
' missing folder is logged as Caution rather than Warning, and other machines get no record at
' all.
Imports System.IO
Imports Esprit = ESPRIT
Public Class SteadyRestsFolderChecker
    Inherits IChecker

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
        Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "OptionModels\Steady Rests"
    End Sub

    Public Overrides Sub DoCheck()
        'check which machine
        'check folder existence
        If Not _AreSteadyRestsRequired() Then
            Exit Sub
        End If
        If Directory.Exists(_TargetPath) Then
            _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Information, "Folder is existing.", Now)
        Else
            _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Caution, "Folder is not existing.", Now)
        End If
    End Sub

    ''' <summary>
    ''' Any exception while getting or testing the machine type name is swallowed and yields False,
    ''' so the folder check is skipped instead of failing. The test is a substring match, so a name
    ''' such as ABNL200 also counts.
    ''' </summary>
    Protected Function _AreSteadyRestsRequired() As Boolean
        Dim iRes As Boolean = False
        Try
            Dim iMachineName = IPackageChecker.GetMachineTypeName()
            '        "NT" : Stuffer-Type Turning Machine
            '        "NZ" : Chucker-type Turning Machine
            '        "NL" : Gantry style Turning Machine
            If iMachineName.Contains("NT") OrElse
               iMachineName.Contains("NZ") OrElse
               iMachineName.Contains("NL") Then
                iRes = True
            End If

        Catch ex As Exception

        End Try
        Return iRes
    End Function
End Class
