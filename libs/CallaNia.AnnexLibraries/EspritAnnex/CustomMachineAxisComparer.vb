Namespace EspritAnnex

    ''' <summary>Axes are the same axis when their labels are, in any case.</summary>
    Public Class CustomMachineAxisComparer
        Implements IEqualityComparer(Of Esprit.CustomMachineAxis)

        ''' <summary>
        ''' Comparison is ordinal and ignores case, so "X" equals "x". Two Nothing labels are equal.
        ''' Neither x nor y may be Nothing.
        ''' </summary>
        Public Overloads Function Equals(ByVal x As Esprit.CustomMachineAxis, ByVal y As Esprit.CustomMachineAxis) As Boolean Implements IEqualityComparer(Of Esprit.CustomMachineAxis).Equals
            Return String.Equals(x.Label, y.Label, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overloads Function GetHashCode(ByVal axis As Esprit.CustomMachineAxis) As Integer Implements IEqualityComparer(Of Esprit.CustomMachineAxis).GetHashCode
            ' A Nothing label hashes like "", which keeps the hash consistent with Equals.
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(If(axis.Label, ""))
        End Function

    End Class

End Namespace
