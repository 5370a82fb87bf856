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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CallaNia.EspritAddIns.UserParameterManager.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property AddNCCodeBlocksGroup() As String
            Get
                Return ResourceManager.GetString("AddNCCodeBlocksGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AfterApproach() As String
            Get
                Return ResourceManager.GetString("AfterApproach", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AfterRetract() As String
            Get
                Return ResourceManager.GetString("AfterRetract", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AxisClampedCaption() As String
            Get
                Return ResourceManager.GetString("AxisClampedCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BeforeApproach() As String
            Get
                Return ResourceManager.GetString("BeforeApproach", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BeforeRetract() As String
            Get
                Return ResourceManager.GetString("BeforeRetract", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CuttingConditionsGroup() As String
            Get
                Return ResourceManager.GetString("CuttingConditionsGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DefaultCAxisLabel() As String
            Get
                Return ResourceManager.GetString("DefaultCAxisLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FeedUnitCaption() As String
            Get
                Return ResourceManager.GetString("FeedUnitCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FinishCuttingMode() As String
            Get
                Return ResourceManager.GetString("FinishCuttingMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IXRAREXTabText() As String
            Get
                Return ResourceManager.GetString("IXRAREXTabText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LengthCompRegisterCaption() As String
            Get
                Return ResourceManager.GetString("LengthCompRegisterCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RotaryAxisClampingGroup() As String
            Get
                Return ResourceManager.GetString("RotaryAxisClampingGroup", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
