' Wraps an IComSegment as a serializable snapshot that a property grid can expand. AssignFrom
' reads the end points, events flag and length from a live segment, wraps both points in new
' ComPointData objects, and then calls Refresh. Refresh rounds the length with the assembly's
' shared default display options and refreshes both points. CopyTo writes the points and events
' flag back, but not the length. CopyToNew fills a freshly created COM segment. The rounded length
' is a cached display value that changes only when Refresh runs.
Imports EspritGeometryBase
Imports CallaNia.AnnexLibraries.EspritFieldMarshals.TypeConverters
Imports CallaNia.AnnexLibraries.UtilityAnnex
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports CallaNia.AnnexLibraries.Serialization

<TypeConverter(GetType(ExpandableProperty)), DataContract([Namespace]:="http://www.callania.example/xmlns")> _
Public Class ComSegmentData
    Inherits SerializableDataWrapper(Of IComSegment, ComSegmentData)
    Implements IExpandableProperty
    Private _EventsEnabled As Boolean
    ''' <summary>
    ''' Length is serialized under the name "Length", while _LengthRounded is not serialized. A
    ''' deserialized instance therefore shows 0 for LengthRounded until Refresh is called.
    ''' </summary>
    <DataMember(IsRequired:=False, Name:="Length")> _
    Private _Length As Double
    Private _LengthRounded As Double
    Private _StartPoint As ComPointData
    Private _EndPoint As ComPointData
    ''' <summary>
    ''' Shared by every instance and read once from resources, so every collapsed segment shows the
    ''' same label whatever its values.
    ''' </summary>
    Private Shared _CollapsedValue As String = My.Resources.SegmentLabel

#Region "IExpandableProperty"

    <Browsable(False)> _
    Public ReadOnly Property CollapsedValue As String Implements IExpandableProperty.CollapsedValue
        Get
            Return _CollapsedValue
        End Get
    End Property

#End Region

#Region "Creation"


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(comSegment As IComSegment)
        Me.New()
        Me.AssignFrom(comSegment)
    End Sub

#End Region

#Region "Command"

    Public Overrides Sub AssignFrom(comSegment As IComSegment)
        With comSegment
            EndPoint = New ComPointData(.EndPoint)
            _EventsEnabled = .EventsEnabled
            _Length = .Length
            StartPoint = New ComPointData(.StartPoint)
        End With

        ' Refresh dereferences StartPoint and EndPoint, so it must run after both have been
        ' assigned above.
        Refresh(DefaultDisplayOptionsProvider.DefaultDisplayOptions)
    End Sub

    Public Overrides Sub CopyTo(ByRef comSegment As IComSegment)
        With comSegment
            ' The target receives new COM points from CopyToNew rather than references shared with
            ' this wrapper.
            .EndPoint = CType(EndPoint.CopyToNew, IComPoint)
            .EventsEnabled = _EventsEnabled
            .StartPoint = CType(StartPoint.CopyToNew, IComPoint)
        End With
    End Sub

    Public Overloads Sub CopyTo(ByRef comSegment As EspritGeometry.ComSegment)
        ' Lets callers holding the concrete COM type use the interface overload without casting
        ' first.
        Me.CopyTo(CType(comSegment, IComSegment))
    End Sub

    Public Function CopyToNew() As EspritGeometry.ComSegment
        Dim comSegment As EspritGeometry.ComSegment = New EspritGeometry.ComSegmentClass
        CopyTo(comSegment)

        Return comSegment
    End Function

    Public Overridable Sub Refresh(ByVal displayOptions As DisplayOptions)
        ' Math.Round uses banker's rounding by default; for example, a length of 3.14159265 with 4
        ' decimal places gives 3.1416.
        _LengthRounded = Math.Round(_Length, displayOptions.NumberOfDecimalPlaces)

        StartPoint.Refresh(displayOptions)
        EndPoint.Refresh(displayOptions)
    End Sub

#End Region

#Region "Query"

    <Browsable(False), DataMember()> _
    Public Property EventsEnabled As Boolean
        Get
            Return _EventsEnabled
        End Get
        Set(value As Boolean)
            _EventsEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid; users see LengthRounded under the "Length" display name instead.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Length As Double
        Get
            Return _Length
        End Get
    End Property

    <DisplayNameResource("Length")> _
    Public ReadOnly Property LengthRounded As Double
        Get
            Return _LengthRounded
        End Get
    End Property

    <DataMember(), [ReadOnly](True), DisplayNameResource("StartPoint")> _
    Public Property StartPoint As ComPointData
        Get
            Return _StartPoint
        End Get
        Set(value As ComPointData)
            _StartPoint = value
        End Set
    End Property

    <DataMember(), [ReadOnly](True), DisplayNameResource("EndPoint")> _
    Public Property EndPoint As ComPointData
        Get
            Return _EndPoint
        End Get
        Set(value As ComPointData)
            _EndPoint = value
        End Set
    End Property

#End Region

End Class
