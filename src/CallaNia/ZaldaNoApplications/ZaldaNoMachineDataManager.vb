Imports System.IO

Namespace ZaldaNoApplications
''' <summary>
''' The brand's machine data in a machine setups folder: setup files named in the brand's release
''' format "E1?_*" (the machine data checker's rule); and, per machine setup, whether it is one of
''' the brand's models: a setup carrying the brand's part number (ZaldaNoProperties), whose model
''' is the series name in custom string 1.
''' </summary>
Public Class ZaldaNoMachineDataManager
  ''' <summary>The version of the brand's add-ins, which post output carries.</summary>
  Public Shared ReadOnly ZaldaNoAddInVersion As String = GetType(ZaldaNoMachineDataManager).Assembly.GetName().Version.ToString()

  Private ReadOnly machineSetupFiles As New List(Of String)

  Public Sub New(ByVal machineSetupsFolder As String)
    If Directory.Exists(machineSetupsFolder) Then
      For Each setupFile As String In Directory.GetFiles(machineSetupsFolder)
        Dim name As String = Path.GetFileName(setupFile)
        If Left(name, 2) = "E1" AndAlso Mid(name, 4, 1) = "_" Then
          machineSetupFiles.Add(setupFile)
        End If
      Next
    End If
  End Sub

  Public ReadOnly Property HasZaldaNoMachineData As Boolean
    Get
      Return machineSetupFiles.Count > 0
    End Get
  End Property

  ''' <summary>Whether a lathe or mill machine setup is one of the brand's, with its model name and part number.</summary>
  Public Function IsZaldaNoModel(ByVal machineSetup As Object, ByRef modelName As String, Optional ByRef partNumber As String = Nothing) As Boolean
    modelName = Nothing
    If machineSetup Is Nothing OrElse Not ZaldaNoProperties.TryGetZaldaNoProperties(machineSetup.CustomProperties, partNumber) Then
      Return False
    End If
    modelName = machineSetup.CustomSettingStr1
    Return True
  End Function
End Class
End Namespace
