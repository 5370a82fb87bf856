Imports System.Xml
Imports MS.VB.Utils.XMLUtilities
Imports Xunit

Public Class XMLUtilitiesTests

    ''' <summary>
    ''' Each test gets a fresh document, so writes and deletes cannot leak between tests. The Axis
    ''' element carries one attribute for each type the readers convert: string, integer, double and
    ''' boolean.
    ''' </summary>
    Private Shared Function Load() As XmlDocument
        Dim doc As New XmlDocument()
        doc.LoadXml("<Machine><Axis name=""C"" count=""2"" limit=""12.5"" rotary=""true"">Spindle</Axis></Machine>")
        Return doc
    End Function

    <Fact>
    Public Sub ReadsTextAndTypedAttributes()
        Dim doc As XmlDocument = Load()
        Dim node As XmlNode = Nothing
        ' GetSingleNode returns the node through its ByRef argument, and the later GetAttribute
        ' calls read from that node.
        XMLReadUtilities.GetSingleNode(doc, "/Machine/Axis", node)
        Dim text As String = Nothing, name As String = Nothing
        Dim count As Integer, limit As Double, rotary As Boolean
        XMLReadUtilities.GetInnerText(doc, "/Machine/Axis", text)
        XMLReadUtilities.GetAttribute(node, "name", name)
        XMLReadUtilities.GetAttribute(node, "count", count)
        XMLReadUtilities.GetAttribute(node, "limit", limit)
        XMLReadUtilities.GetAttribute(node, "rotary", rotary)
        Assert.Equal({"Spindle", "C"}, {text, name})
        Assert.Equal(2, count)
        Assert.Equal(12.5, limit)
        Assert.True(rotary)
    End Sub

    <Fact>
    Public Sub WritesAttributesAndText_AndDeleteNodeRemovesIt()
        Dim doc As XmlDocument = Load()
        Dim node As XmlNode = doc.SelectSingleNode("/Machine/Axis")
        ' The expected "1.234568" shows the double is written rounded to six decimal places, while
        ' the integer 3 is written as "3".
        XMLWriteUtilities.SetAttribute(doc, node, "limit", 1.23456789)
        XMLWriteUtilities.SetAttribute(doc, node, "count", 3)
        Dim element As XmlElement = CType(node, XmlElement)
        XMLWriteUtilities.SetInnerText(element, "Turret")
        Assert.Equal({"3", "1.234568", "Turret"}, {node.Attributes("count").Value, node.Attributes("limit").Value, node.InnerText})

        XMLWriteUtilities.DeleteNode(doc, "/Machine/Axis")
        Assert.Null(doc.SelectSingleNode("/Machine/Axis"))
        ' DeleteNode detaches the element from its parent, so the reference held from before has
        ' no ParentNode afterwards.
        Assert.Null(node.ParentNode)
    End Sub

    <Fact>
    Public Sub MissingNodeRaisesUnlessErrorsAreDisabled()
        Dim doc As XmlDocument = Load()
        Dim node As XmlNode = doc.DocumentElement
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() XMLReadUtilities.GetSingleNode(doc, "/Machine/Turret", node))
        Assert.StartsWith("Failed to get /Machine/Turret", ex.Message)

        ' node is reset to a non-null value so that the Null assertion proves the call cleared it.
        node = doc.DocumentElement
        ' Passing True suppresses the exception, and node is set to Nothing instead.
        XMLReadUtilities.GetSingleNode(doc, "/Machine/Turret", node, True)
        Assert.Null(node)
    End Sub

End Class
