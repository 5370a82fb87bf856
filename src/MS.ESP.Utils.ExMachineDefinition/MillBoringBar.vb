' Models a milling boring bar: diameter, cutting length, corner radius and bar type are read from
' the tool's technology parameters during construction and later written into a MoriSimData tool
' record. The bar type decides the tool name, while the geometry slots are filled the same way for
' both handled types.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.PathUtilities

Public Class MillBoringBar
    Inherits IMillCutter

#Region " ----- Properties -----------------------------------------------------------------------"

    ' The Type of the Boring Bar
    Protected _BoringBarType As EspritConstants.espToolMillBoringBarType
    Public Property BoringBarType() As EspritConstants.espToolMillBoringBarType
        Get
            Return _BoringBarType
        End Get
        Set(ByVal value As EspritConstants.espToolMillBoringBarType)
            _BoringBarType = value
        End Set
    End Property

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

    ' The tool radius
    Protected _ToolRadius As Double
    Public Property ToolRadius() As Double
        Get
            Return _ToolRadius
        End Get
        Set(ByVal value As Double)
            _ToolRadius = value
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

        ' The fields are already set when this runs, because the base constructor calls the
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

            _ToolDiameter = CType(Technology("ToolDiameter").Value, Double)
            _CuttingLength = CType(Technology("CuttingLength").Value, Double)
            _ToolRadius = CType(Technology("ToolRadius").Value, Double)
            ' Goes through the BoringBarType property, whose setter only stores _BoringBarType, so
            ' the effect is the same as the field assignments above.
            BoringBarType = Technology("BoringBarType").Value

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
                ' Only two bar types are handled: None gives BoringBar_Common2 and
                ' WithoutControlEdge gives BoringBar_Common3. Any other type sets nothing here, so
                ' ToolName and the geometry slots stay as they were when the method was called.
                Select Case _BoringBarType
                    Case EspritConstants.espToolMillBoringBarType.espMillBoringBarTypeNone       ' 0
                        .ToolName = VB.Utils.MoriSimData.Tool.ToolNames.BoringBar_Common2
                        .Geometry00 = _ToolDiameter
                        ' Unlike the ball mill, the corner radius is passed in Geometry01, while
                        ' Geometry02 keeps the fixed 180.
                        .Geometry01 = _ToolRadius
                        .Geometry02 = 180                   ' .CuttingEdgeAngle
                        .Geometry03 = 0
                        .Geometry04 = _CuttingLength
                        .Geometry05 = 0
                    ' The geometry is written exactly as in the None case; only the tool name
                    ' differs.
                    Case EspritConstants.espToolMillBoringBarType.espMillBoringBarTypeWithoutControlEdge     ' 1 = shaft
                        .ToolName = VB.Utils.MoriSimData.Tool.ToolNames.BoringBar_Common3
                        .Geometry00 = _ToolDiameter
                        .Geometry01 = _ToolRadius
                        .Geometry02 = 180                   ' .CuttingEdgeAngle
                        .Geometry03 = 0
                        .Geometry04 = _CuttingLength
                        .Geometry05 = 0

                End Select

            End With ' MoriTool

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' Methods

End Class
