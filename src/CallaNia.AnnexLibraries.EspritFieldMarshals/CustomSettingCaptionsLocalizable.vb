' Stores custom-setting captions grouped by technology type, both in a plain scheme and in a
' per-language scheme. Each scheme passes a shared pool of all technology types to its base
' manager. After deserialization it restores that pool and picks as default the first group that
' lists no technology types. Localizable groups keep captions in a dictionary keyed by language.
' Before serialization that dictionary is flattened into the Captions list, keeping only languages
' with a non-blank caption, and after deserialization the list is turned back into the dictionary.
' The custom-cycle variants create custom-cycle captions objects instead.
Imports EspritConstants
Imports CallaNia.AnnexLibraries.Serialization
Imports CallaNia.AnnexLibraries.TechAnnex
Imports System
Imports System.Linq
Imports System.Runtime.Serialization

''' <summary>
''' The KnownType entries let the data-contract serializer recognise the concrete group classes
''' stored behind the ICustomSettingCaptionsGroup type parameter.
''' </summary>
<KnownType(GetType(CustomSettingCaptionsGroup)), KnownType(GetType(CustomSettingCaptionsGroupForCustomCycle))>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class CustomSettingCaptionsScheme
    Inherits TechnologyTypeGroupManager(Of ICustomSettingCaptionsGroup)

    ''' <summary>
    ''' Built once per class by the shared constructor from every technology-type descriptor, and
    ''' handed to each instance both at construction and after deserialization.
    ''' </summary>
    Private Shared defaultAvailablePool As List(Of espTechnologyType)
    Shared Sub New()
        defaultAvailablePool = TechnologyTypeDescriptorUtilities.GetTechnologyTypes(TechnologyTypeDescriptorUtilities.TechnologyTypeDescriptors(TechnologyTypeDescriptorFilter.All))
    End Sub
    Public Sub New()
        MyBase.New(defaultAvailablePool)
    End Sub

    ''' <summary>
    ''' A plain type test: True only for custom-cycle groups, and False for other groups and for
    ''' Nothing.
    ''' </summary>
    Public Shared Function IsForCustomCycle(ByVal groupCaptions As ICustomSettingCaptionsGroup) As Boolean
        Return TypeOf (groupCaptions) Is CustomSettingCaptionsGroupForCustomCycle
    End Function

    ''' <summary>
    ''' Not set by the constructor; only OnDeserialized assigns it, and only when some group has no
    ''' technology types.
    ''' </summary>
    Public DefaultGroupName As String = Nothing

    <OnDeserialized()>
    Protected Sub OnDeserialized(ByVal streamingContext As StreamingContext)
        ' Assigned before the base handler runs, so the pool is in place while that handler works.
        MyBase.AvailableTechnologyTypesPool = defaultAvailablePool

        MyBase.OnDeserialized(streamingContext)

        ' Takes the first group in the dictionary's enumeration order whose TechnologyTypes is
        ' empty. If several groups qualify only that first one counts, and if none qualify
        ' DefaultGroupName keeps its previous value.
        Dim defaultGroup = Groups.Values.FirstOrDefault(Function(group) Not group.TechnologyTypes.Any)
        If defaultGroup IsNot Nothing Then
            DefaultGroupName = defaultGroup.Name
        End If
    End Sub
End Class

''' <summary>
''' Mirrors CustomSettingCaptionsScheme for localizable groups; the known types cover the
''' localizable group classes and the espLanguage values they serialize.
''' </summary>
<KnownType(GetType(CustomSettingCaptionsGroupForCustomCycleLocalizable)), KnownType(GetType(CustomSettingCaptionsGroupLocalizable)), KnownType(GetType(espLanguage))>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class CustomSettingCaptionsSchemeLocalizable
    Inherits TechnologyTypeGroupManager(Of ICustomSettingCaptionsGroupLocalizable)

    Private Shared defaultAvailablePool As List(Of espTechnologyType)
    Shared Sub New()
        defaultAvailablePool = TechnologyTypeDescriptorUtilities.GetTechnologyTypes(TechnologyTypeDescriptorUtilities.TechnologyTypeDescriptors(TechnologyTypeDescriptorFilter.All))
    End Sub
    Public Sub New()
        MyBase.New(defaultAvailablePool)
    End Sub

    Public Shared Function IsForCustomCycle(ByVal groupCaptions As ICustomSettingCaptionsGroupLocalizable) As Boolean
        Return TypeOf (groupCaptions) Is CustomSettingCaptionsGroupForCustomCycleLocalizable
    End Function

    Public DefaultGroupName As String = Nothing

    <OnDeserialized()>
    Protected Sub OnDeserialized(ByVal streamingContext As StreamingContext)
        MyBase.AvailableTechnologyTypesPool = defaultAvailablePool

        MyBase.OnDeserialized(streamingContext)

        Dim defaultGroup = Groups.Values.FirstOrDefault(Function(group) Not group.TechnologyTypes.Any)
        If defaultGroup IsNot Nothing Then
            DefaultGroupName = defaultGroup.Name
        End If
    End Sub
End Class

<KnownType(GetType(CustomSettingCaptionsForCustomCycle))>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class CustomSettingCaptionsGroupForCustomCycle
    Inherits CustomSettingCaptionsGroup

    ''' <summary>
    ''' The base constructor runs first, and then whatever it left in Captions is replaced with a
    ''' custom-cycle captions object.
    ''' </summary>
    Public Sub New(ByVal technologyTypeGroup As Tech.Components.ITechnologyTypeGroup, ByVal hideCustomSettingsWithEmptyCaption As Boolean)
        MyBase.New(technologyTypeGroup, hideCustomSettingsWithEmptyCaption)

        Captions = New CustomSettingCaptionsForCustomCycle()
    End Sub

    <DataMember()> Public Overrides Property Captions As ICustomSettingCaptions
End Class

<KnownType(GetType(CustomSettingCaptionsForCustomCycleLocalizable)), KnownType(GetType(espLanguage))>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class CustomSettingCaptionsGroupForCustomCycleLocalizable
    Inherits CustomSettingCaptionsGroupLocalizable

    Public Sub New(ByVal technologyTypeGroup As Tech.Components.ITechnologyTypeGroup, ByVal hideCustomSettingsWithEmptyCaption As Boolean)
        MyBase.New(technologyTypeGroup, hideCustomSettingsWithEmptyCaption)
    End Sub

    ''' <summary>
    ''' Get-or-add by language: an existing entry is returned as is, otherwise a custom-cycle
    ''' captions object is created, stored and returned. Repeated calls for one language therefore
    ''' give the same object.
    ''' </summary>
    Public Overrides Function AddCaptions(ByVal language As espLanguage) As ICustomSettingCaptionsLocalizable
        Dim leafDictionaryEntry As ICustomSettingCaptionsLocalizable = Nothing
        If Not Me._LocalizedCaptions.TryGetValue(language, leafDictionaryEntry) Then
            leafDictionaryEntry = New CustomSettingCaptionsForCustomCycleLocalizable(language)
            Me._LocalizedCaptions.Add(language, leafDictionaryEntry)
        End If
        Return leafDictionaryEntry
    End Function
End Class

<KnownType(GetType(CustomSettingCaptionsLocalizable)), KnownType(GetType(espLanguage))>
<DataContract(Namespace:="http://www.callania.com/xmlns")>
Public Class CustomSettingCaptionsGroupLocalizable
    Inherits Tech.Components.TechnologyTypeGroup
    Implements ICustomSettingCaptionsGroupLocalizable

    ''' <summary>
    ''' Backs the Captions member of ICustomSettingCaptionsGroup through a private explicit
    ''' implementation; it carries no DataMember, so it is not written out.
    ''' </summary>
    Private _CaptionsLegacy As ICustomSettingCaptions
    ''' <summary>
    ''' Serialized form of _LocalizedCaptions: OnSerializing fills it and OnDeserialized reads it
    ''' back, and it is not kept in step at other times.
    ''' </summary>
    <DataMember()> Protected Captions As List(Of ICustomSettingCaptionsLocalizable)

    Private Property CaptionsLegacy As ICustomSettingCaptions Implements ICustomSettingCaptionsGroup.Captions
        Get
            Return _CaptionsLegacy
        End Get
        Set(value As ICustomSettingCaptions)
            _CaptionsLegacy = value
        End Set
    End Property

    ' Hides custom cycles if the name is not CustomSettingCaptions
    <DataMember()> Public Property HideCustomSettingsWithEmptyCaption As Boolean Implements ICustomSettingCaptionsGroup.HideCustomSettingsWithEmptyCaption

    ''' <summary>
    ''' Language-keyed store filled through AddCaptions. OnDeserialized replaces it with a new
    ''' dictionary, so references taken earlier stop reflecting the group's state.
    ''' </summary>
    Protected _LocalizedCaptions As New Dictionary(Of espLanguage, ICustomSettingCaptionsLocalizable)
    Public ReadOnly Property LocalizedCaptions As Dictionary(Of espLanguage, ICustomSettingCaptionsLocalizable)
        Get
            Return _LocalizedCaptions
        End Get
    End Property

    Public Sub New(ByVal technologyTypeGroup As Tech.Components.ITechnologyTypeGroup, ByVal hideCustomSettingsWithEmptyCaption As Boolean)
        Me.Name = technologyTypeGroup.Name
        Me.HideCustomSettingsWithEmptyCaption = hideCustomSettingsWithEmptyCaption
        Me.TechnologyTypes = technologyTypeGroup.TechnologyTypes
    End Sub

    Public Overridable Function AddCaptions(ByVal language As EspritConstants.espLanguage) As ICustomSettingCaptionsLocalizable
        Dim leafDictionaryEntry As ICustomSettingCaptionsLocalizable = Nothing
        If Not Me._LocalizedCaptions.TryGetValue(language, leafDictionaryEntry) Then
            leafDictionaryEntry = New CustomSettingCaptionsLocalizable(language)
            Me._LocalizedCaptions.Add(language, leafDictionaryEntry)
        End If
        Return leafDictionaryEntry
    End Function

    <OnSerializing()>
    Protected Sub OnSerializing(ByVal streamingContext As StreamingContext)
        ' Only include languages that have captions in them (In.MultiLanguage can't handle empty strings when encrypting!!!)
        Me.Captions = Me._LocalizedCaptions.Values.Where(
            Function(captions)
                ' For example, a language whose captions are all empty or whitespace, such as ""
                ' and " ", is dropped, so it is absent from the dictionary after the next load.
                Return captions.CaptionDictionary.Values.Any(Function(caption) Not String.IsNullOrWhiteSpace(caption))
            End Function).ToList()
    End Sub
    <OnDeserialized()>
    Protected Sub OnDeserialized(ByVal streamingContext As StreamingContext)
        ' Keys come from each item's Language; two entries with the same language make
        ' ToDictionary throw ArgumentException.
        Me._LocalizedCaptions = Me.Captions.ToDictionary(Of espLanguage)(Function(item) item.Language)
    End Sub
End Class
