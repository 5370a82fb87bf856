Imports System.IO
Imports CallaNia.EspritZaldaNoAddIns.TombstoneManagerPRIRODEX
Imports Xunit

Public Class TombstoneManagerTests

    <Fact>
    Public Sub ConnectAddsCommandsAndButtons_RestoredAfterAToolbarReset_EnabledWithADocument_RefusedWithoutLicence_RemovedOnDisconnect()
        ' Connected with no document open.
        Dim host As New Host("TombstoneManagerPRIRODEX.Connect")
        ' Two commands, in this order.
        Assert.Equal({"Tombstone Manager", "Undo Tombstone"}, host.App.AddIn.Commands.Select(Function(c) c.Name))
        Dim buttons As List(Of Esprit.ToolBarControl) = host.App.ToolBars.Item(23).Controls
        ' The toolbar's buttons point at the commands' ids, one for one and in the same order.
        Assert.Equal(host.App.AddIn.Commands.Select(Function(c) c.Id), buttons.Select(Function(b) b.Command))
        ' Every button's bitmap must exist on disk.
        Assert.All(buttons, Sub(b) Assert.True(File.Exists(b.SmallBitmap)))
        ' Without a document the command is disabled.
        Assert.False(host.Enabled("Tombstone Manager"))
        ' A toolbar reset empties the toolbar; the add-in puts its buttons back.
        host.App.ResetToolBar(host.App.ToolBars.Item(23))
        ' After the reset the same buttons are back, in the same order.
        Assert.Equal(host.App.AddIn.Commands.Select(Function(c) c.Id), host.App.ToolBars.Item(23).Controls.Select(Function(b) b.Command))

        host.App.OpenDocument(Host.Data("tombstone.xml"))
        Assert.True(host.Enabled("Tombstone Manager"))
        Assert.True(host.Enabled("Undo Tombstone"))
        host.Click("Tombstone Manager")
        ' The unlicensed click shows exactly one dialog, which the DialogWatcher in Host.Click
        ' records.
        Assert.Equal("[dialog] Tombstone Manager: This add-in is not licensed. /  / 93: Accessories - Tombstone Manager", host.Dialogs.Single())

        host.Dispose()
        ' Disconnecting removes both commands.
        Assert.Empty(host.App.AddIn.Commands)
    End Sub

End Class

''' <summary>
''' The Tombstone Manager's screens, opened from the add-in's own classes while it is connected
''' (its commands stay behind the licence check).
''' </summary>
Public Class TombstoneFormTests
    Implements IDisposable

    ''' <summary>
    ''' Fields initialise in order, so the host is connected with tombstone.xml open before the form
    ''' is built. xUnit creates a new instance for each test, so every test gets its own host and
    ''' form.
    ''' </summary>
    Private ReadOnly host As New Host("TombstoneManagerPRIRODEX.Connect", "tombstone.xml")
    Private ReadOnly form As TombstoneForm = Open()

    Private Function Open() As TombstoneForm
        Dim opened As New TombstoneForm()
        ' Show creates the form's controls, so Find and PerformClick can reach them.
        opened.Show()
        Return opened
    End Function

    Private Function Find(Of T As Control)(ByVal name As String) As T
        ' Searches nested controls too; Single requires exactly one match.
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Private Sub Click(ByVal name As String)
        Dim button As Button = Find(Of Button)(name)
        ' Any message box raised by the click is read into host.Dialogs and closed, so the test
        ' does not stall.
        Using New Runner.DialogWatcher(AddressOf host.Dialogs.Add)
            button.PerformClick()
        End Using
    End Sub

    Private Sub ToolClick(ByVal name As String)
        ' ToolStrip items are not in Controls, so they are looked up in the strip's Items by name.
        Find(Of ToolStrip)("ToolStrip1").Items(name).PerformClick()
    End Sub

    ''' <summary>Two sides 90 degrees apart, two parts per side, 100 apart in X, fixtures checked.</summary>
    Private Sub Define()
        form.Numberofsides.Text = "2"
        form.anglebetweensides.Text = "90"
        ' UpdateDefinition builds one tree node per side from the count and the angle.
        Click("UpdateDefinition")
        Dim tree As TreeView = Find(Of TreeView)("TombstoneTreeView")
        For Each side As TreeNode In tree.Nodes
            ' UpdateAllValues applies the fields to the selected node, so each side is selected
            ' before its part count and X shift are typed.
            tree.SelectedNode = side
            Find(Of TextBox)("NumberOfParts").Text = "2"
            Find(Of TextBox)("Xshift").Text = "100"
            Click("UpdateAllValues")
        Next
        For Each fixture As TreeNode In Find(Of TreeView)("FixtureTree").Nodes
            fixture.Checked = True
        Next
    End Sub

    <Fact>
    Public Sub CreateCopiesTheUsedWorkCoordinatesPerSideAndPart_AndUndoRemovesThem()
        Define()
        Click("CreateParts")
        Dim doc As Esprit.Document = host.App.Document
        ' A successful creation shows no dialog.
        Assert.Empty(host.Dialogs)

        ' Front and Top are used by operations, Spare is not; side 1 holds one part, side 2 two.
        Dim planes As List(Of Esprit.Plane) = doc.PlaneItems.Skip(1).ToList()
        Assert.Equal({"WC#1; copied Side#1; part#1", "WC#1; copied Side#2; part#1", "WC#1; copied Side#2; part#2",
                      "WC#2; copied Side#1; part#1", "WC#2; copied Side#2; part#1", "WC#2; copied Side#2; part#2"},
                     planes.Select(Function(p) p.Name))
        ' Front stands at X 10, Z 5: shifted by 100 in X, then turned 90 degrees about Y for side 2.
        Assert.Equal({110.0, 5.0}, {planes(0).X, planes(0).Z})
        ' For side 2 the 90-degree turn moves X 110 to Z 110 and Z 5 to X -5; part 2, shifted 100
        ' further, lands at Z 210. Rounding to 9 places absorbs floating-point error from the
        ' cosine of 90 degrees.
        Assert.Equal({-5.0, 110.0, 210.0}, {Math.Round(planes(1).X, 9), planes(1).Z, planes(2).Z})
        ' The turn maps U from (1,0,0) to (0,0,1) and W from (0,0,1) to (-1,0,0).
        Assert.Equal({0.0, 1.0, -1.0}, {Math.Round(planes(1).Ux, 9), planes(1).Uz, planes(1).Wx})

        ' The first three work coordinates are the originals Front, Top and Spare.
        Dim created As List(Of Esprit.WorkCoordinate) = doc.WorkCoordinateItems.Skip(3).ToList()
        ' The five copies take standard numbers 55 to 59; the sixth gets standard 0 with
        ' additional number 1.
        Assert.Equal({55, 56, 57, 58, 59, 0}, created.Select(Function(w) w.NumberStandard))
        Assert.Equal(1, created(5).NumberAdditional)
        Assert.Equal("Standard 55; Additional 0; (Side #1; Part #2)", created(0).Name)
        Dim copies As List(Of Esprit.Operation) = doc.OperationItems.Where(Function(o) o.Layer = "Tombstone Operations").ToList()
        Assert.Equal({"Face", "Face", "Face", "Drill", "Drill", "Drill"}, copies.Select(Function(o) o.Name))
        ' Each copied operation uses the matching created work coordinate, in order.
        Assert.Equal(created.Select(Function(w) w.Key), copies.Select(Function(o) o.WorkCoordinateKey))
        Assert.Equal(6, doc.SolidItems.Where(Function(s) s.Name.StartsWith("Vise (WC#")).Count())
        ' Creation leaves the Default layer active again.
        Assert.Equal("Default", doc.ActiveLayerName)

        ToolClick("UndoToolStripButton")
        ' Undo brings the layers, planes, work coordinates and operations back to the document's
        ' starting state.
        Assert.Equal({"Default"}, doc.LayerItems.Select(Function(l) l.Name))
        Assert.Equal({"XYZ"}, doc.PlaneItems.Select(Function(p) p.Name))
        Assert.Equal({"Front", "Top", "Spare"}, doc.WorkCoordinateItems.Select(Function(w) w.Name))
        Assert.Equal(3, doc.OperationItems.Count)
    End Sub

    ''' <summary>Gives the first part of side 2 the standard number typed.</summary>
    Private Sub SetStandardNumber(ByVal number As String)
        Dim tree As TreeView = Find(Of TreeView)("TombstoneTreeView")
        ' The first part node under side 2.
        tree.SelectedNode = tree.Nodes(1).Nodes(0)
        Find(Of TextBox)("StandardWC").Text = number
        Click("UpdateAllValues")
    End Sub

    <Fact>
    Public Sub AnErrorThatStopsCreationIsShown()
        Define()
        SetStandardNumber("G55")
        Click("CreateParts")
        ' A non-numeric number stops creation with a dialog that quotes the value.
        Assert.Contains("""G55""", host.Dialogs.Single())
    End Sub

    <Fact>
    Public Sub SetNumbersMixedWithAutomaticOnesStopCreation_WithTheLayerPutBack()
        Define()
        SetStandardNumber("55")
        Click("CreateParts")
        Assert.Contains("WORK COORDINATES NOT SET CORRECTLY", host.Dialogs.Single())
        ' No work coordinate is added; the three originals remain.
        Assert.Equal(3, host.App.Document.WorkCoordinateItems.Count)
        Assert.Equal("Default", host.App.Document.ActiveLayerName)
    End Sub

    <Fact>
    Public Sub TheTreeIsKeptAndReadBackWhenTheFormOpensAgain()
        Define()
        Click("CreateParts")
        form.Close()

        Dim again As TombstoneForm = Open()
        Dim tree As TreeView = CType(again.Controls.Find("TombstoneTreeView", True).Single(), TreeView)
        Assert.Equal({"Side 1 Degrees 0", "Side 2 Degrees 90"}, tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.Equal({"part #1", "part #2"}, tree.Nodes(1).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        ' Side 2's second part keeps its X shift of 100; its other four values are 0.
        Assert.Equal({"100", "0", "0", "0", "0"}, tree.Nodes(1).Nodes(1).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        ' Trim is needed because the reloaded angle text may carry surrounding spaces.
        Assert.Equal({"2", "90"}, {again.Numberofsides.Text, again.anglebetweensides.Text.Trim()})
        Assert.True(CType(again.Controls.Find("FixtureTree", True).Single(), TreeView).Nodes(0).Checked)
        ' The first side holds one part node less than its count.
        tree.SelectedNode = tree.Nodes(0)
        Assert.Equal("2", again.Controls.Find("NumberOfParts", True).Single().Text)
        again.Close()
    End Sub

    <Fact>
    Public Sub AnEmptyOrNonNumericSideCountIsRefused()
        ' Each of an empty count, a word and zero leaves the tree empty and Create disabled.
        For Each sides As String In {"", "four", "0"}
            form.Numberofsides.Text = sides
            form.anglebetweensides.Text = "90"
            Click("UpdateDefinition")
            Assert.Empty(Find(Of TreeView)("TombstoneTreeView").Nodes)
            Assert.False(Find(Of Button)("CreateParts").Enabled)
        Next
    End Sub

    <Fact>
    Public Sub OptionsDialogShowsAGridPerSide_WithinTheDialog_AndRefusesAnEmptyCount()
        Using dialog As New OptionsDialog()
            dialog.Show()
            Dim update As Button = CType(dialog.Controls.Find("UpdateDefinition", True).Single(), Button)
            dialog.Numberofsides.Text = ""
            update.PerformClick()
            ' An empty count adds no grid.
            Assert.Empty(dialog.Controls.OfType(Of PropertyGrid)())
            dialog.Numberofsides.Text = "3"
            update.PerformClick()
            Dim grids As IEnumerable(Of PropertyGrid) = dialog.Controls.OfType(Of PropertyGrid)()
            ' Three sides give one grid per side, numbered 1 to 3 in order.
            Assert.Equal({1, 2, 3}, grids.Select(Function(g) CType(g.SelectedObject, SidePropertyGrid).Side))
            ' Each grid must lie fully inside the dialog's client area.
            Assert.All(grids, Sub(g) Assert.True(dialog.ClientRectangle.Contains(g.Bounds)))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before the add-in disconnects.
        form.Dispose()
        host.Dispose()
    End Sub

End Class
