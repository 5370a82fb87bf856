Imports Esprit.TechPageGUI

Namespace EspritAnnex

    ''' <summary>Adds an add-in's groups and fields to the technology page.</summary>
    Public NotInheritable Class TechPageUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Creates the group, appends it to techInfo and returns it, so the caller can add
        ''' subgroups. Keys are not checked for duplicates.
        ''' </summary>
        Public Shared Function AddGroup(ByVal techInfo As TechInfo, ByVal key As String, ByVal caption As String) As Group
            Dim added As New Group With {.Key = key, .Caption = caption}
            techInfo.Groups.Add(added)
            Return added
        End Function

        ''' <summary>
        ''' Appends to the given group and returns the subgroup to receive fields.
        ''' </summary>
        Public Shared Function AddSubGroup(ByVal group As Group, ByVal key As String, ByVal caption As String) As SubGroup
            Dim added As New SubGroup With {.Key = key, .Caption = caption}
            group.SubGroups.Add(added)
            Return added
        End Function

        ''' <summary>
        ''' AddEnum, AddInteger and AddText differ only in the kind they pass to AddField.
        ''' </summary>
        Public Shared Sub AddEnum(ByVal subGroup As SubGroup, ByVal name As String, ByVal clCode As Integer)
            AddField(subGroup, EspritConstants.espTechnologyCodeType.espTechnologyEnumeration, name, clCode)
        End Sub

        Public Shared Sub AddInteger(ByVal subGroup As SubGroup, ByVal name As String, ByVal clCode As Integer)
            AddField(subGroup, EspritConstants.espTechnologyCodeType.espTechnologyInteger, name, clCode)
        End Sub

        Public Shared Sub AddText(ByVal subGroup As SubGroup, ByVal name As String, ByVal clCode As Integer)
            AddField(subGroup, EspritConstants.espTechnologyCodeType.espTechnologyText, name, clCode)
        End Sub

        ''' <summary>
        ''' Each field binds a name to a CL code with the kind of value the page shows for it.
        ''' Fields are appended in call order, and there is no duplicate check.
        ''' </summary>
        Private Shared Sub AddField(ByVal subGroup As SubGroup, ByVal kind As EspritConstants.espTechnologyCodeType, ByVal name As String, ByVal clCode As Integer)
            subGroup.Fields.Add(New Field With {.Kind = kind, .Name = name, .ClCode = clCode})
        End Sub

    End Class

End Namespace
