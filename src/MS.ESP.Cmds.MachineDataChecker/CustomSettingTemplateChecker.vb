' Checks one custom settings XML file in two steps. First, its base name must be a current machine
' type name. Second, the file must parse, and its MachineSetup and ExtraSettings sections must be
' readable by the global custom setting factories. Each step writes its own log record. The name
' lists come from the base class, and the dictionaries the factories fill are discarded, so only
' whether reading succeeds matters.
Imports System.IO
Imports Esprit = ESPRIT
Imports EspritConstants = ESPRIT.Constants
Imports MS.VB.Utils.ExplorerUtilities
Imports System.Xml
Imports MS.VB.Utils.XMLUtilities
Imports MS.ESP.Cmds.GlobalCustomSettingUtility
Public Class CustomSettingTemplateChecker
    Inherits IChecker

    Public Sub New(ByRef Application As Esprit.Application, ByRef LogManager As LogManager, ByVal TargetPath As String,
        Optional ByVal CheckType As IChecker.CheckTypes = IChecker.CheckTypes.Unknown, Optional ByVal PackageName As String = Nothing)
        MyBase.New(Application, LogManager, TargetPath, CheckType, PackageName:=PackageName)
        _FolderName = "Technology\Custom Settings"
        _TargetName = Path.GetFileName(TargetPath)
    End Sub

    Public Overrides Sub DoCheck()
        Try
            _CheckFileName()
            _CheckGlobalCustomSettings()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The order of the two membership tests matters: a name missing from the main list stops at
    ''' the unknown-name warning, so an old name gets the old-name warning only when it also appears
    ''' in the main list.
    ''' </summary>
    Private Sub _CheckFileName()
        ' Any exception here is swallowed without a log record, so DoCheck still goes on to the
        ' XML read.
        Try
            Dim iFileName As String = Path.GetFileNameWithoutExtension(_TargetName)
            If Not _MachineTypeNames.Contains(iFileName) Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name.", LogRecord.MessageTypes.Warning,
                             "File name is unknown machine type name.",
                             Now)
                Exit Sub
            End If
            If _OldMachineTypeNames.Contains(iFileName) Then
                _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name.", LogRecord.MessageTypes.Warning,
                             "File name is old machine type name. Please use the latest name.",
                             Now)
                Exit Sub
            End If
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Check file name.", LogRecord.MessageTypes.Information,
                             "File name is one of machine type names.",
                             Now)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _CheckGlobalCustomSettings()
        Dim sMSSFactory As New MachineSetupCustomSettingFactory
        Dim MSSDct As New SortedDictionary(Of Integer, CustomSetting)
        Dim sMScFactory As New MachineSetupCustomStringFactory
        Dim MScDct As New SortedDictionary(Of Integer, CustomSetting)
        Dim sESFactory As New ExtraSettingFactory
        Dim ESDct As New SortedDictionary(Of Integer, CustomSetting)
        Dim iXMLDoc As New XmlDocument
        ' Reused for both sections: each GetSingleNode call sets it before the matching factory
        ' reads it.
        Dim iExtraSettings As XmlNode = Nothing
        Try
            ' A file that is missing or is not well-formed XML throws here and is reported by the
            ' Catch as broken.
            iXMLDoc.Load(_TargetPath)

            Dim iXPath As String = "/CustomSettings/MachineSetup"
            XMLReadUtilities.GetSingleNode(iXMLDoc, iXPath, iExtraSettings, False)
            sMSSFactory.ReadXML(iExtraSettings, MSSDct)
            sMScFactory.ReadXML(iExtraSettings, MScDct)

            iXPath = "/CustomSettings/ExtraSettings"
            XMLReadUtilities.GetSingleNode(iXMLDoc, iXPath, iExtraSettings, False)
            sESFactory.ReadXML(iExtraSettings, ESDct)

            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Try to read xml file.", LogRecord.MessageTypes.Information,
                                          "File is readable.",
                                          Now)
        Catch ex As Exception
            ' Any failure, from the load through the last factory read, is logged as a warning
            ' instead of being rethrown, so the folder checker carries on with the next file.
            _LogManager.Add(_PackageName, _FolderName, _TargetName, "Try to read xml file.", LogRecord.MessageTypes.Warning,
                                          "File is broken.",
                                          Now)
        End Try
    End Sub

End Class
