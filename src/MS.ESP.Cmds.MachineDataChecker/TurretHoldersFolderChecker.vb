' Checks for the Turret Holders option model folder only when the machine type needs one, then
' logs whether the folder exists, using Caution when it is missing. The need is decided from the
' file-name part of the machine type name. As a last resort, it depends on an LBB .ems file in the
' Technology data folder.
Imports System.IO
Imports Esprit = ESPRIT
Imports MS.ESP.Utils
Public Class TurretHoldersFolderChecker
    Inherits IChecker

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
        Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "OptionModels\Turret Holders"
    End Sub

    Public Overrides Sub DoCheck()
        'check which machine
        'check folder existence
        If Not _AreTurretHoldersRequired() Then
            Exit Sub
        End If
        If Directory.Exists(_TargetPath) Then
            _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Information, "Folder is existing.", Now)
        Else
            _LogManager.Add(_PackageName, _FolderName, "", "Check folder existence.", LogRecord.MessageTypes.Caution, "Folder is not existing.", Now)
        End If
    End Sub
    '--------------------
    '  NTSZxxx	Stuffer-Type Turning Machine
    '  NZxxx	Chucker-type Turning Machine
    '  NLxxx	Gantry style Turning Machine
    '--------------------
    Protected Function _AreTurretHoldersRequired() As Boolean
        Dim iRes As Boolean = False
        Try
            Dim iMachineName = IPackageChecker.GetMachineTypeName()
            iMachineName = Path.GetFileName(iMachineName)
            ' A name containing both NT and SZ, such as NTSZ2000, falls into the empty branch and
            ' returns False even if it also contains NZ or NL. Otherwise, NZ or NL returns True.
            ' Because OrElse short-circuits, _IsLBB is consulted only when neither NZ nor NL is
            ' present.
            If iMachineName.Contains("NT") AndAlso
                iMachineName.Contains("SZ") Then
            ElseIf iMachineName.Contains("NZ") OrElse
            iMachineName.Contains("NL") OrElse
                    _IsLBB() Then
                iRes = True
            End If
        Catch ex As Exception

        End Try
        Return iRes
    End Function

    Private Function _IsLBB() As Boolean
        Dim iRes As Boolean = False
        Dim iFiles() As String
        Try
            'get Technology Folder
            Dim iTechFldr = PathUtilities.PathUtilities.GetDataFolder("Technology")
            If Not Directory.Exists(iTechFldr) Then
                Exit Try
            End If
            '''' not: files only...!!!
            iFiles = Directory.GetFiles(iTechFldr)
            For Each iFile As String In iFiles
                If Path.GetExtension(iFile) = ".ems" AndAlso
                iFile.Contains("LBB") Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try

        Return iRes
    End Function
End Class
