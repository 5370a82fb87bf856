' Holds the identifying and display data for one machine tool model, keyed by a part number fixed
' at construction. Its data contract stores the part number and the two decimal-place settings
' through their private fields, while series name, model number, bed length and options go through
' their properties, with Order fixing the element sequence from 0 to 6. The decimal-place
' properties substitute built-in defaults when nothing was stored, so callers always get a number
' even though the type is nullable.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace EspritZaldaNoAddIns.AutoPark
<DataContract(Namespace:="http://www.callania.com/xmlns")>
<Guid("1BC82B87-EDE4-4409-A437-35D7C730DD99")>
Public Class MachineToolModelData
  ''' <summary>
  ''' Fallbacks returned by InchDecimalPlaces and MetricDecimalPlaces when no value was set or
  ''' deserialized; with them a derived inch value is rounded to 3 places and a derived metric value
  ''' to whole units.
  ''' </summary>
  Private Const DefaultInchDecimalPlaces As Integer = 3
  Private Const DefaultMetricDecimalPlaces As Integer = 0
  
  ''' <summary>
  ''' Serialized as the field because the PartNumber property is read-only; it is set only by the
  ''' constructor or, since DataContractSerializer does not run constructors, directly by
  ''' deserialization.
  ''' </summary>
  <DataMember(Name:="PartNumber", Order:=0)>
  Private _PartNumber As String
  Private _SeriesName As String
  Private _ModelNumber As Nullable(Of Integer)
  Private _BedLengthMetric As Nullable(Of Double)
  Private _Options As String
  ''' <summary>
  ''' EmitDefaultValue:=False omits the element when the field is Nothing, so an unset value
  ''' round-trips as unset and the getter keeps falling back to the default.
  ''' </summary>
  <DataMember(Name:="InchDecimalPlaces", EmitDefaultValue:=False, IsRequired:=False, Order:=5)>
  Private _InchDecimalPlaces As Nullable(Of Integer)
  <DataMember(Name:="MetricDecimalPlaces", EmitDefaultValue:=False, IsRequired:=False, Order:=6)>
  Private _MetricDecimalPlaces As Nullable(Of Integer)

  Public Sub New(ByVal partNumber As String)
    _PartNumber = partNumber
  End Sub

  ''' <summary>
  ''' DisplayName and Description are what a property grid shows for this value, and ReadOnly(True)
  ''' stops the grid from editing it.
  ''' </summary>
  <DisplayName("Part Number")>
  <Description("This is the unique part number used by NORTHWIND MACHINE WORKS to identify the machine.A custom property of the Machine Setup is matched against this value to determine which set of data to use.")>
  <[ReadOnly](True)>
  Public ReadOnly Property PartNumber As String
    Get
        Return _PartNumber
    End Get
  End Property
  
  <Description("The Series Name is typically specified in Custom String 1 in the Machine Setup.This is provided for reference only and not used for any identification or comparison.")>
  <DisplayName("Series Name")>
  <DataMember(Order:=1)>
  Public Property SeriesName As String
    Get
      Return _SeriesName
    End Get
    Set(value As String)
      _SeriesName = value
    End Set
  End Property

  <DisplayName("Model Number")>
  <Description("The Model Number is typically specified in Custom String 2 in the Machine Setup.This is provided for reference only and not used for any identification or comparison.")>
  <DataMember(Order:=2)>
  Public Property ModelNumber As Nullable(Of Integer)
    Get
      Return _ModelNumber
    End Get
    Set(value As Nullable(Of Integer))
      _ModelNumber = value
    End Set
  End Property
  
  <DisplayName("Bed Length (Metric)")>
  <DataMember(Order:=3)>
  <Description("The Bed Length is typically specified as part of Custom String 3 in the Machine Setup, along with other Options.This is provided for reference only and not used for any identification or comparison.")>
  Public Property BedLengthMetric As Nullable(Of Double)
    Get
      Return _BedLengthMetric
    End Get
    Set(value As Nullable(Of Double))
      _BedLengthMetric = value
    End Set
  End Property

  <Description("The Options are typically specified as part of Custom String 3 in the Machine Setup, along with the Bed Length.This is provided for reference only and not used for any identification or comparison.")>
  <DataMember(Order:=4)>
  Public Property Options As String
    Get
      Return _Options
    End Get
    Set(value As String)
      _Options = value
    End Set
  End Property

  <Description("The number of decimal places to display in Inch position values that have been converted from Metric values.")>
  <DisplayName("Inch Decimal Places")>
  <XmlIgnore()>
  Public Property InchDecimalPlaces As Nullable(Of Integer)
    Get
      ' Returns the stored count or the default 3, never Nothing; setting Nothing brings the
      ' default back.
      If _InchDecimalPlaces.HasValue Then
        Return _InchDecimalPlaces.Value
      Else
        Return DefaultInchDecimalPlaces
      End If
    End Get
    Set(value As Nullable(Of Integer))
      _InchDecimalPlaces = value
    End Set
  End Property

  <Description("The number of decimal places to utilize in Metric position values that have been converted from Inch values.")>
  <DisplayName("Metric Decimal Places")>
  <XmlIgnore()>
  Public Property MetricDecimalPlaces As Nullable(Of Integer)
    Get
      ' Same fallback as InchDecimalPlaces with 0 places by default, so metric values derived from
      ' inches come out as whole numbers.
      If _MetricDecimalPlaces.HasValue Then
        Return _MetricDecimalPlaces.Value
      Else
        Return DefaultMetricDecimalPlaces
      End If
    End Get
    Set(value As Nullable(Of Integer))
      _MetricDecimalPlaces = value
    End Set
  End Property

End Class
End Namespace
