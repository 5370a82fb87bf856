Option Strict On
Option Explicit On

Imports System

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CallaNia.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to Moves axis to park position that is defined in the machine properties.
        '''</summary>
        Friend ReadOnly Property AddInDescription() As String
            Get
                Return ResourceManager.GetString("AddInDescription", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to BraveFen.
        '''</summary>
        Friend ReadOnly Property AddInFriendlyName() As String
            Get
                Return ResourceManager.GetString("AddInFriendlyName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Data folder = {0}.
        '''</summary>
        Friend ReadOnly Property DataFolder() As String
            Get
                Return ResourceManager.GetString("DataFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No data folder could be found.
        '''</summary>
        Friend ReadOnly Property DataFolderNotFound() As String
            Get
                Return ResourceManager.GetString("DataFolderNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No valid data items
        '''could be found in the Data folder.
        '''.
        '''</summary>
        Friend ReadOnly Property NoValidDataFilesFound() As String
            Get
                Return ResourceManager.GetString("NoValidDataFilesFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Park Code Custom Properties.
        '''</summary>
        Friend ReadOnly Property ParkCustomPropertiesCaption() As String
            Get
                Return ResourceManager.GetString("ParkCustomPropertiesCaption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Spindle Park CL Code.
        '''</summary>
        Friend ReadOnly Property ParkSpindleCodeCaption() As String
            Get
                Return ResourceManager.GetString("ParkSpindleCodeCaption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (None).
        '''</summary>
        Friend ReadOnly Property ParkSpindleCodeNone() As String
            Get
                Return ResourceManager.GetString("ParkSpindleCodeNone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Turret Park CL Code.
        '''</summary>
        Friend ReadOnly Property ParkTurretCodeCaption() As String
            Get
                Return ResourceManager.GetString("ParkTurretCodeCaption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (None).
        '''</summary>
        Friend ReadOnly Property ParkTurretCodeNone() As String
            Get
                Return ResourceManager.GetString("ParkTurretCodeNone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Relative Axis Position CL Code.
        '''</summary>
        Friend ReadOnly Property RelativeAxisPositionCaption() As String
            Get
                Return ResourceManager.GetString("RelativeAxisPositionCaption", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
