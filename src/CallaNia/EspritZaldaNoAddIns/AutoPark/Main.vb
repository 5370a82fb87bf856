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
  ''' Reads the data files (each the serialized AutoParkData of one model) and reports the model
  ''' whose part number is the lathe setup's and its spindle park positions. Without a part
  ''' number, or when no file holds that model, reports that no valid data was found.
  ''' </summary>
  Friend Function TryGetMachineToolParkPositions() As Boolean
    Dim espritApplication As Esprit.Application = activeDocument.Application
    Dim partNumber As String = Nothing
    If ZaldaNoProperties.TryGetZaldaNoProperties(latheMachineSetup.CustomProperties, partNumber) AndAlso Directory.Exists(dataFolder) Then
      Dim serializer As New DataContractSerializer(GetType(AutoParkData))
      For Each dataFile As String In Directory.GetFiles(dataFolder, "*.xml")
        Dim data As AutoParkData = Nothing
        Try
          Using stream As FileStream = File.OpenRead(dataFile)
            data = CType(serializer.ReadObject(stream), AutoParkData)
          End Using
        Catch ex As SerializationException
        End Try
        If data IsNot Nothing AndAlso data.MachineToolModelData IsNot Nothing AndAlso data.MachineToolModelData.PartNumber = partNumber Then
          Dim model As MachineToolModelData = data.MachineToolModelData
          EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Info,
            StringUtilities.SafeFormat(Nothing, "Machine tool model data of part number {0}: series {1}, model {2}, bed length {3} mm, options {4} ({5})",
                                       model.PartNumber, model.SeriesName, model.ModelNumber, model.BedLengthMetric, model.Options, Path.GetFileName(dataFile)))
          For Each position As SpindleParkPositionData In If(data.SpindleParkPositions, New List(Of SpindleParkPositionData))
            ' The converting getters read the model's decimal places.
            position.MachineToolModelData = model
            EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Info,
              StringUtilities.SafeFormat(Nothing, "Spindle {0} park position: axis {1}, {2} mm, {3} in, CL file value {4}, code {5}",
                                         position.SpindleId, position.AxisLabel, position.ParkPositionMetric, position.ParkPositionInch, position.CLFileValue, position.Code))
          Next
          Return True
        End If
      Next
    End If
    EspritAnnex.OutputWindowUtilities.WriteTrace(espritApplication, TraceLevel.Warning, My.Resources.NoValidDataFilesFound)
    Return False
  End Function
End Module
End Namespace
