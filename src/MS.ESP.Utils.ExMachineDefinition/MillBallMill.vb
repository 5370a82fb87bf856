' Models a ball mill: its diameter and cutting length are read from the tool's technology
' parameters during construction and later written into a MoriSimData tool record. SetMoriTool
' uses only these cached fields, so the record reflects the values read at construction unless the
' properties are changed afterwards.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.PathUtilities

Public Class MillBallMill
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

        ' MyBase.New already runs this class's _SetGeometries override, so both fields are filled
        ' before this empty body runs.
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

            ' CType turns the parameter value into a Double; a non-numeric value throws, and the
            ' Catch rethrows it.
            _ToolDiameter = CType(Technology("ToolDiameter").Value, Double)
            _CuttingLength = CType(Technology("CuttingLength").Value, Double)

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
                ' All six geometry slots are written: diameter in Geometry00, a fixed 180 in
                ' Geometry02, cutting length in Geometry04 and zero elsewhere, so no corner radius
                ' is passed for this shape. Example: diameter 8 and cutting length 20 write 8, 0,
                ' 180, 0, 20, 0.
                .ToolName = VB.Utils.MoriSimData.Tool.ToolNames.Common4

                .Geometry00 = _ToolDiameter
                .Geometry01 = 0
                .Geometry02 = 180                   ' .CuttingEdgeAngle
                .Geometry03 = 0
                .Geometry04 = _CuttingLength
                .Geometry05 = 0
            End With ' MoriTool

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' Methods

End Class
