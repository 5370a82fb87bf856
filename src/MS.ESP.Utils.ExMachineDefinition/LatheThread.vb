' Describes a lathe threading tool. _SetGeometries caches the tool nose compensation mode from the
' tool's technology parameters. _SetToolNoseCompensationPoint turns that mode into a unit
' direction rotated by _ToolOrientationMatrix, and _SetMoriTool picks a simulation tool name from
' the holder shape and mount direction. The mode must be cached before the compensation point is
' computed, because that method reads only the field.
Imports MS.VB.Utils.MathUtilities

#Region " ===== LatheThread ===================================================================================="

Public Class LatheThread
    Inherits ILatheTool

#Region " ----- Properties -----------------------------------------------------------------------"
    ' The tool nose compensation
    Protected _ToolNoseCompensation As EspritConstants.espInsertToolCompensation
    ''' <summary>
    ''' Only None, Shift45CW and ShiftZ are distinguished when the compensation point is built; any
    ''' other mode is treated like None.
    ''' </summary>
    Public Property ToolNoseCompensation() As EspritConstants.espInsertToolCompensation
        Get
            Return _ToolNoseCompensation
        End Get
        Set(ByVal value As EspritConstants.espInsertToolCompensation)
            _ToolNoseCompensation = value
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
            ' Base parameters are read first, so this override adds only the compensation mode.
            MyBase._SetGeometries(Tool)

            Technology = CType(Tool, EspritTechnology.Technology)

            ' Assigned straight to the enum field; a value that cannot be converted raises an
            ' exception that is rethrown.
            _ToolNoseCompensation = Technology("ToolNoseCompensation").Value

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the tool nose compensation point
    ''' </summary>
    ''' <param name="Document"></param>
    ''' <param name="Tool"></param>
    ''' <remarks>
    ''' copied from TurningInsert
    ''' </remarks>
    Protected Overrides Sub _SetToolNoseCompensationPoint(ByRef Document As Esprit.Document, _
        ByRef Tool As EspritTechnology.Tool)

        Dim ToolPoint As XYZ

        Try
            ' Shift45CW gives (-0.7071, 0, -0.7071), which has length 1 since 0.5 + 0.5 = 1.
            ' ShiftZ gives the unit vector (-1, 0, 0), while None and every unlisted mode give the
            ' origin.
            Select Case _ToolNoseCompensation
                Case EspritConstants.espInsertToolCompensation.espInsertToolCompensationNone
                    ToolPoint = New XYZ(0, 0, 0)

                Case EspritConstants.espInsertToolCompensation.espInsertToolCompensationShift45CW
                    ToolPoint = New XYZ(-1 / Math.Sqrt(2), 0, -1 / Math.Sqrt(2))

                Case EspritConstants.espInsertToolCompensation.espInsertToolCompensationShiftZ

                    ToolPoint = New XYZ(-1, 0, 0)

                Case Else
                    ToolPoint = New XYZ(0, 0, 0)
            End Select

            ' The local direction is multiplied by _ToolOrientationMatrix so the stored point
            ' follows the tool's orientation.
            _ToolNoseCompensationPoint = Matrix4x4.Multiply(_ToolOrientationMatrix, ToolPoint)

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

        Dim IsRound As Boolean

        Try
            ' Called first so the ToolName set below overrides whatever the base wrote.
            MyBase._SetMoriTool(MoriTool)

            '// find out whether it is a round or non-round cutter
            '// cheat here, non-round = optimize = column style = column cutter
            IsRound = _Holder.IsRound

            ' A round holder always becomes ColumnTurningTool_Common01, whatever the mount
            ' direction.
            If IsRound = True Then
                MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.ColumnTurningTool_Common01     '    6000
            Else
                ' Right, left and their centered variants give ColumnStyleThreadingTool_Common01;
                ' any other mount direction gives Threadingtool_Common01.
                Select Case _GetMoriMountDirection()
                    Case VB.Utils.MoriSimData.Tool.MountDirections.espMountRight, _
                            VB.Utils.MoriSimData.Tool.MountDirections.Right_Centered, _
                            VB.Utils.MoriSimData.Tool.MountDirections.espMountLeft, _
                            VB.Utils.MoriSimData.Tool.MountDirections.Left_Centered
                        MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.ColumnStyleThreadingTool_Common01       ' = 7000
                    Case Else
                        MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.Threadingtool_Common01
                End Select
            End If

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' Methods

End Class

#End Region ' LatheThread ===============================================================================
