' Stores a spindle's park position for one axis in inch and metric form, where either unit may be
' given and the other is derived on read. Only the values actually set are serialized, through the
' private fields, so derived values are recomputed on each read using the decimal places of the
' linked MachineToolModelData.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace EspritZaldaNoAddIns.AutoPark
<Guid("33DABEBD-21F8-4D6F-8D65-291C6BE8AC55")>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class SpindleParkPositionData
  Inherits ParkPositionPostData
  
  Private _SpindleId As Integer
  Private _AxisLabel As String
  <DataMember(Name:="ParkPositionInch")>
  Private _ParkPositionInch As Nullable(Of Double)
  <DataMember(Name:="ParkPositionMetric")>
  Private _ParkPositionMetric As Nullable(Of Double)

  <DisplayName("Spindle Id")>
  <DataMember(Order:=0)>
  Public Property SpindleId As Integer
    Get
      Return _SpindleId
    End Get
    Set(value As Integer)
      _SpindleId = value
    End Set
  End Property

  <DataMember()>
  <DisplayName("Axis Label")>
  Public Property AxisLabel As String
    Get
      Return _AxisLabel
    End Get
    Set(value As String)
      ' Labels are stored upper-case, so "x" and "X" end up as the same value.
      _AxisLabel = value.ToUpper()
    End Set
  End Property

  <DisplayName("Position Inch")>
  Public Property ParkPositionInch As Nullable(Of Double)
    Get
      ' A stored inch value wins; otherwise the metric value is converted, e.g. 254 mm / 25.4 =
      ' 10, rounded to InchDecimalPlaces (3 by default). Nothing comes back only when neither unit
      ' was set.
      If _ParkPositionInch.HasValue = False AndAlso _ParkPositionMetric.HasValue = True Then
        Return Math.Round(_ParkPositionMetric.Value / ConversionFactor, MachineToolModelData.InchDecimalPlaces.Value)
      Else
        Return _ParkPositionInch
      End If
    End Get
    Set(value As Nullable(Of Double))
      _ParkPositionInch = value
    End Set
  End Property

  <DisplayName("Position Metric")>
  Public Property ParkPositionMetric As Nullable(Of Double)
    Get
      ' Mirror of the inch getter: 1 inch becomes 25.4 mm, rounded to MetricDecimalPlaces (0 by
      ' default) to give 25; deriving it needs MachineToolModelData to be assigned.
      If _ParkPositionMetric.HasValue = False AndAlso _ParkPositionInch.HasValue Then
        Return Math.Round(_ParkPositionInch.Value * ConversionFactor, MachineToolModelData.MetricDecimalPlaces.Value)
      Else
        Return _ParkPositionMetric
      End If
    End Get
    Set(value As Nullable(Of Double))
      _ParkPositionMetric = value
    End Set
  End Property
  
End Class
End Namespace
