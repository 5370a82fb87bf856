' Stand-in for the host: the technology of operations, its CL codes (parameters), and the
' technology page that the host shows when a technology is edited.
Imports System.Xml.Serialization

Namespace EspritTechnology

    Public Enum espTechnologyType
        espTechLatheContour = 0
        espTechLatheDrill = 1
        espTechLathePark = 2
        espLatheBarFeed = 3
        espLatheRelativeManipulation = 4
        espLatheFeedCycle = 5
        espLatheProbeControl = 6
        espTechLatheCustomCycle = 7
        espTechLatheTurningTransition = 8
        espLathePunching = 9
        espLatheOutputProgram = 10
        espLatheGarrot = 11
        espTechMillContour = 20
        espTechMillDrill = 21
        espTechMillWrap = 22
        espTechMillCustomCycle = 23
        espTechMillMoldRoughing = 24
        espMill_MillTurn = 25
    End Enum

    ''' <summary>A technology; For Each walks its CL codes.</summary>
    Public Interface ITechnology
        Function GetEnumerator() As IEnumerator(Of Parameter)
        ReadOnly Property TechnologyType As espTechnologyType
        Function HasClCode(ByVal ClCode As Integer) As Boolean
        Function AddClCode(ByVal ClCode As Integer, ByVal Type As EspritConstants.espTechnologyCodeType, ByVal Name As String) As Parameter
        Sub RemoveClCode(ByVal ClCode As Object)
        Function Item(ByVal ClCode As String) As Parameter
    End Interface

    ''' <summary>One CL code of a technology; the ones an add-in adds are UserAdded.</summary>
    Public Class Parameter
        <XmlAttribute> Public Property ClCode As Integer
        <XmlAttribute> Public Property Name As String
        <XmlAttribute> Public Property Caption As String
        <XmlAttribute> Public Property TechnologyCodeType As EspritConstants.espTechnologyCodeType
        <XmlAttribute> Public Property UserAdded As Boolean
        <XmlAttribute> Public Property Hidden As Boolean
        <XmlAttribute("Value")> Public Property Text As String

        <XmlIgnore> Public Property Value As Object
            Get
                Return Text
            End Get
            Set(ByVal value As Object)
                Text = If(TypeOf value Is [Enum], CStr(CInt(value)), Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property
    End Class

    Public Class Technology
        Implements ITechnology
        <XmlAttribute> Public Property TechnologyType As espTechnologyType Implements ITechnology.TechnologyType
        <XmlElement("Parameter")> Public Property Parameters As New List(Of Parameter)

        Public Function HasClCode(ByVal ClCode As Integer) As Boolean Implements ITechnology.HasClCode
            Return Parameters.Exists(Function(p) p.ClCode = ClCode)
        End Function

        Public Function AddClCode(ByVal ClCode As Integer, ByVal Type As EspritConstants.espTechnologyCodeType, ByVal Name As String) As Parameter Implements ITechnology.AddClCode
            If HasClCode(ClCode) Then Throw New ArgumentException("CL code " & ClCode & " exists")
            Dim added As New Parameter With {.ClCode = ClCode, .TechnologyCodeType = Type, .Name = Name, .Caption = Name, .UserAdded = True}
            Parameters.Add(added)
            Return added
        End Function

        ''' <summary>Removes a code given as a number or as its text.</summary>
        Public Sub RemoveClCode(ByVal ClCode As Object) Implements ITechnology.RemoveClCode
            Parameters.Remove(Item(CStr(ClCode)))
        End Sub

        Public Function Parameter(ByVal ClCode As String) As Parameter
            Return Item(ClCode)
        End Function

        Public Function Item(ByVal ClCode As String) As Parameter Implements ITechnology.Item
            Dim found As Parameter = Parameters.Find(Function(p) CStr(p.ClCode) = ClCode)
            If found Is Nothing Then Throw New ArgumentException("No CL code " & ClCode)
            Return found
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Parameter) Implements ITechnology.GetEnumerator
            Return Parameters.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A drilling technology; the host's drilling technologies are of their own type.</summary>
    Public Class ITechDrill
        Inherits Technology
    End Class

    ''' <summary>A bar feed, which moves the bar with the spindles synchronized or not.</summary>
    Public Class TechLatheBarfeed
        Inherits Technology
        <XmlAttribute> Public Property BarFeedType As EspritConstants.espBarfeedType
    End Class

    Public Class Tool
        <XmlAttribute> Public Property ToolID As String
        <XmlAttribute> Public Property ToolType As EspritConstants.espToolType
    End Class

    ''' <summary>The technology page: it tells the add-ins which technology is edited, and lets them add to its page.</summary>
    Public Class TechnologyUtility
        Public Event OnTechnologyEdit(ByVal Technology As Object)
        Public Event OnCustomizeGui(ByVal Technology As Object, ByVal TechPageGuiInfo As Object)

        ''' <summary>What the host does when the user opens a technology's page.</summary>
        Public Function Edit(ByVal Technology As Technology) As Esprit.TechPageGUI.TechInfo
            Dim page As New Esprit.TechPageGUI.TechInfo()
            RaiseEvent OnTechnologyEdit(Technology)
            RaiseEvent OnCustomizeGui(Technology, page)
            Return page
        End Function
    End Class

End Namespace

Namespace Esprit.TechPageGUI

    ''' <summary>The technology page: groups of subgroups of fields, each showing a CL code.</summary>
    Public Class TechInfo
        Public ReadOnly Property Groups As New List(Of Group)
    End Class

    Public Class Group
        Public Property Key As String
        Public Property Caption As String
        Public ReadOnly Property SubGroups As New List(Of SubGroup)
    End Class

    Public Class SubGroup
        Public Property Key As String
        Public Property Caption As String
        Public ReadOnly Property Fields As New List(Of Field)
    End Class

    Public Class Field
        Public Property Kind As EspritConstants.espTechnologyCodeType
        Public Property Name As String
        Public Property ClCode As Integer
    End Class

End Namespace
