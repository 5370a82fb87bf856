' Stores decimal-place settings for inch and metric units, angles and percents, plus the active
' unit system. From these it derives NumberOfDecimalPlaces, which the geometry wrappers use for
' rounding. Refresh picks the inch count when the unit is inch and the metric count for any other
' unit. The unit setter and the inch and metric setters call Refresh, so the derived value follows
' them immediately. The angle and percent setters do not call it, because those counts never feed
' the derived value.
Imports System.ComponentModel

Public Class DisplayOptionsBase
    Protected _ActiveSystemUnit As EspritConstants.espUnitType = EspritConstants.espUnitType.espUnitInch
    ''' <summary>
    ''' Starts at 6 to match the inch count, since the default unit is inch; this keeps the derived
    ''' value consistent before any Refresh.
    ''' </summary>
    Protected _NumberOfDecimalPlaces As Int32 = 6
    Protected _NumberOfDecimalPlacesInch As Int32 = 6
    Protected _NumberOfDecimalPlacesMetric As Int32 = 4
    Protected _NumberOfDecimalPlacesForAngle As Int32 = 2
    Protected _NumberOfDecimalPlacesForPercent As Int32 = 0

    Sub New()
        MyBase.New()
    End Sub

    <DisplayNameResource("SystemUnit"), CategoryResource("ActiveDocument"), [ReadOnly](True)> _
    Public Property ActiveSystemUnit As EspritConstants.espUnitType
        Get
            Return _ActiveSystemUnit
        End Get
        Set(value As EspritConstants.espUnitType)
            ' Refresh runs on every assignment, even when the unit is unchanged.
            _ActiveSystemUnit = value
            Refresh()
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property NumberOfDecimalPlaces As Int32
        Get
            Return _NumberOfDecimalPlaces
        End Get
    End Property

    <DisplayNameResource("Inch"), CategoryResource("NumberOfDecimalPlaces"), DefaultValue(6)> _
    Public Property NumberOfDecimalPlacesInch As Int32
        Get
            Return _NumberOfDecimalPlacesInch
        End Get
        Set(value As Int32)
            ' Unchanged or negative values are rejected without calling Refresh. A valid change
            ' updates the derived count only while the unit is inch.
            If value <> _NumberOfDecimalPlacesInch AndAlso value >= 0 Then
                _NumberOfDecimalPlacesInch = value
                Refresh()
            End If
        End Set
    End Property

    <DisplayNameResource("Metric"), CategoryResource("NumberOfDecimalPlaces"), DefaultValue(4)> _
    Public Property NumberOfDecimalPlacesMetric As Int32
        Get
            Return _NumberOfDecimalPlacesMetric
        End Get
        Set(value As Int32)
            ' For example, with the unit set to metric, setting this to 3 makes
            ' NumberOfDecimalPlaces 3 at once, while the inch count stays stored for later.
            If value <> _NumberOfDecimalPlacesMetric AndAlso value >= 0 Then
                _NumberOfDecimalPlacesMetric = value
                Refresh()
            End If
        End Set
    End Property

    <DisplayNameResource("AngleValues"), CategoryResource("NumberOfDecimalPlaces"), DefaultValue(2)> _
    Public Property NumberOfDecimalPlacesForAngle As Int32
        Get
            Return _NumberOfDecimalPlacesForAngle
        End Get
        Set(value As Int32)
            If value <> _NumberOfDecimalPlacesForAngle AndAlso value >= 0 Then
                _NumberOfDecimalPlacesForAngle = value
            End If
        End Set
    End Property

    <DisplayNameResource("PercentValues"), CategoryResource("NumberOfDecimalPlaces"), DefaultValue(0)> _
    Public Property NumberOfDecimalPlacesForPercent As Int32
        Get
            Return _NumberOfDecimalPlacesForPercent
        End Get
        Set(value As Int32)
            If value <> _NumberOfDecimalPlacesForPercent AndAlso value >= 0 Then
                _NumberOfDecimalPlacesForPercent = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any unit other than espUnitInch is treated as metric; for example, metric with 4 places
    ''' gives 4, and switching the unit back to inch restores the inch count, 6 by default.
    ''' </summary>
    Public Sub Refresh()
        If _ActiveSystemUnit = EspritConstants.espUnitType.espUnitInch Then
            _NumberOfDecimalPlaces = _NumberOfDecimalPlacesInch
            Return
        End If

        _NumberOfDecimalPlaces = _NumberOfDecimalPlacesMetric
    End Sub
End Class
