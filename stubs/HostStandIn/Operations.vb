' Stand-in for the host: graphic objects, operations, selection sets and simulation solids.
Imports System.Xml.Serialization

Namespace Esprit

    Public Class GraphicObject
        Inherits HostItem
        <XmlAttribute> Public Property Layer As String

        <XmlIgnore> Public Overridable ReadOnly Property GraphicObjectType As EspritConstants.espGraphicObjectType
            Get
                Return EspritConstants.espGraphicObjectType.espUnknown
            End Get
        End Property
    End Class

    Public Interface IOperation
        ReadOnly Property Technology As Object
    End Interface

    Public Class Operation
        Inherits GraphicObject
        Implements IOperation
        <XmlElement("Technology", GetType(EspritTechnology.Technology)), XmlElement("DrillTechnology", GetType(EspritTechnology.ITechDrill)),
         XmlElement("BarFeedTechnology", GetType(EspritTechnology.TechLatheBarfeed))>
        Public Property OperationTechnology As EspritTechnology.Technology
        ''' <summary>The operations this one is made of.</summary>
        <XmlElement("Operation")> Public Property Children As New List(Of Operation)
        ''' <summary>The tool that the operation cuts with.</summary>
        <XmlAttribute> Public Property Tool As String
        Public Property ToolPath As New ToolPath()
        ''' <summary>Labels of the machine's rotary axes that the operation moves.</summary>
        <XmlAttribute> Public Property RotaryAxes As String = ""
        <XmlAttribute> Public Property WorkCoordinateKey As String
        <XmlAttribute> Public Property Suppress As Boolean
        ''' <summary>Set when the operation's work coordinate changed and its tool path is out of date.</summary>
        <XmlAttribute> Public Property NeedsRebuild As Boolean

        Public Overrides ReadOnly Property GraphicObjectType As EspritConstants.espGraphicObjectType
            Get
                Return EspritConstants.espGraphicObjectType.espOperation
            End Get
        End Property

        <XmlIgnore> Public Property WorkCoordinate As WorkCoordinate
            Get
                Return Document.WorkCoordinateItems.Find(Function(w) w.Key = WorkCoordinateKey)
            End Get
            Set(ByVal value As WorkCoordinate)
                WorkCoordinateKey = value?.Key
                NeedsRebuild = True
            End Set
        End Property

        <XmlIgnore> Public ReadOnly Property Technology As Object Implements IOperation.Technology
            Get
                Return OperationTechnology
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Children.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As Operation
            Return Children(Index - 1)
        End Function

        Public Function GetRotaryAxes() As IEnumerable(Of CustomMachineAxis)
            Dim labels() As String = RotaryAxes.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Return Document.MachineAxes().Where(Function(a) labels.Contains(a.Label)).ToList()
        End Function

        Public Function Rebuildable() As Boolean
            Return NeedsRebuild AndAlso WorkCoordinate IsNot Nothing
        End Function

        Public Sub Rebuild()
            NeedsRebuild = False
        End Sub
    End Class

    Public Class ToolPath
        <XmlElement("Item")> Public Property Items As New List(Of ToolPathItem)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>A copy of Count items from the 1-based Start.</summary>
        Public Function ItemCopyArray(ByVal Start As Integer, ByVal Count As Integer) As Object
            Return Items.Skip(Start - 1).Take(Count).ToArray()
        End Function

        Public Sub Close()
        End Sub
    End Class

    Public Class ToolPathItem
        <XmlAttribute> Public Property Type As EspritConstants.espToolPathItemType
        ''' <summary>
        ''' Input for the stand-in, which cannot compute collisions: the keys of two solids that
        ''' collide when the tool reaches this item, as "key1|key2".
        ''' </summary>
        <XmlAttribute> Public Property Collision As String
    End Class

    ''' <summary>The operations of a document, which the host posts to a CL file.</summary>
    Public Class Operations
        Inherits HostCollection(Of Operation)
        Public Event BeforeClfileOutput(ByVal Operation As Object)
        Public Event AfterClfileOutput(ByVal Operation As Object)

        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of Operation))
            MyBase.New(owner, items)
        End Sub

        ''' <summary>Writes each operation with the CL codes of its technology, as they are at its output.</summary>
        Public Function OutputClfile() As String
            Dim clfile As New Text.StringBuilder()
            For Each operation As Operation In Me
                RaiseEvent BeforeClfileOutput(operation)
                clfile.AppendLine("OPERATION " & operation.Name)
                For Each parameter As EspritTechnology.Parameter In operation.OperationTechnology
                    clfile.AppendLine(String.Format("  {0} {1} = {2}", parameter.ClCode, parameter.Name, parameter.Text))
                Next
                RaiseEvent AfterClfileOutput(operation)
            Next
            Return clfile.ToString()
        End Function
    End Class

    Public Class Tools
        Private ReadOnly owner As IDualDocument

        Friend Sub New(ByVal owner As IDualDocument)
            Me.owner = owner
        End Sub

        ''' <summary>The tool with the ID; a missing ID throws.</summary>
        Public Function Item(ByVal ToolID As String) As EspritTechnology.Tool
            Dim found As EspritTechnology.Tool = owner.ToolItems.Find(Function(t) t.ToolID = ToolID)
            If found Is Nothing Then Throw New ArgumentException("No tool " & ToolID)
            Return found
        End Function
    End Class

    ''' <summary>The graphic objects the user has selected.</summary>
    Public Class Group
        Public ReadOnly Property Items As New List(Of GraphicObject)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As GraphicObject
            Return Items(Index - 1)
        End Function
    End Class

    Public Class SelectionSet
        Inherits HostItem
        <XmlArrayItem("Member")> Public Property MemberKeys As New List(Of String)
        <XmlAttribute> Public Property AddCopiesToSelectionSet As Boolean

        Public ReadOnly Property Count As Integer
            Get
                Return MemberKeys.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As GraphicObject
            Get
                Return Document.FindGraphic(MemberKeys(Index - 1))
            End Get
        End Property

        Public Sub Add(ByVal Graphic As GraphicObject)
            If Not MemberKeys.Contains(Graphic.Key) Then MemberKeys.Add(Graphic.Key)
        End Sub

        ''' <summary>
        ''' Copies each operation of the set Copies times onto the work coordinate, on the active
        ''' layer; the copies join the set when AddCopiesToSelectionSet is on.
        ''' </summary>
        Public Sub WorkCoordinate(ByVal Destination As WorkCoordinate, ByVal Copies As Integer)
            For Each member As Operation In MemberKeys.Select(Function(k) Document.FindGraphic(k)).OfType(Of Operation)().ToList()
                For copyIndex As Integer = 1 To Copies
                    ' A copy has its own technology, tool path and children: the operation goes
                    ' through the document's XML form and back.
                    Dim serializer As New XmlSerializer(GetType(Operation))
                    Dim text As New IO.StringWriter()
                    serializer.Serialize(text, member)
                    Dim copy As Operation = CType(serializer.Deserialize(New IO.StringReader(text.ToString())), Operation)
                    copy.Key = Nothing
                    copy.Layer = Document.ActiveLayerName
                    Document.Adopt(copy)
                    copy.WorkCoordinate = Destination
                    Document.OperationItems.Add(copy)
                    If AddCopiesToSelectionSet Then MemberKeys.Add(copy.Key)
                Next
            Next
        End Sub
    End Class

    Public Class SelectionSets
        Inherits HostCollection(Of SelectionSet)
        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of SelectionSet))
            MyBase.New(owner, items)
        End Sub

        Public Function Add(ByVal Name As String) As SelectionSet
            Return AddNew(New SelectionSet With {.Name = Name})
        End Function
    End Class

    Public Class SimulationSolid
        Inherits HostItem
        <XmlAttribute> Public Property Type As EspritConstants.espSimSolidType
        <XmlAttribute> Public Property Suppress As Boolean
        ''' <summary>Where the solid stands: its own plane.</summary>
        Public Property Placement As ESPPLANE
    End Class

    Public Class Simulation
        Inherits HostCollection(Of SimulationSolid)
        Public Event OnSimulationStart()
        Public Event OnSimulationEnd()
        Public Event OnSimulateOperation(ByVal Operation As Object)
        Public Event OnSimulateTool(ByVal Tool As Object)
        Public Event OnOperationStart(ByVal Operation As Object)
        Public Event OnSimulateToolPathItem(ByVal Operation As Object, ByVal ItemIndex As Integer)
        Public Event OnOperationEnd(ByVal Operation As Object)
        Public Event OnToolCancel(ByVal Tool As Object)

        Public Property FullSimu As EspritSimulation.FullSimu
        ''' <summary>Whether OnSimulateToolPathItem is raised for each tool path item.</summary>
        Public Property FireOnSimulateToolPathItem As Boolean
        Public Property CutUpdateFrequencyBlocks As Integer = 10
        ''' <summary>What the simulation does: playing, paused, or stepping.</summary>
        Public Property State As String = "Stopped"
        ''' <summary>What the simulation showed: the machine's solids at each operation, and the collisions.</summary>
        Public ReadOnly Property Log As New List(Of String)

        Friend Sub New(ByVal owner As IDualDocument, ByVal items As List(Of SimulationSolid))
            MyBase.New(owner, items)
        End Sub

        Public Sub Play()
            State = "Playing"
        End Sub

        Public Sub Pause()
            State = "Paused"
        End Sub

        Public Sub [Step](ByVal Blocks As Integer)
            State = "Stepping " & Blocks
        End Sub

        Public Sub StepBack(ByVal Blocks As Integer)
            State = "Stepping back " & Blocks
        End Sub

        ''' <summary>
        ''' What the host does when the user runs the simulation: each operation is announced, its
        ''' tool loaded, started, its tool path items run (with the collisions they name), ended, and
        ''' its tool put away.
        ''' </summary>
        Public Sub Run()
            Log.Clear()
            RaiseEvent OnSimulationStart()
            For Each operation As Operation In Owner.OperationItems
                RaiseEvent OnSimulateOperation(operation)
                Dim tool As EspritTechnology.Tool = Owner.ToolItems.Find(Function(t) t.ToolID = operation.Tool)
                If tool IsNot Nothing Then RaiseEvent OnSimulateTool(tool)
                RaiseEvent OnOperationStart(operation)
                Record(operation.Name & " started")
                For index As Integer = 0 To operation.ToolPath.Count - 1
                    If FireOnSimulateToolPathItem Then RaiseEvent OnSimulateToolPathItem(operation, index)
                    Dim collision As String = operation.ToolPath.Items(index).Collision
                    If Not String.IsNullOrEmpty(collision) Then
                        Dim keys() As String = collision.Split("|"c)
                        Log.Add(FullSimu.Collide(keys(0), keys(1)))
                    End If
                Next
                RaiseEvent OnOperationEnd(operation)
                Record(operation.Name & " ended")
                If tool IsNot Nothing Then RaiseEvent OnToolCancel(tool)
            Next
            RaiseEvent OnSimulationEnd()
            State = "Stopped"
            Record("simulation ended")
        End Sub

        Private Sub Record(ByVal moment As String)
            Dim solids As IEnumerable(Of EspritSimulation.ISimuSolid) = FullSimu.AllClamps().Cast(Of EspritSimulation.ISimuSolid)().Concat(FullSimu.Fixtures)
            Log.Add(moment & ": " & String.Join(", ", solids.Select(Function(s) s.Key & If(s.Enabled, "", " (off)"))))
        End Sub

        ''' <summary>Adds a copy of a solid standing on the given plane.</summary>
        Public Function Add(ByVal Solid As SimulationSolid, ByVal Placement As ESPPLANE) As SimulationSolid
            Dim copy As SimulationSolid = CType(Solid.Copy(), SimulationSolid)
            copy.Placement = Placement
            Return AddNew(copy)
        End Function
    End Class

End Namespace
