' Turns a milling tool's Technology shank parameters into a shank description for the Bradelin
' simulation tool. Create reads the ShankType value and builds one of four subclasses, using the
' cylindrical one for any value that matches none of them. Building an object runs _SetGeometries
' from the base constructor, so the concrete class's override fills both the shared fields and its
' own extra sizes before that class's constructor body runs. A caller then passes a
' BradelinSimData.Tool to SetBradelinTool, which overwrites Type, Style and all nine Geometry
' slots of its Shank from the stored fields. Each Try block rethrows any exception to its caller
' unchanged.
Imports EspritConstants
Imports EspritTechnology
Imports MS.VB.Utils
Imports MS.VB.Utils.XMLUtilities

''' <summary>
''' Base for milling tool shanks. The sizes are read from the tool's Technology parameters while
''' the object is being built, and then copied into the simulation tool's shank by SetBradelinTool.
''' </summary>
Public MustInherit Class IMillShank
  '====================================================================================================
#Region "Member Variables"
  ''' <summary>
  ''' Kind read from ShankType. It is stored even when Create falls back to the cylindrical class
  ''' for an unknown value, so it can differ from the object's runtime class. No override writes it
  ''' to the Shank.
  ''' </summary>
  Protected _Type As espToolMillShankType
  ''' <summary>
  ''' Read from ShankDiameter. The conical classes send it to Geometry03, and the cylindrical and
  ''' custom classes send it to Geometry01.
  ''' </summary>
  Protected _Diameter As Double
  ''' <summary>
  ''' Read from ToolLength and sent to Geometry00 by every subclass.
  ''' </summary>
  Protected _ToolLength As Double
#End Region
  '====================================================================================================
#Region "Properties"
  Public Property Type() As espToolMillShankType
    Get
      Return _Type
    End Get
    Set(Value As espToolMillShankType)
      _Type = Value
    End Set
  End Property
  '========================================================================================
  Public Property Diameter() As Double
    Get
      Return _Diameter
    End Get
    Set(Value As Double)
      _Diameter = Value
    End Set
  End Property
  '========================================================================================
  Public Property ToolLength() As Double
    Get
      Return _ToolLength
    End Get
    Set(Value As Double)
      _ToolLength = Value
    End Set
  End Property
#End Region

  ''' <summary>
  ''' Factory that picks the subclass from the tool's ShankType parameter. The same Tool is then
  ''' read again by the chosen constructor. Any failure, including a failing cast to Technology,
  ''' reaches the caller.
  ''' </summary>
  Public Shared Function Create(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool) As IMillShank
    Dim MillShank As IMillShank = Nothing
    Try
      Dim Tech As Technology = CType(Tool, Technology)
      ' Value is matched against the enum members. For example, a stored conical value builds
      ' MillShankConical, while a value matching none of the four goes to Case Else.
      Select Case Tech("ShankType").Value
        Case espToolMillShankType.espToolMillShankCylindrical
          MillShank = New MillShankCylindrical(Document, Machine, Tool)
        Case espToolMillShankType.espToolMillShankConical
          MillShank = New MillShankConical(Document, Machine, Tool)
        Case espToolMillShankType.espToolMillShankInverseConical
          MillShank = New MillShankReverseConical(Document, Machine, Tool)
        Case espToolMillShankType.espToolMillShankCustom
          MillShank = New MillShankCustom(Document, Machine, Tool)
        Case Else
          'Might happen the first time a tool is put as a DefaultTool in the database
          'which wouldn't have these legacy specified parameters
          MillShank = New MillShankCylindrical(Document, Machine, Tool)
      End Select
    Catch ex As Exception
      ' Throw with no argument rethrows the same exception and keeps its original stack trace.
      Throw
    End Try
    ' Never Nothing here, because every branch, including Case Else, assigns an object, and any
    ' failure leaves by exception instead.
    Return MillShank
  End Function
  '========================================================================================
#Region "Constructors"
  ''' <summary>
  ''' The call to the overridable _SetGeometries dispatches to the most-derived override even though
  ''' the subclass constructor has not run yet. A subclass must not set its fields with initializers
  ''' or constructor code, because those would run afterwards and overwrite the values read from the
  ''' tool.
  ''' </summary>
  Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)
    Try
      _SetGeometries(Tool)
    Catch ex As Exception
      Throw
    End Try
  End Sub
  '========================================================================================
  Protected Overridable Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)
    Try
      Dim Tech As Technology = CType(Tool, Technology)

      _Type = Tech("ShankType").Value
      _Diameter = Tech("ShankDiameter").Value

      _ToolLength = Tech("ToolLength").Value

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
#Region "Bradelin Tool"
  ''' <summary>
  ''' The base does nothing. Each override calls it first and then fills BradelinTool.Shank.
  ''' </summary>
  Public Overridable Sub SetBradelinTool(ByRef BradelinTool As MS.VB.Utils.BradelinSimData.Tool)
    Try

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
End Class
'======================================================================================================
Public Class MillShankConical
  Inherits IMillShank
  '====================================================================================================
#Region "Member Variables"
  ''' <summary>
  ''' Extra cone sizes, read in the _SetGeometries override and sent to Geometry01, Geometry02 and
  ''' Geometry04.
  ''' </summary>
  Protected _TopDiameter As Double
  Protected _BottomLength As Double
  Protected _Angle As Double
#End Region
  '====================================================================================================
#Region "Properties"
  Public Property TopDiameter() As Double
    Get
      Return _TopDiameter
    End Get
    Set(Value As Double)
      _TopDiameter = Value
    End Set
  End Property
  '========================================================================================
  Public Property BottomLength() As Double
    Get
      Return _BottomLength
    End Get
    Set(Value As Double)
      _BottomLength = Value
    End Set
  End Property
  '========================================================================================
  Public Property Angle() As Double
    Get
      Return _Angle
    End Get
    Set(Value As Double)
      _Angle = Value
    End Set
  End Property
#End Region
  '====================================================================================================
#Region "Constructors"
  ''' <summary>
  ''' All parameter reading has already happened inside MyBase.New through the overridden
  ''' _SetGeometries, so this body adds nothing.
  ''' </summary>
  Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)
    MyBase.New(Document, Machine, Tool)
    Try
    Catch ex As Exception
      Throw
    End Try
  End Sub
  '========================================================================================
  Protected Overrides Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)
    Try
      ' The base call comes first so that _Type, _Diameter and _ToolLength are set. If it fails,
      ' no cone value is read.
      MyBase._SetGeometries(Tool)
      Dim Tech As Technology = CType(Tool, Technology)
      _TopDiameter = Tech("ShankTopDiameter").Value
      _BottomLength = Tech("ShankBottomLength").Value
      _Angle = Tech("ShankAngle").Value
    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
#Region "BradelinTool"
  Public Overrides Sub SetBradelinTool(ByRef BradelinTool As BradelinSimData.Tool)
    Try
      ' The base does nothing, so the assignments below decide the whole Shank.
      MyBase.SetBradelinTool(BradelinTool)
#Region "Legacy Geometries"
      ' All nine slots are written, with 05 to 08 zeroed, so values left by an earlier shank in
      ' the same BradelinTool do not remain.
      With BradelinTool.Shank
        .Type = BradelinSimData.ToolShank.Types.Cone

        .Style = BradelinSimData.ToolShank.Styles.Custom
        .Geometry00 = _ToolLength
        .Geometry01 = _TopDiameter
        .Geometry02 = _BottomLength
        .Geometry03 = _Diameter
        ' The angle is passed unchanged. MillShankReverseConical sends the same parameter negated,
        ' so the sign of Geometry04 alone tells the two tapers apart.
        .Geometry04 = _Angle
        .Geometry05 = 0.0
        .Geometry06 = 0.0
        .Geometry07 = 0.0
        .Geometry08 = 0.0
      End With
#End Region

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
End Class
'======================================================================================================
Public Class MillShankCustom
  Inherits IMillShank
  '====================================================================================================
#Region "Constructors"
  Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)
    MyBase.New(Document, Machine, Tool)
    Try
    Catch ex As Exception

      Throw
    End Try
  End Sub
  '========================================================================================
  Protected Overrides Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)
    Try
      MyBase._SetGeometries(Tool)
      Dim Tech As Technology = CType(Tool, Technology)
    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
#Region "Bradelin Tool"
  Public Overrides Sub SetBradelinTool(ByRef BradelinTool As BradelinSimData.Tool)
    Try
      MyBase.SetBradelinTool(BradelinTool)
#Region "Legacy Geometries"
      With BradelinTool.Shank
        ' A custom shank is sent as a plain cylinder of _ToolLength and _Diameter. This is exactly
        ' what MillShankCylindrical produces, so the simulation sees no difference between the
        ' two.
        .Type = BradelinSimData.ToolShank.Types.Cylinder

        .Style = BradelinSimData.ToolShank.Styles.Custom
        .Geometry00 = _ToolLength
        .Geometry01 = _Diameter
        .Geometry02 = 0
        .Geometry03 = 0
        .Geometry04 = 0
        .Geometry05 = 0
        .Geometry06 = 0
        .Geometry07 = 0
        .Geometry08 = 0
      End With
#End Region
    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
End Class
'======================================================================================================
Public Class MillShankCylindrical
  Inherits IMillShank
  '====================================================================================================
#Region "Constructors"
  Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)
    MyBase.New(Document, Machine, Tool)
    Try
    Catch ex As Exception
      Throw
    End Try
  End Sub
  '========================================================================================
  Protected Overrides Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)
    Try
      ' A cylinder needs only the shared length and diameter, so nothing more is read.
      MyBase._SetGeometries(Tool)

      Dim Tech As Technology = CType(Tool, Technology)

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
#Region "BradelinTool"
  Public Overrides Sub SetBradelinTool(ByRef BradelinTool As BradelinSimData.Tool)
    Try
      MyBase.SetBradelinTool(BradelinTool)
#Region "Legacy Geometries"
      With BradelinTool.Shank
        ' Example: with ToolLength 100 and ShankDiameter 20, Geometry00 becomes 100, Geometry01
        ' becomes 20, and slots 02 through 08 are 0.
        .Type = BradelinSimData.ToolShank.Types.Cylinder

        .Style = BradelinSimData.ToolShank.Styles.Custom
        .Geometry00 = _ToolLength
        .Geometry01 = _Diameter
        .Geometry02 = 0
        .Geometry03 = 0
        .Geometry04 = 0
        .Geometry05 = 0
        .Geometry06 = 0
        .Geometry07 = 0
        .Geometry08 = 0
      End With
#End Region
    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
End Class
'======================================================================================================
Public Class MillShankReverseConical
  Inherits IMillShank
  '====================================================================================================
#Region "Member Variables"
  ''' <summary>
  ''' The same three sizes as in MillShankConical, read from the same parameter names. The two
  ''' classes share no code, so a change to one set of reads or fields must be repeated in the
  ''' other.
  ''' </summary>
  Protected _TopDiameter As Double
  Protected _BottomLength As Double
  Protected _Angle As Double
#End Region
  '====================================================================================================
#Region "Properties"
  Public Property TopDiameter() As Double
    Get
      Return _TopDiameter
    End Get
    Set(Value As Double)
      _TopDiameter = Value
    End Set
  End Property
  '========================================================================================
  Public Property BottomLength() As Double
    Get
      Return _BottomLength
    End Get
    Set(Value As Double)
      _BottomLength = Value
    End Set
  End Property
  '========================================================================================
  Public Property Angle() As Double
    Get
      Return _Angle
    End Get
    Set(Value As Double)
      _Angle = Value
    End Set
  End Property
#End Region
  '====================================================================================================
#Region "Constructors"
  Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)
    MyBase.New(Document, Machine, Tool)
    Try
    Catch ex As Exception
      Throw
    End Try
  End Sub
  '========================================================================================
  Protected Overrides Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)
    Try
      ' The base call must come first so that the shared fields are set before the taper sizes are
      ' read.
      MyBase._SetGeometries(Tool)
      Dim Tech As Technology = CType(Tool, Technology)
      _TopDiameter = Tech("ShankTopDiameter").Value
      _BottomLength = Tech("ShankBottomLength").Value
      _Angle = Tech("ShankAngle").Value

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
#Region "Bradelin Tool"
  Public Overrides Sub SetBradelinTool(ByRef BradelinTool As BradelinSimData.Tool)
    Try
      MyBase.SetBradelinTool(BradelinTool)
#Region "Legacy Geometries"
      ' Geometry 00: Total tool length 
      ' Geometry 01: Len1 - Spindle nose to diameter change
      ' Geometry 02 Len2 - Diameter change to bottom of tool 
      ' Geometry 03: Diameter at intersection with tool length 
      ' Geometry 04: Angle of taper. Straight = 0 
      ' Geometry 05: Diameter at bottom of taper
      ' SpindleAttach It is open to the user to specify if a cylindrical
      ' section is added between the bottom of the taper and the tool length
      ' if top of taper is larger than tool length diameter. The length of the
      ' cylindrical section is determined by the angle of the taper
      With BradelinTool.Shank
        ' Uses the same Cone type and slot layout as MillShankConical, and differs only in the
        ' sign of Geometry04.
        .Type = BradelinSimData.ToolShank.Types.Cone

        .Style = BradelinSimData.ToolShank.Styles.Custom
        .Geometry00 = _ToolLength
        .Geometry01 = _TopDiameter
        .Geometry02 = _BottomLength
        .Geometry03 = _Diameter
        ' Example: a ShankAngle of 5 is sent as -5, where MillShankConical would send 5 for the
        ' same tool. A zero angle gives zero either way, so with no taper both classes produce the
        ' same numbers.
        .Geometry04 = -1.0 * _Angle
        .Geometry05 = 0.0
        .Geometry06 = 0.0
        .Geometry07 = 0.0
        .Geometry08 = 0.0
      End With
#End Region

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region
  '====================================================================================================
End Class
