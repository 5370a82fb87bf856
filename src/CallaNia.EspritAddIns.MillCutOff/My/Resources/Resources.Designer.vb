Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CallaNia.EspritAddIns.MillCutOff.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This ESPRIT addin facilitate the functions of setting/clearing operations as &apos;CutOff&apos;.
        '''</summary>
        Friend ReadOnly Property AddInDescription() As String
            Get
                Return ResourceManager.GetString("AddInDescription", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mill CutOff.
        '''</summary>
        Friend ReadOnly Property AddInFriendlyName() As String
            Get
                Return ResourceManager.GetString("AddInFriendlyName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Make this operation as not &apos;CutOff&apos;?.
        '''</summary>
        Friend ReadOnly Property ClearOperationAsNotCutoffPrompt() As String
            Get
                Return ResourceManager.GetString("ClearOperationAsNotCutoffPrompt", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mill CutOff.
        '''</summary>
        Friend ReadOnly Property Cmd1Name() As String
            Get
                Return ResourceManager.GetString("Cmd1Name", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to CutOff.
        '''</summary>
        Friend ReadOnly Property CutOff() As String
            Get
                Return ResourceManager.GetString("CutOff", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Can not access to directory..
        '''</summary>
        Friend ReadOnly Property DirError() As String
            Get
                Return ResourceManager.GetString("DirError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Directory not found..
        '''</summary>
        Friend ReadOnly Property DirNotFound() As String
            Get
                Return ResourceManager.GetString("DirNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property MillCutOff16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MillCutOff16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property MillCutOff32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MillCutOff32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Turn current operation as CutOff or not.
        '''</summary>
        Friend ReadOnly Property MillCutOffCommandHelpString() As String
            Get
                Return ResourceManager.GetString("MillCutOffCommandHelpString", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Can not find a current operation..
        '''</summary>
        Friend ReadOnly Property OperationNotSelected() As String
            Get
                Return ResourceManager.GetString("OperationNotSelected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Set this operation as &apos;CutOff&apos;?.
        '''</summary>
        Friend ReadOnly Property SetOperationAsCutoffPrompt() As String
            Get
                Return ResourceManager.GetString("SetOperationAsCutoffPrompt", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
