' Checks one part transfer file. It loads the file as a Template through the active ESPRIT
' document and logs whether that read succeeded. It then logs whether the template's machine type
' equals the name of the folder that holds the file. Results go only to the shared LogManager, and
' any exception outside the read is rethrown to the caller.
Imports ESPRIT = Esprit
Imports MS.ESP.Cmds.PartTransfer

Public Class PartTransferChecker
    Inherits IChecker


#Region "Constructor"
    Public Sub New(ByRef Application As ESPRIT.Application, _
                  ByRef LogManager As LogManager, _
                  ByVal TargetPath As String, _
                  Optional ByVal CheckType As IChecker.CheckTypes = CheckTypes.Unknown, _
                  Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, Nothing, PackageName)

        ' Folder label used in every log entry; the target name is the bare file name.
        _FolderName = "Technology\Part Transfer"
        _TargetName = System.IO.Path.GetFileName(TargetPath)
    End Sub
#End Region


#Region "Methods"
    Public Overrides Sub DoCheck()

        Try
            Dim PartTransfer As New Template

            ' Read template file
            Try
                PartTransfer.ReadXML(_TargetPath, CType(_Application, ESPRIT.IDualApplication).Document)
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Try to read xml file.", LogRecord.MessageTypes.Information, "File is readable.", Now)
            Catch ex As Exception
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Try to read xml file.", LogRecord.MessageTypes.Warning, "File is broken.", Now)
            End Try

            ' Check machine type name in template 
            Dim DirectoryName As String
            ' Example: for ...\Part Transfer\ABC\x.xml the directory is ...\Part Transfer\ABC, and
            ' its last segment ABC is what gets compared below.
            DirectoryName = System.IO.Path.GetDirectoryName(_TargetPath)

            ' The machine type must equal the parent folder's name.
            If System.IO.Path.GetFileName(DirectoryName) = PartTransfer.MachineType Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check machine type name in template.", LogRecord.MessageTypes.Information, "Machine type name is same as parent folder.", Now)
            Else
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check machine type name in template.", LogRecord.MessageTypes.Warning, "Machine type name should be same as parent folder.", Now)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

End Class
