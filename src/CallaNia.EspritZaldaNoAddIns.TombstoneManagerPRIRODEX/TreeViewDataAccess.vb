Imports System.Xml

''' <summary>
''' Keeps a TreeView in an XML file: every node with its text, image indexes and check state,
''' nested as in the tree. Loading replaces the tree's nodes; Tags are not kept.
''' </summary>
Friend NotInheritable Class TreeViewDataAccess

    Private Sub New()
    End Sub

    Friend Shared Sub SaveTreeViewData(ByVal treeView As TreeView, ByVal fileName As String)
        Dim document As New XmlDocument()
        SaveNodes(CType(document.AppendChild(document.CreateElement("TreeView")), XmlElement), treeView.Nodes)
        document.Save(fileName)
    End Sub

    Friend Shared Sub LoadTreeViewData(ByVal treeView As TreeView, ByVal fileName As String)
        Dim document As New XmlDocument()
        document.Load(fileName)
        ' The file is loaded before the tree is cleared, so a file that fails to load throws and
        ' leaves the existing nodes in place.
        treeView.Nodes.Clear()
        LoadNodes(document.DocumentElement, treeView.Nodes)
    End Sub

    Private Shared Sub SaveNodes(ByVal parent As XmlElement, ByVal nodes As TreeNodeCollection)
        For Each node As TreeNode In nodes
            Dim element As XmlElement = parent.OwnerDocument.CreateElement("Node")
            element.SetAttribute("Text", node.Text)
            ' XmlConvert writes culture-independent text, for example "true" or "-1", which
            ' LoadNodes reads back with the matching XmlConvert parsers.
            element.SetAttribute("ImageIndex", XmlConvert.ToString(node.ImageIndex))
            element.SetAttribute("SelectedImageIndex", XmlConvert.ToString(node.SelectedImageIndex))
            element.SetAttribute("Checked", XmlConvert.ToString(node.Checked))
            parent.AppendChild(element)
            ' Children are written inside their parent's element, so nesting in the XML mirrors
            ' the tree depth.
            SaveNodes(element, node.Nodes)
        Next
    End Sub

    Private Shared Sub LoadNodes(ByVal parent As XmlElement, ByVal nodes As TreeNodeCollection)
        ' The relative "Node" path selects only direct child elements, so each recursion level
        ' rebuilds exactly one tree level.
        For Each element As XmlElement In parent.SelectNodes("Node")
            Dim node As New TreeNode(element.GetAttribute("Text"),
                                     XmlConvert.ToInt32(element.GetAttribute("ImageIndex")),
                                     XmlConvert.ToInt32(element.GetAttribute("SelectedImageIndex")))
            node.Checked = XmlConvert.ToBoolean(element.GetAttribute("Checked"))
            nodes.Add(node)
            ' The node is added before its children are loaded into its own Nodes collection.
            LoadNodes(element, node.Nodes)
        Next
    End Sub

End Class
