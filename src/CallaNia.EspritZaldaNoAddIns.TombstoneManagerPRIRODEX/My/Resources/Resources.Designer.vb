Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>A strongly-typed resource class, for looking up localized strings, etc.</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CallaNia.EspritZaldaNoAddIns.TombstoneManagerPRIRODEX.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AddInDescription() As String
            Get
                Return ResourceManager.GetString("AddInDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AddInFriendlyName() As String
            Get
                Return ResourceManager.GetString("AddInFriendlyName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd1Caption() As String
            Get
                Return ResourceManager.GetString("Cmd1Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd1HelpString() As String
            Get
                Return ResourceManager.GetString("Cmd1HelpString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd1Name() As String
            Get
                Return ResourceManager.GetString("Cmd1Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd1ScreenTip() As String
            Get
                Return ResourceManager.GetString("Cmd1ScreenTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd2Caption() As String
            Get
                Return ResourceManager.GetString("Cmd2Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd2HelpString() As String
            Get
                Return ResourceManager.GetString("Cmd2HelpString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd2Name() As String
            Get
                Return ResourceManager.GetString("Cmd2Name", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cmd2ScreenTip() As String
            Get
                Return ResourceManager.GetString("Cmd2ScreenTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenuDeleteSelectedPart() As String
            Get
                Return ResourceManager.GetString("ContextMenuDeleteSelectedPart", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenuDeleteSelectedSide() As String
            Get
                Return ResourceManager.GetString("ContextMenuDeleteSelectedSide", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopiedOperationsLayerName() As String
            Get
                Return ResourceManager.GetString("CopiedOperationsLayerName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DirError() As String
            Get
                Return ResourceManager.GetString("DirError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileDialogXMLFilesFilter() As String
            Get
                Return ResourceManager.GetString("FileDialogXMLFilesFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileOpenDialogTitleSelectXMLFileToOpen() As String
            Get
                Return ResourceManager.GetString("FileOpenDialogTitleSelectXMLFileToOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileSaveDialogTitleSaveXMLFile() As String
            Get
                Return ResourceManager.GetString("FileSaveDialogTitleSaveXMLFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotLicensedCaption() As String
            Get
                Return ResourceManager.GetString("NotLicensedCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotLicensedMessage() As String
            Get
                Return ResourceManager.GetString("NotLicensedMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlaneName() As String
            Get
                Return ResourceManager.GetString("PlaneName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TreeNodeNamePartNumber() As String
            Get
                Return ResourceManager.GetString("TreeNodeNamePartNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TreeNodeNameSideAngle() As String
            Get
                Return ResourceManager.GetString("TreeNodeNameSideAngle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkCoordinateName() As String
            Get
                Return ResourceManager.GetString("WorkCoordinateName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckAllToolStripMenuItem() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CheckAllToolStripMenuItem", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CreateParts() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CreateParts", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeleteSelection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteSelection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenXMLButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenXMLButton", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ResetTombstone() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ResetTombstone", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveXMLButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveXMLButton", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tombstone() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tombstone", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UncheckAllToolStripMenuItem() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UncheckAllToolStripMenuItem", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Undo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Undo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UndoToolStripButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UndoToolStripButton", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
