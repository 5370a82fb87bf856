Namespace EspritAnnex

    ''' <summary>The host's CL codes that add-ins read or write in technologies.</summary>
    Public NotInheritable Class CLCodes

        Private Sub New()
        End Sub

        Public Enum CL As Integer
            TechToolDescription = 101
            SpindleToolId = 102
            RightBlockToolId = 103
            Dwell = 130
            DrillAtToolChange = 140
            FEED_UNIT_PER_MIN = 191
            FEED_UNIT_PER_REV = 192
            FEED_UNIT = 193
            LENOFF_REG = 527
            JawSpindleId = 4030
        End Enum

    End Class

End Namespace
