' Holds fifty caption strings for custom settings as an ordered, serializable data contract: forty
' numbered CustomSetting slots and ten CustomSettingStr slots, each with a resource-keyed display
' name. Callers can read captions directly from the properties, read all of them at once through
' CaptionDictionary keyed by property name, or write one by name through TrySetCaption, which
' finds the property by late binding. CaptionDictionary is built once from the values present at
' its first read and then reused, so captions set after that read do not reach it. A localizable
' subclass adds a serialized language value and makes TrySetCaption public.
Imports System.Runtime.Serialization
Imports System.ComponentModel
''' <summary>
''' Fixes the XML namespace for serialized captions. Each member below has an explicit Order from 0
''' to 49, which sets the element sequence, so renumbering would change the order that existing
''' serialized data follows.
''' </summary>
<DataContract([Namespace]:="http://www.callania.com/xmlns")> _
Public Class CustomSettingCaptionsForCustomCycle
    Implements ICustomSettingCaptions


    ''' <summary>
    ''' All fifty caption properties follow this pattern: each starts as String.Empty, is serialized
    ''' at its own Order and takes its display name from the resource key given to
    ''' DisplayNameResource, always with the same False argument.
    ''' </summary>
    <DataMember(Order:=0)> _
    <DisplayNameResource("CustomSetting1", False)> _
    Public Property CustomSetting1 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting1
    <DataMember(Order:=1)> _
    <DisplayNameResource("CustomSetting2", False)> _
    Public Property CustomSetting2 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting2
    <DataMember(Order:=2)> _
    <DisplayNameResource("CustomSetting3", False)> _
Public Property CustomSetting3 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting3
    <DataMember(Order:=3)> _
    <DisplayNameResource("CustomSetting4", False)> _
Public Property CustomSetting4 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting4
    <DataMember(Order:=4)> _
    <DisplayNameResource("CustomSetting5", False)> _
Public Property CustomSetting5 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting5
    <DataMember(Order:=5)> _
    <DisplayNameResource("CustomSetting6", False)> _
Public Property CustomSetting6 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting6
    <DataMember(Order:=6)> _
    <DisplayNameResource("CustomSetting7", False)> _
Public Property CustomSetting7 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting7
    <DataMember(Order:=7)> _
    <DisplayNameResource("CustomSetting8", False)> _
Public Property CustomSetting8 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting8
    <DataMember(Order:=8)> _
    <DisplayNameResource("CustomSetting9", False)> _
Public Property CustomSetting9 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting9
    <DataMember(Order:=9)> _
    <DisplayNameResource("CustomSetting10", False)> _
Public Property CustomSetting10 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting10
    <DataMember(Order:=10)> _
    <DisplayNameResource("CustomSetting11", False)> _
Public Property CustomSetting11 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting11
    <DataMember(Order:=11)> _
    <DisplayNameResource("CustomSetting12", False)> _
Public Property CustomSetting12 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting12
    <DataMember(Order:=12)> _
    <DisplayNameResource("CustomSetting13", False)> _
Public Property CustomSetting13 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting13
    <DataMember(Order:=13)> _
    <DisplayNameResource("CustomSetting14", False)> _
Public Property CustomSetting14 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting14
    <DataMember(Order:=14)> _
    <DisplayNameResource("CustomSetting15", False)> _
Public Property CustomSetting15 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting15
    <DataMember(Order:=15)> _
    <DisplayNameResource("CustomSetting16", False)> _
Public Property CustomSetting16 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting16
    <DataMember(Order:=16)> _
    <DisplayNameResource("CustomSetting17", False)> _
Public Property CustomSetting17 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting17
    <DataMember(Order:=17)> _
    <DisplayNameResource("CustomSetting18", False)> _
Public Property CustomSetting18 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting18
    <DataMember(Order:=18)> _
    <DisplayNameResource("CustomSetting19", False)> _
Public Property CustomSetting19 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting19
    <DataMember(Order:=19)> _
    <DisplayNameResource("CustomSetting20", False)> _
Public Property CustomSetting20 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting20
    <DataMember(Order:=20)> _
    <DisplayNameResource("CustomSetting21", False)> _
Public Property CustomSetting21 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting21
    <DataMember(Order:=21)> _
    <DisplayNameResource("CustomSetting22", False)> _
Public Property CustomSetting22 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting22
    <DataMember(Order:=22)> _
    <DisplayNameResource("CustomSetting23", False)> _
Public Property CustomSetting23 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting23
    <DataMember(Order:=23)> _
    <DisplayNameResource("CustomSetting24", False)> _
Public Property CustomSetting24 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting24
    <DataMember(Order:=24)> _
    <DisplayNameResource("CustomSetting25", False)> _
Public Property CustomSetting25 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting25
    <DataMember(Order:=25)> _
    <DisplayNameResource("CustomSetting26", False)> _
Public Property CustomSetting26 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting26
    <DataMember(Order:=26)> _
    <DisplayNameResource("CustomSetting27", False)> _
Public Property CustomSetting27 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting27
    <DataMember(Order:=27)> _
    <DisplayNameResource("CustomSetting28", False)> _
Public Property CustomSetting28 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting28
    <DataMember(Order:=28)> _
    <DisplayNameResource("CustomSetting29", False)> _
Public Property CustomSetting29 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting29
    <DataMember(Order:=29)> _
    <DisplayNameResource("CustomSetting30", False)> _
Public Property CustomSetting30 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting30
    <DataMember(Order:=30)> _
    <DisplayNameResource("CustomSetting31", False)> _
Public Property CustomSetting31 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting31
    <DataMember(Order:=31)> _
    <DisplayNameResource("CustomSetting32", False)> _
Public Property CustomSetting32 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting32
    <DataMember(Order:=32)> _
    <DisplayNameResource("CustomSetting33", False)> _
Public Property CustomSetting33 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting33
    <DataMember(Order:=33)> _
    <DisplayNameResource("CustomSetting34", False)> _
Public Property CustomSetting34 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting34
    <DataMember(Order:=34)> _
    <DisplayNameResource("CustomSetting35", False)> _
Public Property CustomSetting35 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting35
    <DataMember(Order:=35)> _
    <DisplayNameResource("CustomSetting36", False)> _
Public Property CustomSetting36 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting36
    <DataMember(Order:=36)> _
    <DisplayNameResource("CustomSetting37", False)> _
Public Property CustomSetting37 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting37
    <DataMember(Order:=37)> _
    <DisplayNameResource("CustomSetting38", False)> _
Public Property CustomSetting38 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting38
    <DataMember(Order:=38)> _
    <DisplayNameResource("CustomSetting39", False)> _
Public Property CustomSetting39 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting39
    <DataMember(Order:=39)> _
    <DisplayNameResource("CustomSetting40", False)> _
Public Property CustomSetting40 As String = String.Empty Implements ICustomSettingCaptions.CustomSetting40
    ''' <summary>
    ''' From here on, the ten string-setting captions use the resource keys CustomString1 to
    ''' CustomString10, which differ from their property names CustomSettingStr1 to
    ''' CustomSettingStr10. CaptionDictionary and TrySetCaption both use the property names, not
    ''' these keys.
    ''' </summary>
    <DataMember(Order:=40)> _
    <DisplayNameResource("CustomString1", False)> _
Public Property CustomSettingStr1 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr1
    <DataMember(Order:=41)> _
    <DisplayNameResource("CustomString2", False)> _
Public Property CustomSettingStr2 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr2
    <DataMember(Order:=42)> _
    <DisplayNameResource("CustomString3", False)> _
Public Property CustomSettingStr3 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr3
    <DataMember(Order:=43)> _
    <DisplayNameResource("CustomString4", False)> _
Public Property CustomSettingStr4 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr4
    <DataMember(Order:=44)> _
    <DisplayNameResource("CustomString5", False)> _
Public Property CustomSettingStr5 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr5
    <DataMember(Order:=45)> _
    <DisplayNameResource("CustomString6", False)> _
Public Property CustomSettingStr6 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr6
    <DataMember(Order:=46)> _
    <DisplayNameResource("CustomString7", False)> _
Public Property CustomSettingStr7 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr7
    <DataMember(Order:=47)> _
    <DisplayNameResource("CustomString8", False)> _
Public Property CustomSettingStr8 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr8
    <DataMember(Order:=48)> _
    <DisplayNameResource("CustomString9", False)> _
Public Property CustomSettingStr9 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr9
    <DataMember(Order:=49)> _
    <DisplayNameResource("CustomString10", False)> _
Public Property CustomSettingStr10 As String = String.Empty Implements ICustomSettingCaptions.CustomSettingStr10

    ''' <summary>
    ''' Cache behind CaptionDictionary. It is not a DataMember, so it is never serialized and starts
    ''' as Nothing after deserialization, and the next read rebuilds it from the deserialized
    ''' values.
    ''' </summary>
    Private _CaptionDictionary As Dictionary(Of String, String)
    ''' <summary>
    ''' Browsable(False) keeps this derived view out of property grids, which would otherwise list
    ''' it beside the caption properties it repeats.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property CaptionDictionary As Dictionary(Of String, String) Implements ICustomSettingCaptions.CaptionDictionary
        Get
            ' The dictionary is filled only on the first read, and later reads return that same
            ' instance, so values stored afterwards through the properties or TrySetCaption do not
            ' appear in it. For example, if it is read and CustomSetting3 is then set to "Feed",
            ' the CustomSetting3 entry keeps its earlier value.
            If _CaptionDictionary Is Nothing Then
                _CaptionDictionary = New Dictionary(Of String, String)
                ' Keys are the exact property names, matching the names TrySetCaption accepts, and
                ' lookups with the default comparer are case-sensitive. All fifty keys are
                ' distinct, so no Add here can fail on a duplicate.
                _CaptionDictionary.Add("CustomSetting1", CustomSetting1)
                _CaptionDictionary.Add("CustomSetting2", CustomSetting2)
                _CaptionDictionary.Add("CustomSetting3", CustomSetting3)
                _CaptionDictionary.Add("CustomSetting4", CustomSetting4)
                _CaptionDictionary.Add("CustomSetting5", CustomSetting5)
                _CaptionDictionary.Add("CustomSetting6", CustomSetting6)
                _CaptionDictionary.Add("CustomSetting7", CustomSetting7)
                _CaptionDictionary.Add("CustomSetting8", CustomSetting8)
                _CaptionDictionary.Add("CustomSetting9", CustomSetting9)
                _CaptionDictionary.Add("CustomSetting10", CustomSetting10)
                _CaptionDictionary.Add("CustomSetting11", CustomSetting11)
                _CaptionDictionary.Add("CustomSetting12", CustomSetting12)
                _CaptionDictionary.Add("CustomSetting13", CustomSetting13)
                _CaptionDictionary.Add("CustomSetting14", CustomSetting14)
                _CaptionDictionary.Add("CustomSetting15", CustomSetting15)
                _CaptionDictionary.Add("CustomSetting16", CustomSetting16)
                _CaptionDictionary.Add("CustomSetting17", CustomSetting17)
                _CaptionDictionary.Add("CustomSetting18", CustomSetting18)
                _CaptionDictionary.Add("CustomSetting19", CustomSetting19)
                _CaptionDictionary.Add("CustomSetting20", CustomSetting20)
                _CaptionDictionary.Add("CustomSetting21", CustomSetting21)
                _CaptionDictionary.Add("CustomSetting22", CustomSetting22)
                _CaptionDictionary.Add("CustomSetting23", CustomSetting23)
                _CaptionDictionary.Add("CustomSetting24", CustomSetting24)
                _CaptionDictionary.Add("CustomSetting25", CustomSetting25)
                _CaptionDictionary.Add("CustomSetting26", CustomSetting26)
                _CaptionDictionary.Add("CustomSetting27", CustomSetting27)
                _CaptionDictionary.Add("CustomSetting28", CustomSetting28)
                _CaptionDictionary.Add("CustomSetting29", CustomSetting29)
                _CaptionDictionary.Add("CustomSetting30", CustomSetting30)
                _CaptionDictionary.Add("CustomSetting31", CustomSetting31)
                _CaptionDictionary.Add("CustomSetting32", CustomSetting32)
                _CaptionDictionary.Add("CustomSetting33", CustomSetting33)
                _CaptionDictionary.Add("CustomSetting34", CustomSetting34)
                _CaptionDictionary.Add("CustomSetting35", CustomSetting35)
                _CaptionDictionary.Add("CustomSetting36", CustomSetting36)
                _CaptionDictionary.Add("CustomSetting37", CustomSetting37)
                _CaptionDictionary.Add("CustomSetting38", CustomSetting38)
                _CaptionDictionary.Add("CustomSetting39", CustomSetting39)
                _CaptionDictionary.Add("CustomSetting40", CustomSetting40)
                ' String-setting entries are keyed CustomSettingStr1 to CustomSettingStr10, so a
                ' lookup with a resource key such as CustomString1 finds nothing.
                _CaptionDictionary.Add("CustomSettingStr1", CustomSettingStr1)
                _CaptionDictionary.Add("CustomSettingStr2", CustomSettingStr2)
                _CaptionDictionary.Add("CustomSettingStr3", CustomSettingStr3)
                _CaptionDictionary.Add("CustomSettingStr4", CustomSettingStr4)
                _CaptionDictionary.Add("CustomSettingStr5", CustomSettingStr5)
                _CaptionDictionary.Add("CustomSettingStr6", CustomSettingStr6)
                _CaptionDictionary.Add("CustomSettingStr7", CustomSettingStr7)
                _CaptionDictionary.Add("CustomSettingStr8", CustomSettingStr8)
                _CaptionDictionary.Add("CustomSettingStr9", CustomSettingStr9)
                _CaptionDictionary.Add("CustomSettingStr10", CustomSettingStr10)
            End If
            Return _CaptionDictionary
        End Get
    End Property
    ''' <summary>
    ''' Stores one caption by property name through late binding, then reports success by reading
    ''' the property back and comparing it with the input. Because the method is Protected, outside
    ''' callers reach it only through the ICustomSettingCaptions interface or through the public
    ''' wrapper in the localizable subclass.
    ''' </summary>
    Protected Function TrySetCaption(propertyName As String, captionText As String) As Boolean Implements ICustomSettingCaptions.TrySetCaption
        ' The prefix test is case-sensitive. It admits CustomSetting1 to CustomSetting40 and
        ' CustomSettingStr1 to CustomSettingStr10 and rejects other members such as
        ' CaptionDictionary. A Nothing propertyName throws here, outside the Try, rather than
        ' returning False.
        If Not propertyName.StartsWith("CustomSetting") Then
            Return False
        End If
        Try
            ' A name that passes the prefix test but matches no property, such as CustomSetting41,
            ' makes CallByName throw, and the Catch turns that into False.
            CallByName(Me, propertyName, CallType.Let, captionText)
            ' Reading the value back confirms that the store took effect. With captionText Nothing
            ' the result is still True, because Visual Basic string equality treats Nothing like
            ' an empty string.
            Return CStr(CallByName(Me, propertyName, CallType.Get)) = captionText
        Catch ex As Exception
            ' Any failure in the late-bound calls ends here, so callers get only False and never
            ' see the exception.
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Carries the same fifty captions and dictionary as the base class, tagged with a language value
''' that is serialized alongside them.
''' </summary>
<DataContract([Namespace]:="http://www.callania.com/xmlns")> _
Public Class CustomSettingCaptionsForCustomCycleLocalizable
    Inherits CustomSettingCaptionsForCustomCycle
    Implements ICustomSettingCaptionsLocalizable

    ''' <summary>
    ''' Serialized under the name Language but not required, so data without it deserializes with
    ''' the enum's default value. The field is Protected and only a constructor assigns it, which
    ''' keeps it read-only to outside callers.
    ''' </summary>
    <DataMember(IsRequired:=False, Name:="Language")> _
    Protected _Language As EspritConstants.espLanguage
    <Browsable(False)> _
    Public ReadOnly Property Language As EspritConstants.espLanguage Implements ICustomSettingCaptionsLocalizable.Language
        Get
            Return _Language
        End Get
    End Property

    ''' <summary>
    ''' Leaves the language at the enum's default value. DataContractSerializer does not depend on
    ''' this constructor, because it creates instances without running constructors.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets the language once. The property has no setter, so a different language requires a new
    ''' instance.
    ''' </summary>
    Public Sub New(language As EspritConstants.espLanguage)
        _Language = language
    End Sub

    ''' <summary>
    ''' Shadows rather than overrides: it exposes the base class's Protected method under
    ''' ICustomSettingCaptionsLocalizable and passes each call straight through, so both interface
    ''' routes run the same base logic.
    ''' </summary>
    Public Shadows Function TrySetCaption(propertyName As String, captionText As String) As Boolean Implements ICustomSettingCaptionsLocalizable.TrySetCaption
        Return MyBase.TrySetCaption(propertyName, captionText)
    End Function

End Class
