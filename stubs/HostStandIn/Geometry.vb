' Stand-in for the host: layers, planes and work coordinates of a document.
Imports System.Xml.Serialization

Namespace Esprit

    Public Class Layer
        Inherits HostItem
    End Class

    Public Class Layers
        Inherits ILayers
        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of Layer))
            MyBase.New(owner, items)
        End Sub
    End Class

    Public Class ILayers
        Inherits HostCollection(Of Layer)
        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of Layer))
            MyBase.New(owner, items)
        End Sub

        Public Function Add(ByVal Name As String) As Layer
            Return AddNew(New Layer With {.Name = Name})
        End Function

        ''' <summary>A removed layer takes its graphic objects with it.</summary>
        Public Overrides Sub Remove(ByVal Index As Object)
            Dim layer As Layer = Item(Index)
            MyBase.Remove(Index)
            Owner.OperationItems.RemoveAll(Function(o) o.Layer = layer.Name)
        End Sub
    End Class

    ''' <summary>Origin and U, V, W axes of a plane.</summary>
    Public Structure ESPPLANE
        <XmlAttribute> Public Ux As Double
        <XmlAttribute> Public Uy As Double
        <XmlAttribute> Public Uz As Double
        <XmlAttribute> Public Vx As Double
        <XmlAttribute> Public Vy As Double
        <XmlAttribute> Public Vz As Double
        <XmlAttribute> Public Wx As Double
        <XmlAttribute> Public Wy As Double
        <XmlAttribute> Public Wz As Double
        <XmlAttribute> Public X As Double
        <XmlAttribute> Public Y As Double
        <XmlAttribute> Public Z As Double
    End Structure

    Public Class Plane
        Inherits HostItem
        <XmlAttribute> Public Property Ux As Double = 1
        <XmlAttribute> Public Property Uy As Double
        <XmlAttribute> Public Property Uz As Double
        <XmlAttribute> Public Property Vx As Double
        <XmlAttribute> Public Property Vy As Double = 1
        <XmlAttribute> Public Property Vz As Double
        <XmlAttribute> Public Property Wx As Double
        <XmlAttribute> Public Property Wy As Double
        <XmlAttribute> Public Property Wz As Double = 1
        <XmlAttribute> Public Property X As Double
        <XmlAttribute> Public Property Y As Double
        <XmlAttribute> Public Property Z As Double
        <XmlAttribute> Public Property IsView As Boolean = True

        Public Sub Activate()
            Document.ActivePlane = Me
        End Sub

        Friend Function ToESPPLANE() As ESPPLANE
            Return New ESPPLANE With {.Ux = Ux, .Uy = Uy, .Uz = Uz, .Vx = Vx, .Vy = Vy, .Vz = Vz,
                                      .Wx = Wx, .Wy = Wy, .Wz = Wz, .X = X, .Y = Y, .Z = Z}
        End Function
    End Class

    Public Class Planes
        Inherits IPlanes
        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of Plane))
            MyBase.New(owner, items)
        End Sub
    End Class

    Public Class IPlanes
        Inherits HostCollection(Of Plane)
        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of Plane))
            MyBase.New(owner, items)
        End Sub

        Public Function Add(ByVal Name As String) As Plane
            Return AddNew(New Plane With {.Name = Name})
        End Function
    End Class

    Public Class WorkCoordinate
        Inherits HostItem
        ''' <summary>The plane the work coordinate stands on, taken from the active plane when it is added.</summary>
        Public Property WorkPlane As ESPPLANE
        <XmlAttribute> Public Property XOffset As Double
        <XmlAttribute> Public Property YOffset As Double
        <XmlAttribute> Public Property ZOffset As Double
        <XmlAttribute> Public Property Color As Integer
        <XmlAttribute> Public Property NumberStandard As Integer
        <XmlAttribute> Public Property NumberAdditional As Integer
        <XmlAttribute> Public Property RotaryClearance As Double
        <XmlAttribute> Public Property RotateType As Integer
    End Class

    Public Class WorkCoordinates
        Inherits HostCollection(Of WorkCoordinate)
        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of WorkCoordinate))
            MyBase.New(owner, items)
        End Sub

        Public Function Add(ByVal Name As String) As WorkCoordinate
            Dim plane As Plane = If(Owner.ActivePlane, New Plane())
            Return AddNew(New WorkCoordinate With {.Name = Name, .WorkPlane = plane.ToESPPLANE()})
        End Function
    End Class

End Namespace
