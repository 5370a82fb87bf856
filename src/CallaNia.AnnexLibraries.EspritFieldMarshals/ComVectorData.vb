' Wraps an IComVector as a serializable snapshot that a property grid can expand. AssignFrom
' copies the events flag and the X, Y and Z values in, then calls Refresh. Refresh rounds each
' coordinate with the shared default display options and rebuilds the per-instance collapsed text,
' which ToString also returns. CopyTo writes the flag and raw coordinates back, and CopyToNew does
' the same into a newly created COM vector. Setting X, Y or Z does not update the rounded values
' or the text until Refresh is called again.
Imports EspritGeometryBase
Imports CallaNia.AnnexLibraries.EspritFieldMarshals.TypeConverters
Imports CallaNia.AnnexLibraries.UtilityAnnex
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports CallaNia.AnnexLibraries.Serialization

<DataContract([Namespace]:="http://www.callania.example/xmlns"), TypeConverter(GetType(ExpandableProperty))> _
Public Class ComVectorData
    Inherits SerializableDataWrapper(Of IComVector, ComVectorData)
    Implements IExpandableProperty
    Private _CollapsedValue As String
    Private _EventsEnabled As Boolean
    Private _X, _Y, _Z As Double
    ''' <summary>
    ''' These cached display values are not serialized; they are recomputed only by Refresh.
    ''' </summary>
    Private _XRounded, _YRounded, _ZRounded As Double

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

    Public Sub New(comVector As IComVector)
        Me.New()
        Me.AssignFrom(comVector)
    End Sub

#End Region

#Region "Command"

    Public Overrides Sub AssignFrom(comVector As IComVector)
        With comVector
            _EventsEnabled = .EventsEnabled
            ' When GetXyz takes its arguments ByRef, VB copies the results back through the X, Y
            ' and Z property setters.
            .GetXyz(X, Y, Z)
        End With

        Refresh(DefaultDisplayOptionsProvider.DefaultDisplayOptions)
    End Sub

    Public Overrides Sub CopyTo(ByRef comVector As IComVector)
        With comVector
            .EventsEnabled = _EventsEnabled
            .SetXyz(X, Y, Z)
        End With
    End Sub

    Public Overloads Sub CopyTo(ByRef comVector As EspritGeometry.ComVector)
        CopyTo(CType(comVector, IComVector))
    End Sub

    Public Function CopyToNew() As EspritGeometry.ComVector
        Dim comVector As EspritGeometry.ComVector = New EspritGeometry.ComVectorClass
        CopyTo(comVector)

        Return comVector
    End Function

    ''' <summary>
    ''' The rounded values and the collapsed text must be rebuilt together, because the text is
    ''' formatted from the rounded values. For example, X = 1.234567 with 4 decimal places gives
    ''' _XRounded 1.2346.
    ''' </summary>
    Public Overridable Sub Refresh(ByVal displayOptions As DisplayOptions)
        With displayOptions
            _XRounded = Math.Round(_X, .NumberOfDecimalPlaces)
            _YRounded = Math.Round(_Y, .NumberOfDecimalPlaces)
            _ZRounded = Math.Round(_Z, .NumberOfDecimalPlaces)
        End With

        _CollapsedValue = StringUtilities.SafeFormat(My.Resources.XYZCoordinateFormat, "({0}, {1}, {2})", _XRounded, _YRounded, _ZRounded)
    End Sub

#End Region

#Region "Query"

    ''' <summary>
    ''' Returns Nothing for an instance that was built without a source vector, or deserialized,
    ''' until Refresh has run.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _CollapsedValue
    End Function

#End Region
#Region "Query (EventsEnabled, X, Y, Z, XRounded, YRounded, ZRounded )"

    <DataMember(), Browsable(False)> _
    Public Property EventsEnabled As Boolean
        Get
            Return _EventsEnabled
        End Get
        Set(value As Boolean)
            _EventsEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' The raw coordinates are the serialized state but are hidden from the grid, which shows the
    ''' rounded properties under the "X", "Y" and "Z" labels.
    ''' </summary>
    <Browsable(False), DataMember()> _
    Public Property X As Double
        Get
            Return _X
        End Get
        Set(value As Double)
            _X = value
        End Set
    End Property

    <Browsable(False), DataMember()> _
    Public Property Y As Double
        Get
            Return _Y
        End Get
        Set(value As Double)
            _Y = value
        End Set
    End Property

    <Browsable(False), DataMember()> _
    Public Property Z As Double
        Get
            Return _Z
        End Get
        Set(value As Double)
            _Z = value
        End Set
    End Property

    <DisplayNameResource("X")> _
    Public ReadOnly Property XRounded As Double
        Get
            Return _XRounded
        End Get
    End Property

    <DisplayNameResource("Y")> _
    Public ReadOnly Property YRounded As Double
        Get
            Return _YRounded
        End Get
    End Property

    <DisplayNameResource("Z")> _
    Public ReadOnly Property ZRounded As Double
        Get
            Return _ZRounded
        End Get
    End Property

#End Region

End Class
