Imports EspritProperties

Namespace EspritAnnex

    ''' <summary>
    ''' Finds, adds and reads custom properties and groups of them by name. The Boolean and
    ''' trailing arguments of the Add functions are the host's display options, which this
    ''' library passes on to no one.
    ''' </summary>
    Public NotInheritable Class CustomPropertyUtilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' group comes back as Nothing when no item has the name or when that item is not a group.
        ''' </summary>
        Public Shared Function HasCustomProperties(ByVal properties As CustomProperties, ByVal name As String, Optional ByRef group As CustomProperties = Nothing) As Boolean
            ' TryCast turns a plain property with this name into "not found".
            group = TryCast(Find(properties, name), CustomProperties)
            Return group IsNot Nothing
        End Function

        Public Shared Function AddCustomProperties(ByVal properties As CustomProperties, ByVal name As String, ByVal isReadOnly As Boolean, ByVal isVisible As Boolean, ByVal caption As String, ByVal description As String) As CustomProperties
            ' There is no lookup first, so an existing group with this name is not checked for
            ' here.
            Return properties.AddGroup(name)
        End Function

        Public Shared Function HasCustomString(ByVal properties As CustomProperties, ByVal name As String, ByRef customProperty As CustomProperty) As Boolean
            ' Returns True only for a property that is not a group and whose type is string.
            Return Has(properties, name, espPropertyType.espPropertyTypeString, customProperty)
        End Function

        Public Shared Function AddCustomString(ByVal properties As CustomProperties, ByVal name As String, ByVal value As String, ByVal isReadOnly As Boolean, ByVal isVisible As Boolean, ByVal caption As String, ByVal description As String) As CustomProperty
            Return properties.Add(name, espPropertyType.espPropertyTypeString, value)
        End Function

        ''' <summary>
        ''' Returns True only for a property that is not a group and whose type is Int32.
        ''' </summary>
        Public Shared Function HasCustomInt32(ByVal properties As CustomProperties, ByVal name As String, ByRef customProperty As CustomProperty) As Boolean
            Return Has(properties, name, espPropertyType.espPropertyTypeInt32, customProperty)
        End Function

        Public Shared Function HasCustomInt32(ByVal properties As CustomProperties, ByVal name As String, ByRef value As Integer, ByVal defaultValue As Integer?) As Boolean
            Dim customProperty As CustomProperty = Nothing
            ' value is set before the lookup, so it holds the default even when the function
            ' returns False. For example, a missing property with defaultValue Nothing gives value
            ' 0, and with defaultValue 5 gives value 5.
            value = defaultValue.GetValueOrDefault()
            If Not HasCustomInt32(properties, name, customProperty) Then Return False
            ' The property's Value is converted with CInt, and only after Has confirmed the Int32
            ' type.
            value = CInt(customProperty.Value)
            Return True
        End Function

        Public Shared Function AddCustomInt32(ByVal properties As CustomProperties, ByVal name As String, ByVal value As Integer, ByVal isReadOnly As Boolean, ByVal isVisible As Boolean, ByVal caption As String, ByVal description As String) As CustomProperty
            Return properties.Add(name, espPropertyType.espPropertyTypeInt32, value)
        End Function

        Public Shared Function GetCustomStringValue(ByVal properties As CustomProperties, ByVal name As String, ByVal defaultValue As String) As String
            Dim customProperty As CustomProperty = Nothing
            ' The default is returned when the property is missing, is a group, or is not a
            ' string.
            Return If(HasCustomString(properties, name, customProperty), CStr(customProperty.Value), defaultValue)
        End Function

        ''' <summary>
        ''' customProperty is always reset to Nothing unless the found item passes all three checks,
        ''' so a False result never leaves a half-matched property behind.
        ''' </summary>
        Private Shared Function Has(ByVal properties As CustomProperties, ByVal name As String, ByVal type As espPropertyType, ByRef customProperty As CustomProperty) As Boolean
            customProperty = Find(properties, name)
            ' A group found under the name is rejected before its Type is compared.
            If customProperty Is Nothing OrElse TypeOf customProperty Is CustomProperties OrElse customProperty.Type <> type Then
                customProperty = Nothing
            End If
            Return customProperty IsNot Nothing
        End Function

        Private Shared Function Find(ByVal properties As CustomProperties, ByVal name As String) As CustomProperty
            ' A Nothing collection counts as "not found", so the Has and Get functions answer
            ' False or their default instead of failing.
            If properties Is Nothing Then Return Nothing
            Return properties.Items.Find(Function(p) p.Name = name)
        End Function

    End Class

End Namespace
