Imports System.Runtime.Serialization

Namespace EspritZaldaNoAddIns.AutoPark
''' <summary>
''' One data file of the "Auto Park" folder: the machine tool model and its spindle park positions.
''' </summary>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class AutoParkData
  <DataMember(Order:=0)>
  Public Property MachineToolModelData As MachineToolModelData

  <DataMember(Order:=1)>
  Public Property SpindleParkPositions As List(Of SpindleParkPositionData)
End Class
End Namespace
