Imports CallaNia.AnnexLibraries
Partial Class AddinCommands
    Implements IDisposable

#Region "Data Members"

    ''' <summary>This enumeration is used to specify unique identifiers for all of the commands on the custom menu.</summary>
    Friend Enum CommandId
        ''' <summary>
        ''' These values are the user ids passed to AddCommand and come back as UserId in every
        ''' handler, so renumbering them changes which branch a button reaches.
        ''' </summary>
        Command_GetStarted      'This is an integer 0
        Command_Undo  'This is an integer 1
    End Enum

    ''' <summary>Private reference to the command bar used by this AddIn</summary>
    Private WithEvents m_Addin As EspritCommands.AddIn

    'Cookie identifying the commands of this add-in
    Private m_Cookie As Integer

    'check licensing
    Private licensed As Boolean
    ''' <summary>
    ''' This number is shown in the not-licensed message beside the feature name.
    ''' </summary>
    Private Const licenseBit As Integer = 93 'The last number here is the bit
    Dim notLicensedMessage As String


#Region "Command References"
    Private m_Cmd1 As Integer
    Private m_Cmd1Name As String
    Private m_Cmd1Caption As String
    Private m_Cmd1HelpString As String
    Private m_Cmd1ScreenTip As String

    Private m_Cmd2 As Integer
    Private m_Cmd2Name As String
    Private m_Cmd2Caption As String
    Private m_Cmd2HelpString As String
    Private m_Cmd2ScreenTip As String

    ''' <summary>Private reference to the Esprit Menus object.</summary>
    Private m_EspMenus As EspritMenus.Menus

    ''' <summary>Used to help create toolbuttons.</summary>
    Dim m_ToolBarHelper As ToolBarHelper
    ''' <summary>
    ''' This index is passed to ToolBars.Item; if the lookup throws, AddToolbarItems returns without
    ''' adding any buttons.
    ''' </summary>
    Const COMMON_MACHINING_TOOLBAR As Integer = 23
    Private m_ToolBar As Esprit.ToolBar

    Dim eTombstoneForm As TombstoneForm

#End Region
#End Region

#Region "Command Methods"

    ''' <summary>Adds commands to Esprit and creates references to the commands.</summary>
    Private Sub CreateCommands()
        ' The cookie is taken first because every event handler ignores calls whose cookie differs
        ' from this one.
        m_Cookie = m_Addin.GetCookie()
        'IMPORTANT the CommandIDs are referenced here exactly as they are in the UserID Enumeration.  
        m_Cmd1 = m_Addin.AddCommand(m_Cookie, CommandId.Command_GetStarted, m_Cmd1Name) 'It is important to store the CommandIDs because they will be needed to set or retrieve properties
        m_Cmd2 = m_Addin.AddCommand(m_Cookie, CommandId.Command_Undo, m_Cmd2Name) 'It is important to store the CommandIDs because they will be needed to set or retrieve properties

    End Sub

    Private Sub AddToolbarItems()
        m_ToolBar = Nothing
        Try
            m_ToolBar = Connect.AddInApp.espApplication.ToolBars.Item(COMMON_MACHINING_TOOLBAR)
        Catch ex As Exception
            Exit Sub
        End Try


        m_ToolBarHelper.AddToolbarButton(m_ToolBar, m_Cmd1Caption, m_Cmd1, _
                                         "Tombstone.bmp", "Tombstone.bmp", _
                                         m_Cmd1HelpString, m_Cmd1ScreenTip)

        m_ToolBarHelper.AddToolbarButton(m_ToolBar, m_Cmd2Caption, m_Cmd2, _
                                         "Undo.bmp", "Undo.bmp", _
                                         m_Cmd2HelpString, m_Cmd2ScreenTip)


    End Sub


    ''' <summary>The OnCommand method is called when the user clicks on a custom command.</summary>
    ''' <param name="Cookie">The cookie.</param>
    ''' <param name="UserId">The user id.</param>
    Private Sub m_Addin_OnCommand(ByVal Cookie As Integer, ByVal UserId As Integer) Handles m_Addin.OnCommand
        ' Events for commands of other add-ins carry other cookies and are skipped.
        If Cookie <> m_Cookie Then
            Exit Sub
        End If

        'check for valid licence
        If licensed = False Then
            ' The message is built on first use and reused for later clicks.
            If String.IsNullOrWhiteSpace(Me.notLicensedMessage) Then
                Me.notLicensedMessage = My.Resources.NotLicensedMessage & vbCrLf & vbCrLf & licenseBit & ": Accessories - Tombstone Manager"
            End If

            MessageBox.Show(AnnexLibraries.EspritAddIn.ApplicationWindow, Me.notLicensedMessage, My.Resources.NotLicensedCaption)

            Exit Sub
        End If


        Select Case UserId
            Case CommandId.Command_GetStarted

                ' ShowDialog blocks until the form closes. While the form is open, eTombstoneForm
                ' is set, and OnCommandUI reports that as Checked.
                eTombstoneForm = New TombstoneForm
                eTombstoneForm.ShowDialog()
                eTombstoneForm.Dispose()
                eTombstoneForm = Nothing

            Case CommandId.Command_Undo
                cTombstoneUtilities.UndoTombstoneCreation()

        End Select
    End Sub

    Private Sub m_Addin_OnCommandUI(ByVal Cookie As Integer, ByVal UserId As Integer, ByRef Enabled As Boolean, ByRef Checked As Boolean) Handles m_Addin.OnCommandUI
        If Cookie <> m_Cookie Then
            Exit Sub
        End If

        Select Case UserId
            Case CommandId.Command_GetStarted
                ' Both commands are disabled when no document is open; Undo reads the document's
                ' layers, planes and work coordinates.
                Enabled = (Connect.AddInApp.espApplication.Document Is Nothing) = False
                Checked = (eTombstoneForm Is Nothing) = False

            Case CommandId.Command_Undo
                Enabled = (Connect.AddInApp.espApplication.Document Is Nothing) = False


        End Select

    End Sub

    Private Sub App_AfterToolBarReset(ByRef Name As String)
        ' The names are compared without regard to case, and buttons are re-added only when the
        ' reset toolbar is the one they were placed on.
        If m_ToolBar IsNot Nothing AndAlso LCase(Name).Equals(LCase(m_ToolBar.Name)) Then
            AddToolbarItems()
        End If
    End Sub

    ''' <summary>Removes the commands from Esprit.</summary>
    Private Sub RemoveCommands()
        DeleteCommand(m_Cmd1)
        DeleteCommand(m_Cmd2)
    End Sub

    Private Sub DeleteCommand(ByVal CommandId As Integer)
        Try
            ' A failure here is ignored, so one command failing to delete does not stop the other.
            m_Addin.DeleteCommand(CommandId)

        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    Private Sub m_Addin_OnContextHelp(ByVal Cookie As Integer, ByVal UserId As Integer) Handles m_Addin.OnContextHelp
        If Cookie <> m_Cookie Then
            Exit Sub
        End If
        ' This relative path resolves against the current directory; if the file is not there, the
        ' help request does nothing.
        If System.IO.File.Exists("TombstoneManager.chm") Then
            System.Windows.Forms.Help.ShowHelp(Nothing, "TombstoneManager.chm", HelpNavigator.TableOfContents)
        End If

    End Sub

#End Region

End Class
