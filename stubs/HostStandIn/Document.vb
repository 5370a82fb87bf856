' Stand-in for the host: the open document. It is read from and saved to a plain XML file (the
' XmlSerializer form of these classes), so a run's result can be read in the saved file.
Imports System.IO
Imports System.Xml.Serialization

Namespace Esprit

    <XmlRoot("Document")>
    Public Class Document
        Inherits IDualDocument

        Public Shared Function Load(ByVal FileName As String, ByVal Application As Application) As Document
            Dim doc As Document
            Using stream As FileStream = File.OpenRead(FileName)
                doc = CType(New XmlSerializer(GetType(Document)).Deserialize(stream), Document)
            End Using
            doc.Application = Application
            doc.FileName = FileName
            For Each item As HostItem In doc.AllItems()
                doc.Adopt(item)
            Next
            Dim children As IEnumerable(Of Operation) = doc.OperationItems.SelectMany(Function(o) o.Children)
            Do While children.Any()
                For Each child As Operation In children
                    doc.Adopt(child)
                Next
                children = children.SelectMany(Function(o) o.Children).ToList()
            Loop
            Return doc
        End Function

        Public Sub SaveAs(ByVal FileName As String)
            Using stream As FileStream = File.Create(FileName)
                Dim serializer As New XmlSerializer(GetType(Document))
                serializer.Serialize(stream, Me)
            End Using
        End Sub
    End Class

    Public Class IDualDocument
        <XmlArray("Layers"), XmlArrayItem("Layer")> Public Property LayerItems As New List(Of Layer)
        <XmlArray("Planes"), XmlArrayItem("Plane")> Public Property PlaneItems As New List(Of Plane)
        <XmlArray("WorkCoordinates"), XmlArrayItem("WorkCoordinate")> Public Property WorkCoordinateItems As New List(Of WorkCoordinate)
        <XmlArray("Operations"), XmlArrayItem("Operation")> Public Property OperationItems As New List(Of Operation)
        <XmlArray("SelectionSets"), XmlArrayItem("SelectionSet")> Public Property SelectionSetItems As New List(Of SelectionSet)
        <XmlArray("Simulation"), XmlArrayItem("Solid")> Public Property SolidItems As New List(Of SimulationSolid)
        <XmlArray("Tools"), XmlArrayItem("Tool")> Public Property ToolItems As New List(Of EspritTechnology.Tool)
        ''' <summary>The machine as the simulation shows it: its assemblies, axes, clamps and fixtures.</summary>
        Public Property Machine As New EspritSimulation.FullSimu()
        Public Property LatheMachineSetup As New LatheMachineSetup()
        Public Property MillMachineSetup As New MillMachineSetup()
        <XmlAttribute> Public Property MachiningType As EspritConstants.espMachiningType
        <XmlAttribute> Public Property MachiningMode As EspritConstants.espMachiningMode
        <XmlIgnore> Public Property Saved As Boolean
        <XmlAttribute> Public Property ActiveLayerName As String
        <XmlAttribute> Public Property ActivePlaneName As String
        <XmlAttribute> Public Property LastKey As Integer

        <XmlIgnore> Public Property Application As Application
        <XmlIgnore> Public Property FileName As String

        <XmlIgnore> Public ReadOnly Property Layers As Layers
            Get
                Return New Layers(Me, LayerItems)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property Planes As Planes
            Get
                Return New Planes(Me, PlaneItems)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property WorkCoordinates As WorkCoordinates
            Get
                Return New WorkCoordinates(Me, WorkCoordinateItems)
            End Get
        End Property

        Public Event OnMachineModeChange(ByVal machineMode As EspritConstants.espMachiningMode)

        Private _operations As Operations

        <XmlIgnore> Public ReadOnly Property Operations As Operations
            Get
                If _operations Is Nothing Then _operations = New Operations(Me, OperationItems)
                Return _operations
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property Group As New Group()

        <XmlIgnore> Public ReadOnly Property Tools As New Tools(Me)

        ''' <summary>What the host does when the user switches the machining mode.</summary>
        Public Sub ChangeMachineMode(ByVal mode As EspritConstants.espMachiningMode)
            MachiningMode = mode
            RaiseEvent OnMachineModeChange(mode)
        End Sub

        ''' <summary>The axes of the machine setups' turrets, spindles, tailstock, steady rests and table.</summary>
        Friend Function MachineAxes() As IEnumerable(Of CustomMachineAxis)
            Dim owners As New List(Of MachineAxesOwner) From {MillMachineSetup.CustomTableDefinition, MillMachineSetup.CustomTurretDefinition, LatheMachineSetup.Tailstock}
            owners.AddRange(LatheMachineSetup.TurretItems.Select(Function(t) t.CustomTurretDefinition))
            owners.AddRange(LatheMachineSetup.SpindleItems.Select(Function(s) s.CustomSpindleDefinition))
            owners.AddRange(LatheMachineSetup.SteadyRestItems)
            Return owners.Where(Function(o) o IsNot Nothing).SelectMany(Function(o) o.CustomMachineAxes)
        End Function

        <XmlIgnore> Public ReadOnly Property SelectionSets As SelectionSets
            Get
                Return New SelectionSets(Me, SelectionSetItems)
            End Get
        End Property

        Private _simulation As Simulation

        ''' <summary>The document's one simulation, which raises the simulation's events.</summary>
        <XmlIgnore> Public ReadOnly Property Simulation As Simulation
            Get
                If _simulation Is Nothing Then _simulation = New Simulation(Me, SolidItems) With {.FullSimu = Machine}
                Return _simulation
            End Get
        End Property

        ''' <summary>Every graphic object of the document.</summary>
        <XmlIgnore> Public ReadOnly Property GraphicsCollection As IEnumerable(Of GraphicObject)
            Get
                ' The summary says every graphic object, but this stub returns only the
                ' operations, as a fresh list. The host's GraphicsCollection also holds the
                ' document's geometry and features.
                Return OperationItems.Cast(Of GraphicObject)().ToList()
            End Get
        End Property

        <XmlIgnore> Public Property ActiveLayer As Layer
            Get
                Return LayerItems.Find(Function(l) l.Name = ActiveLayerName)
            End Get
            Set(ByVal value As Layer)
                ActiveLayerName = value?.Name
            End Set
        End Property

        <XmlIgnore> Public Property ActivePlane As Plane
            Get
                Return PlaneItems.Find(Function(p) p.Name = ActivePlaneName)
            End Get
            Set(ByVal value As Plane)
                ActivePlaneName = value?.Name
            End Set
        End Property

        Friend Function AllItems() As IEnumerable(Of HostItem)
            Return LayerItems.Cast(Of HostItem)().Concat(PlaneItems).Concat(WorkCoordinateItems) _
                .Concat(OperationItems).Concat(SelectionSetItems).Concat(SolidItems)
        End Function

        ''' <summary>Gives an item its document and, when it has none, a new key.</summary>
        Friend Sub Adopt(ByVal item As HostItem)
            item.Document = CType(Me, Document)
            If String.IsNullOrEmpty(item.Key) Then
                LastKey += 1
                item.Key = CStr(LastKey)
            End If
        End Sub

        Friend Function FindGraphic(ByVal key As String) As GraphicObject
            Return OperationItems.Find(Function(o) o.Key = key)
        End Function
    End Class

    Public MustInherit Class HostItem
        <XmlAttribute> Public Property Name As String
        <XmlAttribute> Public Property Key As String
        <XmlIgnore> Public Property Document As Document

        Friend Function Copy() As HostItem
            Dim item As HostItem = CType(MemberwiseClone(), HostItem)
            item.Key = Nothing
            Return item
        End Function
    End Class

    ''' <summary>A collection of the host: 1-based numbers or names as index.</summary>
    Public Class HostCollection(Of T As HostItem)
        Implements IEnumerable(Of T)
        Protected ReadOnly Owner As IDualDocument
        Protected ReadOnly Items As List(Of T)

        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of T))
            Me.Owner = owner
            Me.Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    Dim found As T = Items.Find(Function(i) i.Name = CStr(Index))
                    If found Is Nothing Then Throw New ArgumentException("Not found: " & CStr(Index))
                    Return found
                End If
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Public Overridable Sub Remove(ByVal Index As Object)
            Items.Remove(Item(Index))
        End Sub

        Protected Function AddNew(ByVal item As T) As T
            Owner.Adopt(item)
            Items.Add(item)
            Return item
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
