' Base data contract for one park position entry in post output, carrying the CL file value, code
' and comment flag plus a link to the MachineToolModelData whose decimal-place settings derived
' classes read.
Imports System.Runtime.Serialization
Imports System.ComponentModel

Namespace EspritZaldaNoAddIns.AutoPark
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public MustInherit Class ParkPositionPostData
  Implements IMachineToolModelData
  
  ''' <summary>
  ''' Millimetres per inch, used by derived classes to convert between inch and metric positions.
  ''' </summary>
  Protected Const ConversionFactor As Double = 25.4

  ''' <summary>
  ''' Not a data member, so deserialization does not restore it; it must be assigned again before
  ''' derived classes read values that depend on it.
  ''' </summary>
  Protected Friend Property MachineToolModelData As MachineToolModelData Implements IMachineToolModelData.MachineToolModelData

  Private _CLFileValue As Integer
  Private _Code As String
  Private _DisplayPositionAsComment As Boolean

  <DataMember()>
  <DisplayName("CL File Value")>
  Public Property CLFileValue As Integer
    Get
      Return _CLFileValue
    End Get
    Set(value As Integer)
      _CLFileValue = value
    End Set
  End Property

  <DataMember()>
  Public Property Code As String
    Get
      Return _Code
    End Get
    Set(value As String)
      _Code = value
    End Set
  End Property

  <DataMember()>
  <DisplayName("Display Position As Comment")>
  Public Property DisplayPositionAsComment As Boolean
    Get
      Return _DisplayPositionAsComment
    End Get
    Set(value As Boolean)
      _DisplayPositionAsComment = value
    End Set
  End Property
End Class
End Namespace
