Imports MS.VB.Utils.MathUtilities

#Region " ===== LatheUnknown =================================================================================="

''' <summary>
''' Lathe tool with no geometry of its own. It has no compensation offset and becomes a dummy
''' simulation tool.
''' </summary>
Public Class LatheUnknown
    Inherits ILatheTool

#Region " ----- Properties -----------------------------------------------------------------------"


#End Region ' Properties

#Region " ----- Methods --------------------------------------------------------------------------"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Machine"></param>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef Document As Esprit.Document, _
        ByRef Machine As IMachine, ByRef Tool As EspritTechnology.Tool)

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

            ' The cast still runs, so a tool that is not a Technology throws here even though
            ' no parameter is read.
            Technology = CType(Tool, EspritTechnology.Technology)


        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the tool nose compensation point
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Tool"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub _SetToolNoseCompensationPoint(ByRef Document As Esprit.Document, _
        ByRef Tool As EspritTechnology.Tool)

        Try
            ' The origin is set directly, without the orientation matrix, so it stays (0, 0,
            ' 0) for every tool orientation.
            _ToolNoseCompensationPoint = New XYZ(0, 0, 0)

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the MoriTool properties for the simulation
    ''' </summary>
    ''' <param name="MoriTool"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub _SetMoriTool(ByRef MoriTool As VB.Utils.MoriSimData.Tool)

        Try
            MyBase._SetMoriTool(MoriTool)

            With MoriTool
                ' The simulation tool is marked as a dummy. Common1 is the same name
                ' LatheTurning uses for non-column mounts.
                .IsDummy = True
                .ToolName = VB.Utils.MoriSimData.Tool.ToolNames.Common1

            End With ' MoriTool

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' Methods

End Class

#End Region ' LatheUnknown ==============================================================================
