' Builds an Esprit toolbar named by _Name and a menu command that shows or hides it.
' InitializeToolBar finds or creates the toolbar and empties it, and Add then fills it with
' buttons from ICommand objects or with separators. InitializeToolBarMenu registers a command with
' the add-in and places a matching item in the submenu holding toolbar entries. The add-in's
' OnCommand and OnCommandUI events, filtered by _Cookie, toggle visibility and report the check
' state, except while simulationActive is set. OnCommand writes the check through
' _ToolBarMenuItem, which InitializeToolBarMenu assigns.
Imports EspCmds = EspritCommands
Imports EspConst = EspritConstants
Imports EspMenu = EspritMenus

Partial Public Class ToolBarManager
    Protected _Application As Esprit.Application
    Protected WithEvents _AddIn As EspCmds.AddIn
    Protected _Document As Esprit.Document
    Protected _Simulation As Esprit.Simulation
    Protected _ToolBar As Esprit.ToolBar
    Protected _ToolBarsSubMenu As EspMenu.Menu
    Protected _ToolBarMenuItem As EspMenu.MenuItem

    Protected _Name As String
    ''' <summary>
    ''' Set from the add-in in InitializeToolBarMenu; both event handlers ignore events carrying any
    ''' other cookie.
    ''' </summary>
    Protected _Cookie As Integer
    Protected _CommandID As Integer
    ''' <summary>
    ''' When True, both handlers leave the toolbar visibility and the menu check untouched.
    ''' </summary>
    Private simulationActive As Boolean

    ''' <summary>
    ''' A Nothing command adds a separator; otherwise a button is added with the command's name and
    ''' ID, then its tips and bitmaps are set and it is enabled.
    ''' </summary>
    Public Overridable Sub Add(ByRef Command As ICommand)
        If (Not Command Is Nothing) Then
            Dim toolBarControl As Esprit.ToolBarControl
            toolBarControl = _ToolBar.Add(EspConst.espToolBarControl.espToolBarButton, Command.Name, Command.CommandID)
            With toolBarControl
                .ScreenTip = Command.ScreenTip
                .HelpString = Command.HelpString
                Try
                    ' Bitmap errors are ignored so that a missing image still leaves the button
                    ' added and enabled.
                    .SetBitmap(Command.SmallBitmapFileName, Command.LargeBitmapFileName)
                Catch ex As Exception
                End Try
                .Enabled = True
            End With
        Else
            _ToolBar.AddSeparator()
        End If
    End Sub

    ''' <summary>
    ''' Lookup by name throws when no toolbar has that name, and the catch then creates one docked
    ''' at the top. Only an existing toolbar gets the saved visibility setting. Either way, all its
    ''' controls are then removed.
    ''' </summary>
    Protected Overridable Sub InitializeToolBar()
        Dim ToolBars As Esprit.ToolBars = _Application.ToolBars

        Try
            _ToolBar = ToolBars.Item(_Name)

            TrySetToolbarVisible(My.Settings.ToolbarVisible)
        
        Catch ex As Exception
            ' If the toolbar doesn't exist, add it otherwise continue with the existing one
            _ToolBar = ToolBars.Add(_Name)
            _ToolBar.Dock(EspConst.espToolBarPosition.espToolcbrPositionTop)
        End Try

        ' Index 1 is removed until the count reaches zero; a failing Count reads as zero and a
        ' failing Remove exits, so the loop ends even if the toolbar refuses.
        While CountGreaterThanZero(_ToolBar)
            Try
                _ToolBar.Remove(1)
            Catch ex As Exception
                'Problem deleting commands or countig, therefore exit the loop to prevent endless looping
                Exit While
            End Try
        End While

    End Sub
    ''' <summary>
    ''' Only button controls have their command deleted from the add-in; errors are ignored.
    ''' </summary>
    Private Sub TryDeleteCommand(ByVal toolbarControl As Esprit.ToolBarControl)
        If (toolbarControl.Type = EspConst.espToolBarControl.espToolBarButton) Then
            Try
                _AddIn.DeleteCommand(toolbarControl.Command)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Any exception while reading Count is treated as an empty toolbar.
    ''' </summary>
    Private Function CountGreaterThanZero(ByVal toolbar As Esprit.ToolBar) As Boolean
        Dim greaterThanZero As Boolean

        Try
            greaterThanZero = (toolbar.Count > 0)
        Catch ex As Exception
            greaterThanZero = False
        End Try

        Return greaterThanZero
    End Function

    Protected Overridable Sub InitializeToolBarMenu()
        'Get Cookie and Commmand ID
        _Cookie = _AddIn.GetCookie
        _CommandID = _AddIn.AddCommand(_Cookie, 0, _Name)

        Dim Menus As EspMenu.Menus = _Application.Menus
        ' The third top-level menu is the one searched for the toolbar submenu.
        Dim ViewMenu As EspMenu.Menu = Menus.Item(3)
        _ToolBarsSubMenu = GetToolbarsSubMenu(ViewMenu)
        If Not _ToolBarsSubMenu Is Nothing Then
            Try
                ' Removing any earlier item with this name first keeps repeated initialization
                ' from adding duplicates.
                _ToolBarsSubMenu.Remove(_Name)
            Catch ex As Exception
            End Try
            ' Position is Count - 1: with 5 items the separator goes at 4, the count becomes 6,
            ' and the command item then goes at 5.
            _ToolBarsSubMenu.Add(EspConst.espMenuItemType.espMenuSeparator, Type.Missing, Type.Missing, _ToolBarsSubMenu.Count - 1)
            _ToolBarMenuItem = _ToolBarsSubMenu.Add(EspConst.espMenuItemType.espMenuCommand, _Name, _CommandID, _ToolBarsSubMenu.Count - 1)
        End If
        
    End Sub

    Protected Overridable Sub _AddIn_OnCommand(ByVal Cookie As Integer, ByVal UserId As Integer) Handles _AddIn.OnCommand
        If Cookie <> _Cookie Then
            'Do Nothing
        Else
            If (simulationActive) Then
                ' Do nothing (i.e. don't try to hide or show toolbar.
            Else
                ' The check is set from a fresh read of visibility, so it matches the real state
                ' even if setting Visible failed.
                TrySetToolbarVisible(Not ToolbarVisible)
                _ToolBarMenuItem.Check = ToolbarVisible
            End If
        End If
    End Sub

    Protected Overridable Sub _AddIn_OnCommandUI(ByVal Cookie As Integer, ByVal UserId As Integer, ByRef Enabled As Boolean, ByRef [Checked] As Boolean) Handles _AddIn.OnCommandUI
        If Cookie <> _Cookie Then
            'Do Nothing
        Else
            If (simulationActive) Then
                ' Do nothing (i.e. don't check toolbar menu.
            Else
                ' During simulation Checked keeps whatever value the caller passed in.
                [Checked] = ToolbarVisible()
            End If

        End If
    End Sub

    ''' <summary>
    ''' All three document-open handlers rerun InitializeDocument.
    ''' </summary>
    Private Sub _Application_AfterDocumentOpen(ByVal FileName As String)
        InitializeDocument()

    End Sub

    Private Sub _Application_AfterNewDocumentOpen()
        InitializeDocument()
    End Sub

    Private Sub _Application_AfterTemplateOpen(ByVal FileName As String)
        InitializeDocument()
    End Sub

    ''' <summary>
    ''' Scans submenus from last to first and returns the first one found holding an item bound to
    ''' command 6512; returns Nothing if none does, and the caller then adds no menu item.
    ''' </summary>
    Private Function GetToolbarsSubMenu(ByVal viewMenu As EspMenu.Menu) As EspMenu.Menu
        Dim i As Integer
        Dim subMenuItem As EspMenu.MenuItem
        Dim j As Integer
        Dim subMenu As EspMenu.Menu
        


        With (viewMenu)
            For i = .Count To 1 Step -1
                subMenuItem = .Item(i)

                If ((subMenuItem.Type = EspConst.espMenuItemType.espMenuSubMenu)) Then

                    subMenu = subMenuItem.SubMenu
                    With subMenu
                        For j = .Count To 1 Step -1
                            'Look for the Toolbar Menu by
                            'Looking at which command the
                            'Sub Menu's Items are connected to
                            If (.Item(j).Command = 6512) Then
                                'This is the sub menu that has the 
                                'toolbar items
                                GetToolbarsSubMenu = subMenuItem.SubMenu
                                Exit Function
                            End If

                        Next
                    End With
                End If

            Next
        End With

        GetToolbarsSubMenu = Nothing

    End Function

    Private Sub RemoveConsecutiveSeparators(ByVal fromMenu As EspMenu.Menu)
        Dim i As Integer, menuItem As EspMenu.MenuItem, nextMenuItem As EspMenu.MenuItem

        With (fromMenu)
            ' Walking backward keeps lower indexes valid after a removal. Example with separators
            ' at 2, 3 and 4: i=3 removes item 4, i=2 removes item 3, leaving one separator.
            For i = (.Count - 1) To 1 Step -1
                menuItem = .Item(i)

                If (menuItem.Type = EspConst.espMenuItemType.espMenuSeparator) Then
                    nextMenuItem = .Item(i + 1)

                    If (nextMenuItem.Type = EspConst.espMenuItemType.espMenuSeparator) Then
                        .Remove(i + 1)
                    End If
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Returns False when there is no toolbar or reading Visible throws.
    ''' </summary>
    Private Function ToolbarVisible() As Boolean
        If (_ToolBar Is Nothing) Then
            ToolbarVisible = False
        Else
            Try
                ToolbarVisible = _ToolBar.Visible
            Catch ex As Exception
                ToolbarVisible = False
            End Try
        End If
    End Function
    Private Sub TryHideToolbar()
        TrySetToolbarVisible(False)
    End Sub
    ''' <summary>
    ''' Does nothing without a toolbar, and ignores any failure while setting Visible.
    ''' </summary>
    Private Sub TrySetToolbarVisible(ByVal visible As Boolean)
        If (_ToolBar Is Nothing) Then
            Exit Sub
        End If

        Try
            _ToolBar.Visible = visible
        Catch ex As Exception
        End Try
    End Sub


    Private Sub TryShowToolbar()
        TrySetToolbarVisible(True)
    End Sub
End Class
