' Turns a technology type group into one that also carries serializable custom setting captions
' and a flag for hiding settings whose caption is empty.
Imports System.Runtime.Serialization
<DataContract([Namespace]:="http://www.callania.com/xmlns")> _
<KnownType(GetType(CustomSettingCaptions))> _
Public Class CustomSettingCaptionsGroup
    Inherits TechnologyTypeGroup
    Implements ICustomSettingCaptionsGroup


    ''' <summary>
    ''' Takes the name and technology types from the given group, so a Nothing group fails on the
    ''' first line. Captions keeps its new default instance.
    ''' </summary>
    Public Sub New(technologyTypeGroup As ITechnologyTypeGroup, hideCustomSettingsWithEmptyCaption As Boolean)
        Me.Name = technologyTypeGroup.Name
        Me.HideCustomSettingsWithEmptyCaption = hideCustomSettingsWithEmptyCaption
        TechnologyTypes = technologyTypeGroup.TechnologyTypes
    End Sub

    <DataMember()> _
    Public Overridable Property Captions As ICustomSettingCaptions = New CustomSettingCaptions Implements ICustomSettingCaptionsGroup.Captions

    <DataMember()>
    Public Property HideCustomSettingsWithEmptyCaption As Boolean Implements ICustomSettingCaptionsGroup.HideCustomSettingsWithEmptyCaption

End Class
