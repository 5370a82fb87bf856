Namespace EspritAnnex

    ''' <summary>
    ''' Builds fresh COM geometry values and tests machine axes against the shared system tolerance.
    ''' </summary>
    Public NotInheritable Class ComGeometryUtilities

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ComOrigin As EspritGeometry.ComPoint
            Get
                ' A new point is returned on every get, so a caller can change it without
                ' affecting other callers.
                Return New EspritGeometry.ComPoint()
            End Get
        End Property

        Public Shared ReadOnly Property ComZVector As EspritGeometry.ComVector
            Get
                ' Only Z is set; every read gives a separate vector.
                Return New EspritGeometry.ComVector With {.Z = 1}
            End Get
        End Property

        ''' <summary>Whether an axis turns about a line parallel to Z.</summary>
        Public Shared Function IsParallelToZ(ByVal axis As Esprit.CustomMachineAxis) As Boolean
            ' Both directions along Z count. For example, (0.00005, 0, -1) is true, but (0, 0, 0)
            ' is false because Uz must exceed the tolerance.
            Return Math.Abs(axis.Ux) <= SystemToleranceProvider.SystemTolerance AndAlso Math.Abs(axis.Uy) <= SystemToleranceProvider.SystemTolerance AndAlso Math.Abs(axis.Uz) > SystemToleranceProvider.SystemTolerance
        End Function

    End Class

End Namespace
