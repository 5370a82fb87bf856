Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>Records an add-in in the registry, where the host finds the add-ins it loads.</summary>
Public NotInheritable Class AddInRegistrationUtilities

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so it is only used through
    ''' its shared method.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub RegisterEspritAddIn(ByVal addInType As Type, ByVal friendlyName As String, ByVal description As String, ByVal loadBehavior As Integer)
        ' The ProgId attribute is optional; when the type has none, progId is Nothing and the key
        ' falls back to the type's full name.
        Dim progId As ProgIdAttribute = CType(Attribute.GetCustomAttribute(addInType, GetType(ProgIdAttribute)), ProgIdAttribute)
        Dim keyName As String = "Software\" & GetType(Esprit.Application).Namespace & "\AddIns\" & If(progId?.Value, addInType.FullName)
        ' CreateSubKey opens the key if it already exists, so registering again overwrites the
        ' three values.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(keyName)
            key.SetValue("FriendlyName", friendlyName)
            key.SetValue("Description", description)
            key.SetValue("LoadBehavior", loadBehavior)
        End Using
    End Sub

End Class
