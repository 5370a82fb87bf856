' Adds face-selection settings to DisplayOptionsBase: a decimal-place count for parametric UV
' values and the U and V increment percentages. Each setter silently ignores a value that is
' unchanged or out of range. None of them calls Refresh, because they do not affect the
' unit-driven NumberOfDecimalPlaces. The two percentage getters round the stored value for display
' with the base class's percent precision.
Imports System.ComponentModel

Public Class DisplayOptions
    Inherits DisplayOptionsBase
    Protected _NumberOfDecimalPlacesParametricUV As Int32 = 6
    Protected _UIncrementPercent As Decimal = 20D
    Protected _VIncrementPercent As Decimal = 20D

    ' Face Selection

    <DisplayNameResource("ParametricUV"), CategoryResource("NumberOfDecimalPlaces"), DefaultValue(6)> _
    Public Property NumberOfDecimalPlacesParametricUV As Int32
        Get
            Return _NumberOfDecimalPlacesParametricUV
        End Get
        Set(value As Int32)
            ' Negative values are ignored and zero is accepted; the stored value is independent of
            ' the active unit system.
            If value <> _NumberOfDecimalPlacesParametricUV AndAlso value >= 0 Then
                _NumberOfDecimalPlacesParametricUV = value
            End If
        End Set
    End Property

    <DisplayNameResource("PercentIncrementU"), CategoryResource("FaceSelection"), DefaultValue(20), RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Property UIncrementPercent As Decimal
        Get
            ' Decimal Math.Round uses banker's rounding, so with the default of 0 percent places a
            ' stored 12.5 reads back as 12 and 13.5 as 14.
            Return Math.Round(_UIncrementPercent, NumberOfDecimalPlacesForPercent)
        End Get
        Set(value As Decimal)
            ' Only values in the range (0, 100] are kept; for example, setting 0 or 150 leaves the
            ' previous percentage in place.
            If _UIncrementPercent <> value AndAlso value > 0D AndAlso value <= 100D Then
                _UIncrementPercent = value
            End If
        End Set
    End Property

    <DisplayNameResource("PercentIncrementV"), CategoryResource("FaceSelection"), DefaultValue(20), RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Property VIncrementPercent As Decimal
        Get
            Return Math.Round(_VIncrementPercent, NumberOfDecimalPlacesForPercent)
        End Get
        Set(value As Decimal)
            ' Applies the same (0, 100] rule as UIncrementPercent; the two percentages are stored
            ' and validated independently.
            If _VIncrementPercent <> value AndAlso value > 0D AndAlso value <= 100D Then
                _VIncrementPercent = value
            End If
        End Set
    End Property
End Class
