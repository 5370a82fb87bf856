' Stand-in for the host: the machine as the simulation shows it. Assemblies hang on axes, and
' hold clamps, fixtures and further axes. Which solids collide cannot be computed here: the tool
' path items name them (ToolPathItem.Collision), and the simulation raises BeforeCollision then.
Imports System.Xml.Serialization
Imports EspritGeometry

Namespace EspritGeometry

    Public Class ComPoint
        <XmlAttribute> Public Property X As Double
        <XmlAttribute> Public Property Y As Double
        <XmlAttribute> Public Property Z As Double
    End Class

    Public Class ComVector
        <XmlAttribute> Public Property X As Double
        <XmlAttribute> Public Property Y As Double
        <XmlAttribute> Public Property Z As Double = 1
    End Class

End Namespace

Namespace EspritSimulation

    Public Interface ISimuSolid
        Property Key As String
        Property Enabled As Boolean
    End Interface

    Public Interface ISimuClamp
        Inherits ISimuSolid
        Property Color As Integer
        Property Transparency As Integer
        Function GenerateRotatedProfile(ByVal Point As ComPoint, ByVal Vector As ComVector, ByVal Tolerance As Double) As SimuProfile
    End Interface

    Public Interface SimuClamp
        Inherits ISimuClamp
    End Interface

    Public Interface ISimuFixture
        Inherits ISimuSolid
        Property Color As Integer
        Property Transparency As Integer
        Property Visible As Boolean
        Function GenerateRotatedProfile(ByVal Point As ComPoint, ByVal Vector As ComVector, ByVal Tolerance As Double) As SimuProfile
    End Interface

    Public Interface SimuFixture
        Inherits ISimuFixture
    End Interface

    ''' <summary>The outline a solid sweeps when it turns about an axis.</summary>
    Public Class SimuProfile
        <XmlAttribute> Public Property SourceKey As String
        Public Property AxisPoint As ComPoint
        Public Property AxisVector As ComVector
    End Class

    Public Class SimuClampClass
        Implements SimuClamp
        <XmlAttribute> Public Property Key As String Implements ISimuSolid.Key
        <XmlAttribute> Public Property Enabled As Boolean = True Implements ISimuSolid.Enabled
        <XmlAttribute> Public Property Color As Integer Implements ISimuClamp.Color
        <XmlAttribute> Public Property Transparency As Integer Implements ISimuClamp.Transparency

        ''' <summary>
        ''' Tolerance is ignored and no outline is computed in this stub: the profile only records
        ''' the clamp's key and the given axis point and vector, where the host returns the outline
        ''' the solid sweeps about that axis.
        ''' </summary>
        Public Function GenerateRotatedProfile(ByVal Point As ComPoint, ByVal Vector As ComVector, ByVal Tolerance As Double) As SimuProfile Implements ISimuClamp.GenerateRotatedProfile
            Return New SimuProfile With {.SourceKey = Key, .AxisPoint = Point, .AxisVector = Vector}
        End Function
    End Class

    Public Class SimuFixtureClass
        Implements SimuFixture
        <XmlAttribute> Public Property Key As String Implements ISimuSolid.Key
        <XmlAttribute> Public Property Enabled As Boolean = True Implements ISimuSolid.Enabled
        <XmlAttribute> Public Property Visible As Boolean = True Implements ISimuFixture.Visible
        <XmlAttribute> Public Property Color As Integer Implements ISimuFixture.Color
        <XmlAttribute> Public Property Transparency As Integer Implements ISimuFixture.Transparency
        ''' <summary>For a solid of revolution: the profile it was revolved from.</summary>
        Public Property Revolved As SimuProfile

        ''' <summary>
        ''' As for clamps, this stub ignores Tolerance and returns only the fixture's key and the
        ''' axis, not the swept outline.
        ''' </summary>
        Public Function GenerateRotatedProfile(ByVal Point As ComPoint, ByVal Vector As ComVector, ByVal Tolerance As Double) As SimuProfile Implements ISimuFixture.GenerateRotatedProfile
            Return New SimuProfile With {.SourceKey = Key, .AxisPoint = Point, .AxisVector = Vector}
        End Function

        ''' <summary>Makes this fixture the solid that the profile sweeps about the axis.</summary>
        Public Sub CreateRevolved(ByVal Profile As SimuProfile, ByVal Point As ComPoint, ByVal Vector As ComVector, ByVal Tolerance As Double)
            ' No revolved solid is built here. The fixture only stores the profile's source key
            ' with the new axis, and Tolerance is ignored.
            Revolved = New SimuProfile With {.SourceKey = Profile.SourceKey, .AxisPoint = Point, .AxisVector = Vector}
        End Sub
    End Class

    Public Interface ISimuAxis
        ReadOnly Property AxisPoint As ComPoint
        ReadOnly Property AxisVector As ComVector
    End Interface

    Public Class SimuAxis
        Implements ISimuAxis
        <XmlAttribute> Public Property Name As String
        Public Property Point As New ComPoint()
        Public Property Vector As New ComVector()
        <XmlElement("Assembly")> Public Property Assemblies As New List(Of SimuAssembly)
        ''' <summary>The assembly the axis belongs to.</summary>
        <XmlIgnore> Public Property Parent As Object

        Public ReadOnly Property AxisPoint As ComPoint Implements ISimuAxis.AxisPoint
            Get
                Return Point
            End Get
        End Property

        Public ReadOnly Property AxisVector As ComVector Implements ISimuAxis.AxisVector
            Get
                Return Vector
            End Get
        End Property
    End Class

    Public Interface ISimuAssembly
        ''' <summary>The axis the assembly moves on, or Nothing.</summary>
        ReadOnly Property Parent As Object
        ReadOnly Property Fixtures As SimuFixtures
        ReadOnly Property Clamps As IEnumerable
    End Interface

    Public Class SimuAssembly
        Implements ISimuAssembly
        <XmlAttribute> Public Property Name As String
        <XmlElement("Clamp")> Public Property ClampItems As New List(Of SimuClampClass)
        <XmlElement("Fixture")> Public Property FixtureItems As New List(Of SimuFixtureClass)
        <XmlElement("Axis")> Public Property Axes As New List(Of SimuAxis)
        <XmlIgnore> Public Property Parent As Object Implements ISimuAssembly.Parent

        <XmlIgnore> Public ReadOnly Property Fixtures As SimuFixtures Implements ISimuAssembly.Fixtures
            Get
                Return New SimuFixtures({FixtureItems})
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property Clamps As IEnumerable Implements ISimuAssembly.Clamps
            Get
                Return ClampItems
            End Get
        End Property
    End Class

    ''' <summary>Fixtures of one assembly, or of the whole machine.</summary>
    Public Class SimuFixtures
        Implements IEnumerable(Of SimuFixture)
        Private ReadOnly lists As IEnumerable(Of List(Of SimuFixtureClass))

        Friend Sub New(ByVal lists As IEnumerable(Of List(Of SimuFixtureClass)))
            Me.lists = lists
        End Sub

        Public Sub Add(ByVal Fixture As SimuFixture)
            lists.First().Add(CType(Fixture, SimuFixtureClass))
        End Sub

        ''' <summary>Removes the fixture with the key; a missing key throws.</summary>
        Public Sub Remove(ByVal Key As String)
            Dim owner As List(Of SimuFixtureClass) = lists.FirstOrDefault(Function(l) l.Exists(Function(f) f.Key = Key))
            If owner Is Nothing Then Throw New ArgumentException("No fixture " & Key)
            owner.RemoveAll(Function(f) f.Key = Key)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of SimuFixture) Implements IEnumerable(Of SimuFixture).GetEnumerator
            Return lists.SelectMany(Function(l) l).Cast(Of SimuFixture)().ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The machine in the simulation.</summary>
    Public Class FullSimu
        Public Event BeforeCollision(ByVal Solid1 As Object, ByVal Solid2 As Object, ByRef pbOverride As Boolean)

        <XmlElement("Assembly")> Public Property Roots As New List(Of SimuAssembly)

        ''' <summary>Every assembly, each with its Parent axis, whose Parent is the assembly holding it.</summary>
        <XmlIgnore> Public ReadOnly Property Assemblies As IEnumerable(Of ISimuAssembly)
            Get
                Return AllAssemblies().Cast(Of ISimuAssembly)().ToList()
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property Fixtures As SimuFixtures
            Get
                Return New SimuFixtures(AllAssemblies().Select(Function(a) a.FixtureItems).ToList())
            End Get
        End Property

        ''' <summary>The clamps of all assemblies, numbered from 1.</summary>
        Default Public ReadOnly Property Clamps(ByVal Index As Integer) As SimuClamp
            Get
                Return AllClamps()(Index - 1)
            End Get
        End Property

        Public ReadOnly Property ClampCount As Integer
            Get
                Return AllClamps().Count
            End Get
        End Property

        Friend Function AllClamps() As List(Of SimuClampClass)
            Return AllAssemblies().SelectMany(Function(a) a.ClampItems).ToList()
        End Function

        Private Function AllAssemblies() As IEnumerable(Of SimuAssembly)
            Dim found As New List(Of SimuAssembly)
            Dim pending As New Queue(Of SimuAssembly)(Roots)
            Do While pending.Count > 0
                Dim assembly As SimuAssembly = pending.Dequeue()
                found.Add(assembly)
                For Each axis As SimuAxis In assembly.Axes
                    axis.Parent = assembly
                    For Each child As SimuAssembly In axis.Assemblies
                        child.Parent = axis
                        pending.Enqueue(child)
                    Next
                Next
            Loop
            Return found
        End Function

        ''' <summary>
        ''' Two enabled solids meet: the add-ins may override the collision. Tells what happened,
        ''' for the simulation's log.
        ''' </summary>
        Friend Function Collide(ByVal key1 As String, ByVal key2 As String) As String
            Dim solids As List(Of ISimuSolid) = AllClamps().Cast(Of ISimuSolid)().Concat(Fixtures).Where(Function(s) s.Enabled).ToList()
            Dim solid1 As ISimuSolid = solids.Find(Function(s) s.Key = key1)
            Dim solid2 As ISimuSolid = solids.Find(Function(s) s.Key = key2)
            If solid1 Is Nothing OrElse solid2 Is Nothing Then
                Return "no collision " & key1 & " / " & key2 & ": not both in the machine"
            End If
            Dim overridden As Boolean = False
            RaiseEvent BeforeCollision(solid1, solid2, overridden)
            Return "collision " & key1 & " / " & key2 & If(overridden, ": overridden", ": reported")
        End Function
    End Class

End Namespace
