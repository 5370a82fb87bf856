Namespace EspritAnnex

    Public NotInheritable Class ComGeometryUtilities

        Private Sub New()
        End Sub

        ''' <summary>Whether an axis turns about a line parallel to Z.</summary>
        Public Shared Function IsParallelToZ(ByVal axis As Esprit.CustomMachineAxis) As Boolean
            Return Math.Abs(axis.Ux) <= SystemToleranceProvider.SystemTolerance AndAlso Math.Abs(axis.Uy) <= SystemToleranceProvider.SystemTolerance AndAlso Math.Abs(axis.Uz) > SystemToleranceProvider.SystemTolerance
        End Function

    End Class

End Namespace
