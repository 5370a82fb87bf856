' Stand-in for the host: the application object that the host hands to each add-in. It holds the
' open document, the toolbars, the output window and the AddIn object, and raises the host's events.
Imports System.IO

Namespace Esprit

    Public Class Application
        Inherits IDualApplication
    End Class

    Public Class IDualApplication
        Public Event AfterDocumentOpen(ByVal FileName As String)
        Public Event AfterNewDocumentOpen()
        Public Event AfterTemplateOpen(ByVal FileName As String)
        Public Event AfterDocumentClose(ByVal ShuttingDown As Boolean)
        Public Event AfterToolBarReset(ByRef Name As String)
        Public Event BeforeShutdown()

        Public Property TempDir As String = Path.Combine(Path.GetTempPath(), "HostStandIn")
        Public Property Processing As Boolean
        ''' <summary>Handle of the host's main window; the stand-in has none.</summary>
        Public Property HWND As Integer
        Public Property Document As Document
        Public ReadOnly Property AddIn As New EspritCommands.AddIn()
        Public ReadOnly Property ToolBars As New ToolBars()
        Public ReadOnly Property Menus As New EspritMenus.Menus()
        Public ReadOnly Property OutputWindow As New OutputWindow()

        ''' <summary>The host's licence query. This stand-in holds no licence: it always refuses.</summary>
        Public Function IsLicensed(ByVal Bit As Integer) As Boolean
            Return False
        End Function

        Public Sub OpenDocument(ByVal FileName As String)
            If Document IsNot Nothing Then CloseDocument()
            Document = Esprit.Document.Load(FileName, CType(Me, Application))
            RaiseEvent AfterDocumentOpen(FileName)
        End Sub

        Public Sub NewDocument()
            If Document IsNot Nothing Then CloseDocument()
            Document = New Document With {.Application = CType(Me, Application)}
            RaiseEvent AfterNewDocumentOpen()
        End Sub

        ''' <summary>A template opens as a new, unnamed document with the template's contents.</summary>
        Public Sub OpenTemplate(ByVal FileName As String)
            If Document IsNot Nothing Then CloseDocument()
            Document = Esprit.Document.Load(FileName, CType(Me, Application))
            Document.FileName = Nothing
            RaiseEvent AfterTemplateOpen(FileName)
        End Sub

        Public Sub CloseDocument(Optional ByVal ShuttingDown As Boolean = False)
            If Document Is Nothing Then Return
            Document = Nothing
            RaiseEvent AfterDocumentClose(ShuttingDown)
        End Sub

        ''' <summary>Empties a toolbar as the host's toolbar reset does, then tells the add-ins.</summary>
        Public Sub ResetToolBar(ByVal Bar As ToolBar)
            Bar.Controls.Clear()
            RaiseEvent AfterToolBarReset(Bar.Name)
        End Sub

        Public Sub Quit()
            CloseDocument(True)
            RaiseEvent BeforeShutdown()
        End Sub
    End Class

    ''' <summary>The output window keeps every line written to it.</summary>
    Public Class OutputWindow
        Public ReadOnly Property Lines As New List(Of String)

        Public Sub Text(ByVal Line As String)
            Lines.Add(Line)
        End Sub
    End Class

End Namespace
