Imports MS.ESP.Templates
Imports Xunit

Public Class ToolBarManagerTests

    ''' <summary>
    ''' A command with fixed tip and help texts and a bitmap name that the test never supplies.
    ''' </summary>
    Private Class ButtonCommand
        Implements ICommand
        Public Sub New(ByVal name As String, ByVal id As Integer)
            Me.Name = name
            CommandID = id
        End Sub
        Public ReadOnly Property Name As String Implements ICommand.Name
        Public ReadOnly Property CommandID As Integer Implements ICommand.CommandID
        Public ReadOnly Property ScreenTip As String = "tip" Implements ICommand.ScreenTip
        Public ReadOnly Property HelpString As String = "help" Implements ICommand.HelpString
        Public ReadOnly Property SmallBitmapFileName As String = "missing.bmp" Implements ICommand.SmallBitmapFileName
        Public ReadOnly Property LargeBitmapFileName As String = "missing.bmp" Implements ICommand.LargeBitmapFileName
    End Class

    <Fact>
    Public Sub BuildsItsToolbar_AndItsToolbarsEntryShowsAndHidesIt_ButNotDuringASimulation()
        ' A bare application with no add-in connected; the document provides the simulation used
        ' at the end.
        Dim app As New Esprit.Application()
        app.OpenDocument(Host.Data("tombstone.xml"))
        ' Both commands are registered under one cookie, and the ids AddCommand returns go into
        ' the ButtonCommands.
        Dim cookie As Integer = app.AddIn.GetCookie()
        Dim first As ICommand = New ButtonCommand("First", app.AddIn.AddCommand(cookie, 0, "First"))
        Dim second As ICommand = New ButtonCommand("Second", app.AddIn.AddCommand(cookie, 1, "Second"))

        Dim manager As New ToolBarManager(app, app.AddIn, "Templates")
        manager.Add(first)
        ' Nothing adds a separator, which shows up as the middle control with no caption.
        manager.Add(Nothing)
        manager.Add(second)

        Dim bar As Esprit.ToolBar = app.ToolBars.Item("Templates")
        Assert.Equal({"First", Nothing, "Second"}, bar.Controls.Select(Function(c) c.Caption))
        Assert.Equal(EspritConstants.espToolBarControl.espToolBarSeparator, bar.Controls(1).Type)
        Assert.Equal(first.CommandID, bar.Controls(0).Command)
        Dim toolbarsMenu As EspritMenus.Menu = app.Menus.Item(3).Item(1).SubMenu
        ' The toolbars menu holds a separator and two command entries.
        Assert.Equal({"espMenuSeparator", "espMenuCommand", "espMenuCommand"}, toolbarsMenu.Items.Select(Function(i) i.Type.ToString()))
        Dim entry As EspritMenus.MenuItem = toolbarsMenu.Item(2)
        ' The entry's command is looked up among all commands by its id.
        Dim toggle As EspritCommands.Command = app.AddIn.Commands.Single(Function(c) c.Id = entry.Command)
        Assert.Equal("Templates", entry.Caption)

        app.AddIn.Click(toggle)
        Assert.False(bar.Visible)
        Assert.False(entry.Check)
        ' Clicking a command of another cookie leaves the toolbar hidden.
        app.AddIn.Click(app.AddIn.Commands(0)) ' another cookie's command
        Assert.False(bar.Visible)
        app.AddIn.Click(toggle)
        Assert.True(bar.Visible)
        Assert.True(entry.Check)

        ' A click while the simulation runs leaves the toolbar as it is.
        AddHandler app.Document.Simulation.OnSimulationStart, Sub() app.AddIn.Click(toggle)
        app.Document.Simulation.Run()
        ' The bar stays visible, so the click was ignored.
        Assert.True(bar.Visible)
    End Sub

End Class
