Imports System.IO
Imports System.Runtime.Serialization
Imports CallaNia.ZaldaNoApplications
Imports EspritAnnex = CallaNia.AnnexLibraries.EspritAnnex
Imports CallaNia.AnnexLibraries.UtilityAnnex

Namespace EspritZaldaNoAddIns.AutoPark
''' <summary>
''' The AutoPark add-in's state: the "Auto Park" data folder, the open document and its lathe
''' machine setup; and its work, finding the machine tool model data of that setup.
''' </summary>
Friend Module Main
  Friend dataFolder As String
  Friend activeDocument As Esprit.Document
  Friend latheMachineSetup As Esprit.LatheMachineSetup
  Friend graphicsCollection As Object

  ''' <summary>
  ''' Reads the data files (each the serialized MachineToolModelData of one model) and reports the
  ''' one whose part number is the lathe setup's. Without a part number, or when no file holds
  ''' that model, reports that no valid data was found.
  ''' </summary>
  Friend Function TryGetMachineToolParkPositions() As Boolean
    Dim espritApplication As Esprit.Application = activeDocument.Application
    Dim partNumber As String = Nothing
    If ZaldaNoProperties.TryGetZaldaNoProperties(latheMachineSetup.CustomProperties, partNumber) AndAlso Directory.Exists(dataFolder) Then
      Dim serializer As New DataContractSerializer(GetType(MachineToolModelData))
      For Each dataFile As String In Directory.GetFiles(dataFolder, "*.xml")
        Dim model As MachineToolModelData = Nothing
        Try
          Using stream As FileStream = File.OpenRead(dataFile)
            model = CType(serializer.ReadObject(stream), MachineToolModelData)
          End Using
        Catch ex As SerializationException
        End Try
        If model IsNot Nothing AndAlso model.PartNumber = partNumber Then
          EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Info,
            StringUtilities.SafeFormat(Nothing, "Machine tool model data of part number {0}: series {1}, model {2}, bed length {3} mm, options {4} ({5})",
                                       model.PartNumber, model.SeriesName, model.ModelNumber, model.BedLengthMetric, model.Options, Path.GetFileName(dataFile)))
          Return True
        End If
      Next
    End If
    EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Warning, My.Resources.NoValidDataFilesFound)
    Return False
  End Function
End Module
End Namespace
