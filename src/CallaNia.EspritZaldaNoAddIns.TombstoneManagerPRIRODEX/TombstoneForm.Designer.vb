<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TombstoneForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TombstoneForm))
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ZShift = New System.Windows.Forms.TextBox
        Me.UpdateAllValues = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.NumberOfPartGroup = New System.Windows.Forms.GroupBox
        Me.NumberOfParts = New System.Windows.Forms.TextBox
        Me.CreateParts = New System.Windows.Forms.Button
        Me.TombstoneTreeView = New System.Windows.Forms.TreeView
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ShiftValueGroup = New System.Windows.Forms.GroupBox
        Me.Yshift = New System.Windows.Forms.TextBox
        Me.Xshift = New System.Windows.Forms.TextBox
        Me.TombstoneDefinitionGroup = New System.Windows.Forms.GroupBox
        Me.UpdateDefinition = New System.Windows.Forms.Button
        Me.anglebetweensides = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Numberofsides = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.OpenXMLButton = New System.Windows.Forms.ToolStripButton
        Me.SaveXMLButton = New System.Windows.Forms.ToolStripButton
        Me.UndoToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ResetTombstone = New System.Windows.Forms.ToolStripButton
        Me.FixtureGroup = New System.Windows.Forms.GroupBox
        Me.FixtureTree = New System.Windows.Forms.TreeView
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CheckAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UncheckAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.SecondaryWorkCoordinateGroup = New System.Windows.Forms.GroupBox
        Me.AdditionalWC = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.StandardWC = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel
        Me.NumberOfPartGroup.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ShiftValueGroup.SuspendLayout()
        Me.TombstoneDefinitionGroup.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.FixtureGroup.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.SecondaryWorkCoordinateGroup.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ZShift
        '
        resources.ApplyResources(Me.ZShift, "ZShift")
        Me.ZShift.Name = "ZShift"
        '
        'UpdateAllValues
        '
        resources.ApplyResources(Me.UpdateAllValues, "UpdateAllValues")
        Me.UpdateAllValues.Name = "UpdateAllValues"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'NumberOfPartGroup
        '
        resources.ApplyResources(Me.NumberOfPartGroup, "NumberOfPartGroup")
        Me.NumberOfPartGroup.BackColor = System.Drawing.SystemColors.Control
        Me.NumberOfPartGroup.Controls.Add(Me.TableLayoutPanel3)
        Me.NumberOfPartGroup.Name = "NumberOfPartGroup"
        Me.NumberOfPartGroup.TabStop = False
        '
        'NumberOfParts
        '
        resources.ApplyResources(Me.NumberOfParts, "NumberOfParts")
        Me.NumberOfParts.Name = "NumberOfParts"
        '
        'CreateParts
        '
        resources.ApplyResources(Me.CreateParts, "CreateParts")
        Me.CreateParts.Image = My.Resources.Resources.CreateParts
        Me.CreateParts.Name = "CreateParts"
        '
        'TombstoneTreeView
        '
        Me.TombstoneTreeView.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.TombstoneTreeView, "TombstoneTreeView")
        Me.TombstoneTreeView.HideSelection = False
        Me.TombstoneTreeView.ImageList = Me.ImageList1
        Me.TombstoneTreeView.Name = "TombstoneTreeView"
        Me.TableLayoutPanel1.SetRowSpan(Me.TombstoneTreeView, 6)
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteSelection})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'DeleteSelection
        '
        Me.DeleteSelection.Image = My.Resources.Resources.DeleteSelection
        Me.DeleteSelection.Name = "DeleteSelection"
        resources.ApplyResources(Me.DeleteSelection, "DeleteSelection")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Tombstone.png")
        Me.ImageList1.Images.SetKeyName(1, "Part.png")
        Me.ImageList1.Images.SetKeyName(2, "Clipping (PICT).ico")
        Me.ImageList1.Images.SetKeyName(3, "FixtureIcon.png")
        '
        'ShiftValueGroup
        '
        resources.ApplyResources(Me.ShiftValueGroup, "ShiftValueGroup")
        Me.ShiftValueGroup.BackColor = System.Drawing.SystemColors.Control
        Me.ShiftValueGroup.Controls.Add(Me.TableLayoutPanel4)
        Me.ShiftValueGroup.Name = "ShiftValueGroup"
        Me.ShiftValueGroup.TabStop = False
        '
        'Yshift
        '
        resources.ApplyResources(Me.Yshift, "Yshift")
        Me.Yshift.Name = "Yshift"
        '
        'Xshift
        '
        resources.ApplyResources(Me.Xshift, "Xshift")
        Me.Xshift.Name = "Xshift"
        '
        'TombstoneDefinitionGroup
        '
        resources.ApplyResources(Me.TombstoneDefinitionGroup, "TombstoneDefinitionGroup")
        Me.TombstoneDefinitionGroup.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel1.SetColumnSpan(Me.TombstoneDefinitionGroup, 2)
        Me.TombstoneDefinitionGroup.Controls.Add(Me.TableLayoutPanel2)
        Me.TombstoneDefinitionGroup.Name = "TombstoneDefinitionGroup"
        Me.TombstoneDefinitionGroup.TabStop = False
        '
        'UpdateDefinition
        '
        resources.ApplyResources(Me.UpdateDefinition, "UpdateDefinition")
        Me.UpdateDefinition.Name = "UpdateDefinition"
        '
        'anglebetweensides
        '
        resources.ApplyResources(Me.anglebetweensides, "anglebetweensides")
        Me.anglebetweensides.Name = "anglebetweensides"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Numberofsides
        '
        resources.ApplyResources(Me.Numberofsides, "Numberofsides")
        Me.Numberofsides.Name = "Numberofsides"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AllowItemReorder = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.ToolStrip1, 2)
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenXMLButton, Me.SaveXMLButton, Me.UndoToolStripButton, Me.ResetTombstone})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'OpenXMLButton
        '
        Me.OpenXMLButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenXMLButton.Image = My.Resources.Resources.OpenXMLButton
        resources.ApplyResources(Me.OpenXMLButton, "OpenXMLButton")
        Me.OpenXMLButton.Name = "OpenXMLButton"
        '
        'SaveXMLButton
        '
        Me.SaveXMLButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveXMLButton.Image = My.Resources.Resources.SaveXMLButton
        resources.ApplyResources(Me.SaveXMLButton, "SaveXMLButton")
        Me.SaveXMLButton.Name = "SaveXMLButton"
        '
        'UndoToolStripButton
        '
        Me.UndoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.UndoToolStripButton.Image = My.Resources.Resources.UndoToolStripButton
        resources.ApplyResources(Me.UndoToolStripButton, "UndoToolStripButton")
        Me.UndoToolStripButton.Name = "UndoToolStripButton"
        '
        'ResetTombstone
        '
        Me.ResetTombstone.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ResetTombstone.Image = My.Resources.Resources.ResetTombstone
        resources.ApplyResources(Me.ResetTombstone, "ResetTombstone")
        Me.ResetTombstone.Name = "ResetTombstone"
        '
        'FixtureGroup
        '
        Me.FixtureGroup.Controls.Add(Me.FixtureTree)
        resources.ApplyResources(Me.FixtureGroup, "FixtureGroup")
        Me.FixtureGroup.Name = "FixtureGroup"
        Me.FixtureGroup.TabStop = False
        '
        'FixtureTree
        '
        Me.FixtureTree.CheckBoxes = True
        Me.FixtureTree.ContextMenuStrip = Me.ContextMenuStrip2
        resources.ApplyResources(Me.FixtureTree, "FixtureTree")
        Me.FixtureTree.ImageList = Me.ImageList1
        Me.FixtureTree.Name = "FixtureTree"
        Me.FixtureTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {CType(resources.GetObject("FixtureTree.Nodes"), System.Windows.Forms.TreeNode)})
        Me.FixtureTree.ShowLines = False
        Me.FixtureTree.ShowPlusMinus = False
        Me.FixtureTree.ShowRootLines = False
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckAllToolStripMenuItem, Me.UncheckAllToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'CheckAllToolStripMenuItem
        '
        Me.CheckAllToolStripMenuItem.Image = My.Resources.Resources.CheckAllToolStripMenuItem
        Me.CheckAllToolStripMenuItem.Name = "CheckAllToolStripMenuItem"
        resources.ApplyResources(Me.CheckAllToolStripMenuItem, "CheckAllToolStripMenuItem")
        '
        'UncheckAllToolStripMenuItem
        '
        Me.UncheckAllToolStripMenuItem.Image = My.Resources.Resources.UncheckAllToolStripMenuItem
        Me.UncheckAllToolStripMenuItem.Name = "UncheckAllToolStripMenuItem"
        resources.ApplyResources(Me.UncheckAllToolStripMenuItem, "UncheckAllToolStripMenuItem")
        '
        'HelpProvider1
        '
        resources.ApplyResources(Me.HelpProvider1, "HelpProvider1")
        '
        'SecondaryWorkCoordinateGroup
        '
        resources.ApplyResources(Me.SecondaryWorkCoordinateGroup, "SecondaryWorkCoordinateGroup")
        Me.SecondaryWorkCoordinateGroup.BackColor = System.Drawing.SystemColors.Control
        Me.SecondaryWorkCoordinateGroup.Controls.Add(Me.TableLayoutPanel5)
        Me.SecondaryWorkCoordinateGroup.Name = "SecondaryWorkCoordinateGroup"
        Me.SecondaryWorkCoordinateGroup.TabStop = False
        '
        'AdditionalWC
        '
        resources.ApplyResources(Me.AdditionalWC, "AdditionalWC")
        Me.AdditionalWC.Name = "AdditionalWC"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'StandardWC
        '
        resources.ApplyResources(Me.StandardWC, "StandardWC")
        Me.StandardWC.Name = "StandardWC"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.ToolStrip1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TombstoneTreeView, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FixtureGroup, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.SecondaryWorkCoordinateGroup, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.UpdateAllValues, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.ShiftValueGroup, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.CreateParts, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.NumberOfPartGroup, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TombstoneDefinitionGroup, 0, 1)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.UpdateDefinition, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label5, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.anglebetweensides, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Numberofsides, 1, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'TableLayoutPanel3
        '
        resources.ApplyResources(Me.TableLayoutPanel3, "TableLayoutPanel3")
        Me.TableLayoutPanel3.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.NumberOfParts, 1, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        '
        'TableLayoutPanel4
        '
        resources.ApplyResources(Me.TableLayoutPanel4, "TableLayoutPanel4")
        Me.TableLayoutPanel4.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Label3, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.Label4, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.Xshift, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Yshift, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.ZShift, 1, 2)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        '
        'TableLayoutPanel5
        '
        resources.ApplyResources(Me.TableLayoutPanel5, "TableLayoutPanel5")
        Me.TableLayoutPanel5.Controls.Add(Me.Label7, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.StandardWC, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Label8, 2, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.AdditionalWC, 3, 0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        '
        'TombstoneForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.HelpProvider1.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.Name = "TombstoneForm"
        Me.HelpProvider1.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.NumberOfPartGroup.ResumeLayout(False)
        Me.NumberOfPartGroup.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ShiftValueGroup.ResumeLayout(False)
        Me.ShiftValueGroup.PerformLayout()
        Me.TombstoneDefinitionGroup.ResumeLayout(False)
        Me.TombstoneDefinitionGroup.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.FixtureGroup.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.SecondaryWorkCoordinateGroup.ResumeLayout(False)
        Me.SecondaryWorkCoordinateGroup.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ZShift As System.Windows.Forms.TextBox
    Friend WithEvents UpdateAllValues As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumberOfPartGroup As System.Windows.Forms.GroupBox
    Friend WithEvents NumberOfParts As System.Windows.Forms.TextBox
    Friend WithEvents CreateParts As System.Windows.Forms.Button
    Friend WithEvents TombstoneTreeView As System.Windows.Forms.TreeView
    Friend WithEvents ShiftValueGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Yshift As System.Windows.Forms.TextBox
    Friend WithEvents Xshift As System.Windows.Forms.TextBox
    Friend WithEvents TombstoneDefinitionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents OpenXMLButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveXMLButton As System.Windows.Forms.ToolStripButton
    Public WithEvents anglebetweensides As System.Windows.Forms.TextBox
    Public WithEvents Numberofsides As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents UndoToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents UpdateDefinition As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetTombstone As System.Windows.Forms.ToolStripButton
    Friend WithEvents FixtureGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FixtureTree As System.Windows.Forms.TreeView
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CheckAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UncheckAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents SecondaryWorkCoordinateGroup As System.Windows.Forms.GroupBox
    Friend WithEvents StandardWC As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents AdditionalWC As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
End Class
