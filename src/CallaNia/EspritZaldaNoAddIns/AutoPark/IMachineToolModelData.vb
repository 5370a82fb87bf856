Namespace EspritZaldaNoAddIns.AutoPark
''' <summary>Data that belongs to one machine tool model and reads its decimal places from it.</summary>
Public Interface IMachineToolModelData
  Property MachineToolModelData As MachineToolModelData
End Interface
End Namespace
