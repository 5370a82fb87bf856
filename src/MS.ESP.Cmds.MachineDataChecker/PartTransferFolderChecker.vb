' Walks a part transfer folder. Each subfolder's name is checked against the known and old machine
' type name lists. Every file inside that subfolder is handed to a PartTransferChecker with the
' same application, log and package. A missing folder produces no log entry at all. Folder-name
' checks swallow their errors, while errors from file checks are rethrown and end the walk.
Imports System.IO
Imports ESPRIT = Esprit
Imports MS.VB.Utils.ExplorerUtilities

Public Class PartTransferFolderChecker
    Inherits IChecker


#Region "Constructor"
    Public Sub New(ByRef Application As ESPRIT.Application, _
                    ByRef LogManager As LogManager, _
                    ByVal TargetPath As String, _
                    Optional ByVal CheckType As IChecker.CheckTypes = CheckTypes.Unknown, _
                    Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, Nothing, PackageName)

        _FolderName = "Technology\Part Transfer"
        _TargetName = System.IO.Path.GetFileName(TargetPath)
    End Sub
#End Region


#Region "Methods"
    Public Overrides Sub DoCheck()

        Try
            ' Unlike the Technology and Templates checkers, a missing folder is not logged here.
            If Directory.Exists(_TargetPath) Then
                Call _CheckTemplates()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub _CheckTemplates()
        Try
            Dim Folder As New FolderEx(_TargetPath)
            Dim Directories As New List(Of IElement)

            Folder.GetSubFolders(Directories)

            ' A subfolder's name is checked before its files, so its folder result comes before
            ' its file results in the log.
            For Each Directory As FolderEx In Directories
                Call _CheckTemplateFolderName(Directory.Name)
                Dim Files As New List(Of IElement)
                Directory.GetFiles(Files)

                ' Every file is checked, whatever its extension.
                For Each File As FileEx In Files
                    ' パートトランスファファイルのチェック
                    Dim PTChecker As New PartTransferChecker(_Application, _LogManager, File.FullName, _CheckType, _PackageName)
                    PTChecker.DoCheck()
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub _CheckTemplateFolderName(ByVal FolderName As String)

        Try
            ' The old-name test comes first, so a name found in _OldMachineTypeNames is reported as
            ' old, and one in neither list as unknown.
            If _OldMachineTypeNames.Contains(FolderName) Then
                ' The folder name goes into the file-name column of the record.
                _LogManager.Add(_PackageName, _FolderName, FolderName, "Check folder name.", LogRecord.MessageTypes.Caution, "File name is old machine type name. Please use the latest name.", Now)
            ElseIf Not _MachineTypeNames.Contains(FolderName) Then
                _LogManager.Add(_PackageName, _FolderName, FolderName, "Check folder name.", LogRecord.MessageTypes.Caution, "File name is unknown machine type name.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, FolderName, "Check folder name.", LogRecord.MessageTypes.Information, "File name is one of machine type names.", Now)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the last path segment from IPackageChecker.GetMachineTypeName contains an
    ''' upper-case S or W, so "X2S" gives True and "X2M" gives False. Any exception, such as one
    ''' from a Nothing name, yields False.
    ''' </summary>
    Protected Function _ArePartTransferTemplatesRequired() As Boolean
        Dim MachineTypeName As String
        Dim Result As Boolean

        Result = False

        Try
            MachineTypeName = IPackageChecker.GetMachineTypeName()
            MachineTypeName = System.IO.Path.GetFileName(MachineTypeName)

            If (MachineTypeName.Contains("S") OrElse MachineTypeName.Contains("W")) Then
                Result = True
            End If
        Catch ex As Exception
        End Try

        Return Result
    End Function
#End Region

End Class
