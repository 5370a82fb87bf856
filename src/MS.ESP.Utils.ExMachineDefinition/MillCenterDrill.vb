' Models a center drill: diameter, tip angle, cutting length and tip depth are read from the
' tool's technology parameters during construction. SetMoriTool later writes the cached diameter,
' tip angle and tip depth into a MoriSimData tool record under the Common1 tool name.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.PathUtilities

Public Class MillCenterDrill
    Inherits IMillCutter

#Region " ----- Properties -----------------------------------------------------------------------"

    ' The tool diameter
    Protected _ToolDiameter As Double
    Public Property ToolDiameter() As Double
        Get
            Return _ToolDiameter
        End Get
        Set(ByVal value As Double)
            _ToolDiameter = value
        End Set
    End Property

    ' The tip angle
    Protected _TipAngle As Double
    Public Property TipAngle() As Double
        Get
            Return _TipAngle
        End Get
        Set(ByVal value As Double)
            _TipAngle = value
        End Set
    End Property

    ' The cutting length
    Protected _CuttingLength As Double
    Public Property CuttingLength() As Double
        Get
            Return _CuttingLength
        End Get
        Set(ByVal value As Double)
            _CuttingLength = value
        End Set
    End Property

    ' The tip depth
    Protected _TipDepth As Double
    Public Property TipDepth() As Double
        Get
            Return _TipDepth
        End Get
        Set(ByVal value As Double)
            _TipDepth = value
        End Set
    End Property

#End Region ' Properties

#Region " ----- Methods --------------------------------------------------------------------------"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Machine"></param>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef Document As Esprit.Document, ByRef Machine As IMachine, _
        ByRef Tool As EspritTechnology.Tool)

        ' The four fields are already set here, because the base constructor runs this class's
        ' _SetGeometries override.
        MyBase.New(Document, Machine, Tool)

        Try

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the geometry properties from the tool
    ''' </summary>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub _SetGeometries(ByRef Tool As EspritTechnology.Tool)

        Dim Technology As EspritTechnology.Technology

        Try
            MyBase._SetGeometries(Tool)

            Technology = CType(Tool, EspritTechnology.Technology)

            ' Each of the four reads converts with CType to Double; a non-numeric value throws and
            ' the Catch rethrows it.
            _ToolDiameter = CType(Technology("ToolDiameter").Value, Double)
            _TipAngle = CType(Technology("TipAngle").Value, Double)
            _CuttingLength = CType(Technology("CuttingLength").Value, Double)
            _TipDepth = CType(Technology("TipDepth").Value, Double)

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the MoriTool properties for the simulation
    ''' </summary>
    ''' <param name="MoriTool"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetMoriTool(ByRef MoriTool As VB.Utils.MoriSimData.Tool)

        Try
            MyBase.SetMoriTool(MoriTool)

            With MoriTool
                .ToolName = VB.Utils.MoriSimData.Tool.ToolNames.Common1
                ' Example: diameter 6, tip angle 90 and tip depth 3 write 6, 0, 90, 0, 3, 0 into
                ' Geometry00 to Geometry05.
                .Geometry00 = _ToolDiameter
                .Geometry01 = 0
                ' The tip angle takes the slot the other mills fill with a fixed 180, and
                ' Geometry04 below gets the tip depth rather than the cutting length.
                .Geometry02 = _TipAngle
                .Geometry03 = 0
                .Geometry04 = _TipDepth
                .Geometry05 = 0

            End With ' MoriTool

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' Methods

End Class
