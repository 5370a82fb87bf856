' Plain X, Y, Z holder that a property grid shows as an expandable property. The raw coordinates
' are hidden, and the grid shows rounded views instead. The rounded views are computed on every
' read from the shared default display options. Unlike ComVectorData, no Refresh step is needed,
' so a change to the display options shows up on the next read.
Imports System.ComponentModel
Imports CallaNia.AnnexLibraries.EspritFieldMarshals.TypeConverters

<TypeConverter(GetType(ExpandableProperty))> _
Public Class XYZCoordinates
    Private _X As Double
    Private _Y As Double
    Private _Z As Double

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Me.SetXYZ(X, Y, Z)
    End Sub

    Public Sub SetXYZ(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        _X = X
        _Y = Y
        _Z = Z
    End Sub

    ''' <summary>
    ''' RefreshProperties.All makes the grid re-query every property after this one changes, so the
    ''' rounded views update.
    ''' </summary>
    <Browsable(False), RefreshProperties(RefreshProperties.All)> _
    Public Property X As Double
        Get
            Return _X
        End Get
        Set(value As Double)
            _X = value
        End Set
    End Property

    <Browsable(False), RefreshProperties(RefreshProperties.All)> _
    Public Property Y As Double
        Get
            Return _Y
        End Get
        Set(value As Double)
            _Y = value
        End Set
    End Property

    <Browsable(False), RefreshProperties(RefreshProperties.All)> _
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
            ' Rounded on every read; for example, X = 2.0000004 with the default 6 places shows 2.
            Return Math.Round(_X, DefaultDisplayOptionsProvider.DefaultDisplayOptions.NumberOfDecimalPlaces)
        End Get
    End Property

    <DisplayNameResource("Y")> _
    Public ReadOnly Property YRounded As Double
        Get
            Return Math.Round(_Y, DefaultDisplayOptionsProvider.DefaultDisplayOptions.NumberOfDecimalPlaces)
        End Get
    End Property

    <DisplayNameResource("Z")> _
    Public ReadOnly Property ZRounded As Double
        Get
            Return Math.Round(_Z, DefaultDisplayOptionsProvider.DefaultDisplayOptions.NumberOfDecimalPlaces)
        End Get
    End Property
End Class
