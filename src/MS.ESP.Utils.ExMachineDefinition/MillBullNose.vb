' Models a bull-nose mill: diameter, cutting length and corner radius are read from the tool's
' technology parameters during construction and later written into a MoriSimData tool record.
' SetMoriTool uses only these cached fields, so the record reflects the values read at
' construction unless the properties are changed afterwards.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.PathUtilities

Public Class MillBullNose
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

        ' The fields are already filled here, since the base constructor dispatches to this
        ' class's _SetGeometries override.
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
            ' Each value goes through CType to Double; a non-numeric parameter throws and is
            ' rethrown by the Catch.
            _ToolRadius = CType(Technology("ToolRadius").Value, Double)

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
                ' Same slot layout as the boring bar: diameter, corner radius, fixed 180, zero,
                ' cutting length, zero. Example: diameter 10, radius 1 and cutting length 25 write
                ' 10, 1, 180, 0, 25, 0 into Geometry00 to Geometry05.
                .ToolName = VB.Utils.MoriSimData.Tool.ToolNames.Common6
                .Geometry00 = _ToolDiameter
                .Geometry01 = _ToolRadius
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
