' Stand-in for the host: the lathe and mill machine setups of a document.
Imports System.IO
Imports System.Xml.Serialization

Namespace Esprit

    ''' <summary>A list that the host numbers from 1.</summary>
    Public Class OneBased(Of T)
        Implements IEnumerable(Of T)
        Private ReadOnly items As List(Of T)

        Friend Sub New(ByVal items As List(Of T))
            Me.items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return items(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>What lathe and mill machine setups have in common.</summary>
    Public MustInherit Class MachineSetup
        Public Event OnModify()

        ''' <summary>What the host does when the user has edited the machine setup.</summary>
        Public Sub Modify()
            RaiseEvent OnModify()
        End Sub

        <XmlAttribute> Public Property MachineName As String = ""
        <XmlAttribute> Public Property ProgramName As String = ""
        <XmlAttribute> Public Property RTCPCoordinateMode As EspritConstants.espRTCPCoordinateMode
        <XmlAttribute> Public Property AxialFeedrateMode As EspritConstants.espAxialFeedrateMode
        <XmlAttribute> Public Property RotaryRetractPosition As EspritConstants.espRotaryRetractPosition
        <XmlAttribute> Public Property RotaryClearance As Double
        <XmlAttribute> Public Property CustomSettingStr1 As String = ""
        <XmlAttribute> Public Property CustomSettingStr2 As String = ""
        <XmlAttribute> Public Property CustomSettingStr3 As String = ""
        <XmlAttribute> Public Property CustomSettingStr4 As String = ""
        <XmlAttribute> Public Property CustomSettingStr5 As String = ""
        <XmlAttribute> Public Property CustomSettingStr6 As String = ""
        <XmlAttribute> Public Property CustomSettingStr7 As String = ""
        <XmlAttribute> Public Property CustomSettingStr8 As String = ""
        <XmlAttribute> Public Property CustomSettingStr9 As String = ""
        <XmlAttribute> Public Property CustomSettingStr10 As String = ""
        <XmlAttribute> Public Property CustomSetting1 As Double
        <XmlAttribute> Public Property CustomSetting2 As Double
        <XmlAttribute> Public Property CustomSetting3 As Double
        <XmlAttribute> Public Property CustomSetting4 As Double
        <XmlAttribute> Public Property CustomSetting5 As Double
        <XmlAttribute> Public Property CustomSetting6 As Double
        <XmlAttribute> Public Property CustomSetting7 As Double
        <XmlAttribute> Public Property CustomSetting8 As Double
        <XmlAttribute> Public Property CustomSetting9 As Double
        <XmlAttribute> Public Property CustomSetting10 As Double
        <XmlAttribute> Public Property CustomSetting11 As Double
        <XmlAttribute> Public Property CustomSetting12 As Double
        <XmlAttribute> Public Property CustomSetting13 As Double
        <XmlAttribute> Public Property CustomSetting14 As Double
        <XmlAttribute> Public Property CustomSetting15 As Double
        <XmlAttribute> Public Property CustomSetting16 As Double
        <XmlAttribute> Public Property CustomSetting17 As Double
        <XmlAttribute> Public Property CustomSetting18 As Double
        <XmlAttribute> Public Property CustomSetting19 As Double
        <XmlAttribute> Public Property CustomSetting20 As Double
        Public Property CustomProperties As New EspritProperties.CustomProperties()

        ''' <summary>
        ''' Reads a setup file (this stand-in's XML form of a setup of the same kind) into this
        ''' setup; a file of the other kind throws.
        ''' </summary>
        Public Sub Open(ByVal FileName As String)
            Dim setup As Object
            Using stream As FileStream = File.OpenRead(FileName)
                setup = New XmlSerializer(Me.GetType()).Deserialize(stream)
            End Using
            For Each member As Reflection.PropertyInfo In Me.GetType().GetProperties().Where(Function(p) p.CanWrite)
                member.SetValue(Me, member.GetValue(setup))
            Next
        End Sub
    End Class

    Public Interface ILatheMachineSetup
        ''' <summary>Length of the part's stock along the spindle axis.</summary>
        Property PartStockLength As Double
        ReadOnly Property Turrets As OneBased(Of Turret)
        ReadOnly Property Spindles As OneBased(Of Spindle)
        ReadOnly Property Tailstock As Tailstock
        ReadOnly Property SteadyRests As OneBased(Of SteadyRest)
    End Interface

    Public Interface IMillMachineSetup
        ReadOnly Property CustomTableDefinition As CustomTable
        ReadOnly Property CustomTurretDefinition As CustomTurret
    End Interface

    <XmlRoot("LatheMachineSetup")>
    Public Class LatheMachineSetup
        Inherits MachineSetup
        Implements ILatheMachineSetup
        <XmlAttribute> Public Property PartStockLength As Double Implements ILatheMachineSetup.PartStockLength
        <XmlArray("Spindles"), XmlArrayItem("Spindle")> Public Property SpindleItems As New List(Of Spindle)
        <XmlArray("Turrets"), XmlArrayItem("Turret")> Public Property TurretItems As New List(Of Turret)
        <XmlArray("SteadyRests"), XmlArrayItem("SteadyRest")> Public Property SteadyRestItems As New List(Of SteadyRest)
        Public Property Tailstock As Tailstock Implements ILatheMachineSetup.Tailstock

        <XmlIgnore> Public ReadOnly Property Spindles As OneBased(Of Spindle) Implements ILatheMachineSetup.Spindles
            Get
                Return New OneBased(Of Spindle)(SpindleItems)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property Turrets As OneBased(Of Turret) Implements ILatheMachineSetup.Turrets
            Get
                Return New OneBased(Of Turret)(TurretItems)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property SteadyRests As OneBased(Of SteadyRest) Implements ILatheMachineSetup.SteadyRests
            Get
                Return New OneBased(Of SteadyRest)(SteadyRestItems)
            End Get
        End Property
    End Class

    ''' <summary>A part of the machine that carries axes.</summary>
    Public MustInherit Class MachineAxesOwner
        <XmlArray("Axes"), XmlArrayItem("Axis")> Public Property CustomMachineAxes As New CustomMachineAxes()
    End Class

    Public Class CustomTurret
        Inherits MachineAxesOwner
    End Class

    Public Class CustomSpindle
        Inherits MachineAxesOwner
        <XmlArray("Solids"), XmlArrayItem("Solid")> Public Property CustomMachineSolids As New List(Of CustomMachineSolid)
    End Class

    ''' <summary>A solid of the spindle's chuck: its base or one of its jaws.</summary>
    Public Class CustomMachineSolid
        <XmlAttribute> Public Property Name As String
        <XmlAttribute> Public Property Suppress As Boolean
        <XmlAttribute> Public Property SpindleLocation As EspritConstants.espSpindleLocationType
    End Class

    Public Class Tailstock
        Inherits MachineAxesOwner
    End Class

    Public Class SteadyRest
        Inherits MachineAxesOwner
    End Class

    Public Class Spindle
        <XmlAttribute> Public Property Number As Integer
        <XmlAttribute> Public Property Name As String
        ''' <summary>Where the spindle stands and which way its Z axis points.</summary>
        <XmlAttribute> Public Property Orientation As EspritConstants.espSpindleOrientation
        <XmlAttribute> Public Property CAxisDirection As EspritConstants.espCAxisDirection
        <XmlAttribute> Public Property ChuckLength As Double
        <XmlAttribute> Public Property JawLength As Double
        Public Property CustomSpindleDefinition As New CustomSpindle()
    End Class

    Public Class Turret
        <XmlAttribute> Public Property Number As Integer
        <XmlAttribute> Public Property TurretID As Integer
        <XmlAttribute> Public Property Mode As EspritConstants.espRadialValueMode
        Public Property CustomTurretDefinition As New CustomTurret()
        <XmlArray("Stations"), XmlArrayItem("Station")> Public Property StationItems As New List(Of Station)

        <XmlIgnore> Public ReadOnly Property Stations As OneBased(Of Station)
            Get
                Return New OneBased(Of Station)(StationItems)
            End Get
        End Property
    End Class

    Public Class Station
        <XmlAttribute> Public Property StationID As Integer
        <XmlAttribute> Public Property ToolPositionX As Double
        <XmlAttribute> Public Property ToolPositionY As Double
        <XmlAttribute> Public Property ToolPositionZ As Double
    End Class

    <XmlRoot("MillMachineSetup")>
    Public Class MillMachineSetup
        Inherits MachineSetup
        Implements IMillMachineSetup
        Public Property CustomMachineDefinition As New CustomMachine()
        Public Property CustomTableDefinition As New CustomTable() Implements IMillMachineSetup.CustomTableDefinition
        Public Property CustomTurretDefinition As New CustomTurret() Implements IMillMachineSetup.CustomTurretDefinition
    End Class

    Public Class CustomMachine
    End Class

    Public Class CustomTable
        Inherits MachineAxesOwner
    End Class

    Public Interface ICustomMachineAxes
        Inherits IEnumerable(Of CustomMachineAxis)
    End Interface

    Public Class CustomMachineAxes
        Inherits List(Of CustomMachineAxis)
        Implements ICustomMachineAxes
    End Class

    Public Interface ICustomMachineAxis
        ReadOnly Property Type As EspritConstants.espMachineAxisType
    End Interface

    Public Class CustomMachineAxis
        Implements ICustomMachineAxis
        <XmlAttribute> Public Property Label As String
        <XmlAttribute> Public Property Type As EspritConstants.espMachineAxisType Implements ICustomMachineAxis.Type
        <XmlAttribute> Public Property Ux As Double
        <XmlAttribute> Public Property Uy As Double
        <XmlAttribute> Public Property Uz As Double
    End Class

End Namespace
