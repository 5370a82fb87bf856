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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CallaNia.EspritAddIns.TurningWorkCoordinatesZaldaNo.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property Always() As String
            Get
                Return ResourceManager.GetString("Always", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BeforePost() As String
            Get
                Return ResourceManager.GetString("BeforePost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BeforePostSim() As String
            Get
                Return ResourceManager.GetString("BeforePostSim", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BeforeSim() As String
            Get
                Return ResourceManager.GetString("BeforeSim", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditMS() As String
            Get
                Return ResourceManager.GetString("EditMS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property G68_1No() As String
            Get
                Return ResourceManager.GetString("G68_1No", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property G68_1Yes() As String
            Get
                Return ResourceManager.GetString("G68_1Yes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options() As String
            Get
                Return ResourceManager.GetString("Options", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReverseZNo() As String
            Get
                Return ResourceManager.GetString("ReverseZNo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReverseZYes() As String
            Get
                Return ResourceManager.GetString("ReverseZYes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SpindleOrientation() As String
            Get
                Return ResourceManager.GetString("SpindleOrientation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TiltedOrientation() As String
            Get
                Return ResourceManager.GetString("TiltedOrientation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TiltedVertOrientation() As String
            Get
                Return ResourceManager.GetString("TiltedVertOrientation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TurningWorkCoordinate() As String
            Get
                Return ResourceManager.GetString("TurningWorkCoordinate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdatePartStockLength() As String
            Get
                Return ResourceManager.GetString("UpdatePartStockLength", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdatePartStockLengthCaption() As String
            Get
                Return ResourceManager.GetString("UpdatePartStockLengthCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ZAxisParallel() As String
            Get
                Return ResourceManager.GetString("ZAxisParallel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LeftMinus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LeftMinus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LeftPlus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LeftPlus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightMinus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RightMinus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightPlus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RightPlus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
