' Maps one mill station onto a numbered custom turret station in the document's mill machine
' setup. Parameter reads and writes hand that station entry to the base-class overloads. The model
' is read from the first turret solid that passes _IsAssignedSolid. On write, every such solid is
' removed and, if a model exists, one new solid is added in its place.
Imports System.Drawing

Public Class MillStation
  Inherits IStation

  Sub New(ByRef Document As Esprit.Document,
          ByRef Machine As IMachine,
          ByVal Head As IHead,
          ByVal StationID As System.Int32)
    MyBase.New(Document, Machine, Head, StationID)
    _Type = IStation.Types.MillStation
  End Sub

  Protected Overrides Sub _ReadParameters(ByRef Document As Esprit.Document)
    Try
      Dim MillMachineSetup As Esprit.MillMachineSetup = Document.MillMachineSetup
      ' The actual field reading is done by the base-class overload that takes a station entry.
      _ReadParameters(MillMachineSetup.CustomTurretStations(_StationID))
    Catch ex As System.Exception
      ' A bare Throw rethrows with the original stack trace, so the Try block adds no handling.
      Throw
    End Try
  End Sub

  Protected Overrides Sub _ReadModel(ByRef Document As Esprit.Document)
    Try
      Dim MillMachineSetup As Esprit.MillMachineSetup = Document.MillMachineSetup
      Dim CustomTurretDefinition As Esprit.ICustomTurret = MillMachineSetup.CustomTurretDefinition
      For Each CustomMachineSolid As Esprit.CustomMachineSolid In CustomTurretDefinition.CustomMachineSolids
        ' Solids that fail _IsAssignedSolid are skipped; if none pass, _Model keeps whatever value
        ' it already had.
        If _IsAssignedSolid(CustomMachineSolid) = False Then Continue For
        _Model = IModel.Create(CustomMachineSolid.StlFileName)
        With _Model
          .Name = CustomMachineSolid.Name
          ' The setup stores the color as an unsigned OLE value, and CInt throws on values above
          ' Int32.MaxValue.
          .Color = ColorTranslator.FromOle(CInt(CustomMachineSolid.Color))
        End With
        Exit For
      Next
    Catch ex As System.Exception
      Throw
    End Try
  End Sub

  Protected Overrides Sub _WriteParameters(ByRef Document As Esprit.Document)
    Try
      Dim MillMachineSetup As Esprit.MillMachineSetup = Document.MillMachineSetup
      _WriteParameters(MillMachineSetup.CustomTurretStations(_StationID))
    Catch ex As System.Exception
      Throw
    End Try
  End Sub

  Protected Overrides Sub _WriteModel(ByRef Document As Esprit.Document)
    Try
      Dim MillMachineSetup As Esprit.MillMachineSetup = Document.MillMachineSetup
      Dim CustomTurretDefinition As Esprit.ICustomTurret = MillMachineSetup.CustomTurretDefinition
      'Delete existing CustomMachineSolids
      For ii As System.Int32 = CustomTurretDefinition.CustomMachineSolids.Count To 1 Step -1
        Dim CustomMachineSolid As Esprit.CustomMachineSolid = _
          CustomTurretDefinition.CustomMachineSolids.Item(ii)
        If _IsAssignedSolid(CustomMachineSolid) = False Then Continue For
        CustomTurretDefinition.CustomMachineSolids.Remove(ii)
      Next
      ' With no model, the station simply ends up with no assigned solids.
      If _Model Is Nothing Then Exit Sub
      'Add CustomMachineSolid
      Dim ESPRITCustomMachineSolid As Esprit.CustomMachineSolid = _
        CustomTurretDefinition.CustomMachineSolids.Add()
      With ESPRITCustomMachineSolid
        .Color = CUInt(ColorTranslator.ToOle(_Model.Color))
        .DefaultAxis = True
        .EmbedFile = True
        .Name = _Model.Name
        .Station = MillMachineSetup.CustomTurretStations.Item(_StationID)
        .StlFileName = _Model.FilePath
        .Suppress = False
      End With
    Catch ex As System.Exception
      Throw
    End Try
  End Sub

End Class
