''' <summary>Comparisons of doubles within a tolerance.</summary>
Public NotInheritable Class CommonMath

    Private Sub New()
    End Sub

    Public Shared Function IsEqual(ByVal a As Double, ByVal b As Double, ByVal tolerance As Double) As Boolean
        Return Math.Abs(a - b) <= tolerance
    End Function

    ''' <summary>True when a exceeds b by more than the tolerance.</summary>
    Public Shared Function IsGreater(ByVal a As Double, ByVal b As Double, ByVal tolerance As Double) As Boolean
        Return a > b + tolerance
    End Function

End Class
