Partial Class AddinCommands

    ''' <summary>Kept for Dispose, which unhooks the toolbar reset from it.</summary>
    Private m_App As Esprit.Application

    ''' <summary>
    ''' Takes the host's AddIn object, the command texts and the licence state from the host, then
    ''' adds the commands and their toolbar buttons. Connect.AddInApp is already set.
    ''' </summary>
    Friend Sub New()
        m_App = Connect.AddInApp.espApplication
        m_Addin = m_App.AddIn

        m_Cmd1Name = My.Resources.Cmd1Name
        m_Cmd1Caption = My.Resources.Cmd1Caption
        m_Cmd1HelpString = My.Resources.Cmd1HelpString
        m_Cmd1ScreenTip = My.Resources.Cmd1ScreenTip
        m_Cmd2Name = My.Resources.Cmd2Name
        m_Cmd2Caption = My.Resources.Cmd2Caption
        m_Cmd2HelpString = My.Resources.Cmd2HelpString
        m_Cmd2ScreenTip = My.Resources.Cmd2ScreenTip

        m_ToolBarHelper = New ToolBarHelper(m_App)
        licensed = m_App.IsLicensed(licenseBit)

        CreateCommands()
        AddToolbarItems()
        AddHandler m_App.AfterToolBarReset, AddressOf App_AfterToolBarReset
    End Sub

    ''' <summary>Removes the commands from the host.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_App Is Nothing Then
            Return
        End If
        RemoveHandler m_App.AfterToolBarReset, AddressOf App_AfterToolBarReset
        RemoveCommands()
        m_Addin = Nothing
        m_App = Nothing
    End Sub

End Class
