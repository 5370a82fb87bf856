Partial Public Class OptionsDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Numberofsides As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents anglebetweensides As System.Windows.Forms.TextBox
    Friend WithEvents UpdateDefinition As System.Windows.Forms.Button
    Friend WithEvents TombstoneDefinitionGroup As System.Windows.Forms.GroupBox

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsDialog))
        Me.TombstoneDefinitionGroup = New System.Windows.Forms.GroupBox()
        Me.UpdateDefinition = New System.Windows.Forms.Button()
        Me.anglebetweensides = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Numberofsides = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TombstoneDefinitionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TombstoneDefinitionGroup
        '
        resources.ApplyResources(Me.TombstoneDefinitionGroup, "TombstoneDefinitionGroup")
        Me.TombstoneDefinitionGroup.BackColor = System.Drawing.SystemColors.Control
        Me.TombstoneDefinitionGroup.Controls.Add(Me.UpdateDefinition)
        Me.TombstoneDefinitionGroup.Controls.Add(Me.anglebetweensides)
        Me.TombstoneDefinitionGroup.Controls.Add(Me.Label6)
        Me.TombstoneDefinitionGroup.Controls.Add(Me.Numberofsides)
        Me.TombstoneDefinitionGroup.Controls.Add(Me.Label5)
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
        'OptionsDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TombstoneDefinitionGroup)
        Me.Name = "OptionsDialog"
        Me.TombstoneDefinitionGroup.ResumeLayout(False)
        Me.TombstoneDefinitionGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
