Imports System.IO
Imports Xunit

Public Class TombstoneManagerTests

    <Fact>
    Public Sub ConnectAddsCommandsAndButtons_EnabledWithADocument_RefusedWithoutLicence_RemovedOnDisconnect()
        Dim host As New Host("TombstoneManagerPRIRODEX.Connect")
        Assert.Equal({"Tombstone Manager", "Undo Tombstone"}, host.App.AddIn.Commands.Select(Function(c) c.Name))
        Dim buttons As List(Of Esprit.ToolBarControl) = host.App.ToolBars.Item(23).Controls
        Assert.Equal(host.App.AddIn.Commands.Select(Function(c) c.Id), buttons.Select(Function(b) b.CommandID))
        Assert.All(buttons, Sub(b) Assert.True(File.Exists(b.SmallBitmap)))
        Assert.False(host.Enabled("Tombstone Manager"))

        host.App.OpenDocument(Host.Data("tombstone.xml"))
        Assert.True(host.Enabled("Tombstone Manager"))
        Assert.True(host.Enabled("Undo Tombstone"))
        host.Click("Tombstone Manager")
        Assert.Equal("[dialog] Tombstone Manager: This add-in is not licensed. /  / 93: Accessories - Tombstone Manager", host.Dialogs.Single())

        host.Dispose()
        Assert.Empty(host.App.AddIn.Commands)
    End Sub

End Class
