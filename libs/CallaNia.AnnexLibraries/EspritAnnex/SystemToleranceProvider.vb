Namespace EspritAnnex

    ''' <summary>
    ''' One tolerance for comparing lengths across the annex utilities.
    ''' </summary>
    Public NotInheritable Class SystemToleranceProvider

        ''' <summary>Lengths closer than this are the same length.</summary>
        Public Const SystemTolerance As Double = 0.0001

        Private Sub New()
        End Sub

        Public Shared Function EqualWithinTolerance(ByVal a As Double, ByVal b As Double) As Boolean
            ' The bound is inclusive: 1.0 and 1.0001 are equal, while 1.0 and 1.0002 are not.
            Return Math.Abs(a - b) <= SystemTolerance
        End Function

    End Class

End Namespace
