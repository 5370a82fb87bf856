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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CallaNia.EspritAddIns.JawSpinner.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property OnCollisionCount() As String
            Get
                Return ResourceManager.GetString("OnCollisionCount", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Solid1Descriptor() As String
            Get
                Return ResourceManager.GetString("Solid1Descriptor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Solid1NullDescriptor() As String
            Get
                Return ResourceManager.GetString("Solid1NullDescriptor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Solid2Descriptor() As String
            Get
                Return ResourceManager.GetString("Solid2Descriptor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Solid2NullDescriptor() As String
            Get
                Return ResourceManager.GetString("Solid2NullDescriptor", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
