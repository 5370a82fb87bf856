Imports EspritTechnology

Namespace EspritAnnex

    ''' <summary>What kind of machining a technology is, by its technology type.</summary>
    Public NotInheritable Class TechnologyUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Every type ordered below espTechMillContour counts as lathe, so this test depends on the
        ''' numeric order of espTechnologyType.
        ''' </summary>
        Public Shared Function IsLathe(ByVal technology As ITechnology) As Boolean
            Return technology.TechnologyType < espTechnologyType.espTechMillContour
        End Function

        Public Shared Function IsMillOrMillMold(ByVal technology As ITechnology) As Boolean
            ' The range is inclusive at both ends, from espTechMillContour to
            ' espTechMillMoldRoughing.
            Return technology.TechnologyType >= espTechnologyType.espTechMillContour AndAlso technology.TechnologyType <= espTechnologyType.espTechMillMoldRoughing
        End Function

        ''' <summary>Mill, mill-mold and mill-turn technologies.</summary>
        Public Shared Function IsMilling(ByVal technology As ITechnology) As Boolean
            ' Because this is the exact complement of IsLathe, it is also True for mill-turn and
            ' for any type ordered above the mill-mold range.
            Return Not IsLathe(technology)
        End Function

        Public Shared Function IsMillTurn(ByVal technology As ITechnology) As Boolean
            ' An exact match against the single mill-turn type.
            Return technology.TechnologyType = espTechnologyType.espMill_MillTurn
        End Function

        Public Shared Function IsPark(ByVal technology As ITechnology) As Boolean
            Return technology.TechnologyType = espTechnologyType.espTechLathePark
        End Function

        Public Shared Function IsCustomCycle(ByVal technology As ITechnology) As Boolean
            ' Both the lathe and the mill custom-cycle types count.
            Return technology.TechnologyType = espTechnologyType.espTechLatheCustomCycle OrElse technology.TechnologyType = espTechnologyType.espTechMillCustomCycle
        End Function

        Public Shared Function IsTurningTransition(ByVal technology As ITechnology) As Boolean
            ' Exact match on the lathe turning-transition type.
            Return technology.TechnologyType = espTechnologyType.espTechLatheTurningTransition
        End Function

        Public Shared Function IsWrap(ByVal technology As ITechnology) As Boolean
            ' Exact match on the mill wrap type.
            Return technology.TechnologyType = espTechnologyType.espTechMillWrap
        End Function

    End Class

End Namespace
