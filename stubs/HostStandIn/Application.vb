' Stand-in for the host: the application object that the host hands to each add-in. It holds the
' open document, the toolbars, the output window and the AddIn object, and raises the host's events.
Imports System.IO
Imports Microsoft.Win32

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

        Private Shared ReadOnly SettingsKey As String = "HKEY_CURRENT_USER\Software\" & GetType(Application).Namespace

        ''' <summary>
        ''' The host's data folder (Technology, Post, ...). The host keeps it in the registry, so
        ''' tools without an application at hand find it too.
        ''' </summary>
        Public Shared Property DataFolder As String
            Get
                Return CStr(Registry.GetValue(SettingsKey, "DataFolder", Path.Combine(Path.GetTempPath(), "HostStandIn", "Data")))
            End Get
            Set(ByVal value As String)
                Registry.SetValue(SettingsKey, "DataFolder", value)
            End Set
        End Property
        Public Property Processing As Boolean
        ''' <summary>Handle of the host's main window; the stand-in has none.</summary>
        Public Property HWND As Integer
        Public Property Document As Document
        Public ReadOnly Property AddIn As New EspritCommands.AddIn()
        Public ReadOnly Property ToolBars As New ToolBars()
        Public ReadOnly Property Menus As New EspritMenus.Menus()
        Public ReadOnly Property OutputWindow As New OutputWindow()
        Public ReadOnly Property Configuration As New Configuration()
        Public ReadOnly Property TechnologyUtility As New EspritTechnology.TechnologyUtility()

        ''' <summary>The host's licence query. This stand-in holds no licence: it always refuses.</summary>
        Public Function IsLicensed(ByVal Bit As Integer) As Boolean
            Return False
        End Function

        Public Sub OpenDocument(ByVal FileName As String)
            If Document IsNot Nothing Then CloseDocument()
            Document = Esprit.Document.Load(FileName, CType(Me, Application))
            Notify(AfterDocumentOpenEvent, FileName)
        End Sub

        ''' <summary>
        ''' A new document: empty, or, from a template file, an unnamed document with the
        ''' template's contents.
        ''' </summary>
        Public Sub [New](ByVal TemplateFileName As String)
            If Document IsNot Nothing Then CloseDocument()
            If String.IsNullOrEmpty(TemplateFileName) Then
                Document = New Document With {.Application = CType(Me, Application)}
                Notify(AfterNewDocumentOpenEvent)
            Else
                Document = Esprit.Document.Load(TemplateFileName, CType(Me, Application))
                Document.FileName = Nothing
                Notify(AfterTemplateOpenEvent, TemplateFileName)
            End If
        End Sub

        Public Sub CloseDocument(Optional ByVal ShuttingDown As Boolean = False)
            If Document Is Nothing Then Return
            Document = Nothing
            Notify(AfterDocumentCloseEvent, ShuttingDown)
        End Sub

        ''' <summary>Empties a toolbar as the host's toolbar reset does, then tells the add-ins.</summary>
        Public Sub ResetToolBar(ByVal Bar As ToolBar)
            Bar.Controls.Clear()
            Notify(AfterToolBarResetEvent, Bar.Name)
        End Sub

        Public Sub Quit()
            CloseDocument(True)
            Notify(BeforeShutdownEvent)
        End Sub

        ''' <summary>
        ''' Calls each add-in's handler of an event in turn. As with a COM host, an add-in whose
        ''' handler fails does not stop the host or the other add-ins: the error goes to the
        ''' output window.
        ''' </summary>
        Private Sub Notify(ByVal handlers As [Delegate], ByVal ParamArray args() As Object)
            If handlers Is Nothing Then Return
            For Each handler As [Delegate] In handlers.GetInvocationList()
                Try
                    handler.DynamicInvoke(args)
                Catch ex As Reflection.TargetInvocationException
                    OutputWindow.Text("Error in " & handler.Method.DeclaringType.FullName & ": " & ex.InnerException.Message)
                End Try
            Next
        End Sub
    End Class

    Public Class Configuration
        Public Property ShowTemplateDialog As Boolean = True
    End Class

    ''' <summary>The output window keeps every line written to it.</summary>
    Public Class OutputWindow
        Public ReadOnly Property Lines As New List(Of String)

        Public Sub Text(ByVal Line As String)
            Lines.Add(Line)
        End Sub
    End Class

End Namespace
