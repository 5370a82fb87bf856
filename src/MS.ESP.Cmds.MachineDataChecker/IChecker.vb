''' <summary>
''' Base of the checkers: what one check of a target (a file or folder of a machine package, or
''' an open document) logs its results with.
''' </summary>
Public MustInherit Class IChecker

    Public Enum CheckTypes
        Unknown
        PostPackages
        PostSamples
    End Enum

    Protected _Application As Esprit.Application
    Protected _LogManager As LogManager
    Protected _TargetPath As String
    Protected _TargetName As String
    Protected _FolderName As String
    Protected _PackageName As String
    Protected _CheckType As CheckTypes
    ''' <summary>The machine types of the package, and those of them that are outdated.</summary>
    Protected _MachineTypeNames As List(Of String)
    Protected _OldMachineTypeNames As New List(Of String)

    ''' <summary>Without machine type names, none is known.</summary>
    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String, Optional ByVal CheckType As CheckTypes = CheckTypes.Unknown, Optional ByVal MachineTypeNames As List(Of String) = Nothing, Optional ByVal PackageName As String = Nothing)
        _Application = Application
        _LogManager = LogManager
        _TargetPath = TargetPath
        _TargetName = TargetPath
        _CheckType = CheckType
        _MachineTypeNames = If(MachineTypeNames, New List(Of String))
        _PackageName = PackageName
    End Sub

    Public MustOverride Sub DoCheck()

End Class
