' Stand-in for the host: custom properties, named values and named groups of them.
Imports System.Globalization
Imports System.Xml.Serialization

Namespace EspritProperties

    Public Enum espPropertyType
        espPropertyTypeString = 0
        espPropertyTypeInt32 = 1
        espPropertyTypeDouble = 2
        espPropertyTypeBoolean = 3
    End Enum

    Public Class CustomProperty
        <XmlAttribute> Public Property Name As String
        <XmlAttribute> Public Property Type As espPropertyType
        <XmlAttribute("Value")> Public Property Text As String

        ''' <summary>The value as its type; a new value keeps the property's type.</summary>
        <XmlIgnore> Public Property Value As Object
            Get
                Select Case Type
                    Case espPropertyType.espPropertyTypeInt32 : Return Integer.Parse(Text, CultureInfo.InvariantCulture)
                    Case espPropertyType.espPropertyTypeDouble : Return Double.Parse(Text, CultureInfo.InvariantCulture)
                    Case espPropertyType.espPropertyTypeBoolean : Return Boolean.Parse(Text)
                    Case Else : Return Text
                End Select
            End Get
            Set(ByVal value As Object)
                Text = Convert.ToString(value, CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class

    ''' <summary>A named group of custom properties and groups.</summary>
    Public Class CustomProperties
        Inherits CustomProperty
        <XmlElement("CustomProperty", GetType(CustomProperty)), XmlElement("CustomProperties", GetType(CustomProperties))>
        Public Property Items As New List(Of CustomProperty)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>The property or group of that name; a missing name throws.</summary>
        Public Function Item(ByVal Name As String) As CustomProperty
            Dim found As CustomProperty = Items.Find(Function(p) p.Name = Name)
            If found Is Nothing Then Throw New ArgumentException("No custom property " & Name)
            Return found
        End Function

        Public Function Add(ByVal Name As String, ByVal Type As espPropertyType, ByVal Value As Object) As CustomProperty
            Dim added As New CustomProperty With {.Name = Name, .Type = Type, .Value = Value}
            Items.Add(added)
            Return added
        End Function

        Public Function AddGroup(ByVal Name As String) As CustomProperties
            Dim added As New CustomProperties With {.Name = Name}
            Items.Add(added)
            Return added
        End Function
    End Class

End Namespace
