' Describes a lathe grooving tool. _SetGeometries caches the holder style, tool nose compensation
' and control edge from the tool's technology parameters. _SetToolNoseCompensationPoint combines
' them into a unit direction and rotates it by _ToolOrientationMatrix, and _SetMoriTool picks a
' simulation tool name from the holder shape and the mount direction. The compensation point is
' only correct if _SetGeometries has run first and _ToolOrientationMatrix already holds the tool
' orientation.
Imports MS.VB.Utils.MathUtilities

#Region " ===== LatheGroove ================================================================================"

Public Class LatheGroove
    Inherits ILatheTool

#Region " ----- Properties -----------------------------------------------------------------------"

    ' The holder style
    Protected _HolderStyle As EspritConstants.espHolderStyle
    Public Property HolderStyle() As EspritConstants.espHolderStyle
        Get
            Return _HolderStyle
        End Get
        Set(ByVal value As EspritConstants.espHolderStyle)
            _HolderStyle = value
        End Set
    End Property

    ' The tool nose compensation
    Protected _ToolNoseCompensation As EspritConstants.espGrooveToolCompensation
    ''' <summary>
    ''' None gives a zero compensation point; every other value falls through to the holder-style
    ''' and control-edge table.
    ''' </summary>
    Public Property ToolNoseCompensation() As EspritConstants.espGrooveToolCompensation
        Get
            Return _ToolNoseCompensation
        End Get
        Set(ByVal value As EspritConstants.espGrooveToolCompensation)
            _ToolNoseCompensation = value
        End Set
    End Property

    ' The control edge
    Protected _ControlEdge As EspritConstants.espGrooveToolControlEdge
    Public Property ControlEdge() As EspritConstants.espGrooveToolControlEdge
        Get
            Return _ControlEdge
        End Get
        Set(ByVal value As EspritConstants.espGrooveToolControlEdge)
            _ControlEdge = value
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
            ' The base reads its shared parameters first, so this override only adds the three
            ' groove fields.
            MyBase._SetGeometries(Tool)

            Technology = CType(Tool, EspritTechnology.Technology)

            ' Each parameter value is assigned straight to an enum field. A value that cannot be
            ' converted raises an exception, which the Catch rethrows.
            _HolderStyle = Technology("HolderStyle").Value
            _ToolNoseCompensation = Technology("ToolNoseCompensation").Value
            _ControlEdge = Technology("ControlEdge").Value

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
            ' Every non-zero vector below has length 1: each component is ±1/√2 ≈ ±0.7071 and 0.5
            ' + 0.5 = 1, so the point is a 45 degree direction in the XZ plane.
            Select Case _ToolNoseCompensation
                Case EspritConstants.espGrooveToolCompensation.espGrooveToolCompensationNone
                    ToolPoint = New XYZ(0, 0, 0)

                Case Else
                    ' espLeft25 and espRight46 share one pair of directions, and every other
                    ' holder style lands in the Else branch, not only the two named there.
                    ' Example: espLeft25 with a front control edge gives (0.7071, 0, 0.7071).
                    If _HolderStyle = EspritConstants.espHolderStyle.espLeft25 Or _
                        _HolderStyle = EspritConstants.espHolderStyle.espRight46 Then

                        If _ControlEdge = EspritConstants.espGrooveToolControlEdge.espGrooveToolControlEdgeFront Then   '< eine Richtung
                            ToolPoint = New XYZ(1 / Math.Sqrt(2), 0, 1 / Math.Sqrt(2))
                        Else
                            ' A non-front control edge takes the corner opposite the front
                            ' edge's: (-0.7071, 0, -0.7071) here.
                            ToolPoint = New XYZ(-1 / Math.Sqrt(2), 0, -1 / Math.Sqrt(2))
                        End If
                    Else     'espLeft46  espRight25
                        ' This branch flips the X sign of the branch above: a front edge gives
                        ' (-0.7071, 0, 0.7071), and any other edge gives (0.7071, 0, -0.7071).
                        If _ControlEdge = EspritConstants.espGrooveToolControlEdge.espGrooveToolControlEdgeFront Then
                            ToolPoint = New XYZ(-1 / Math.Sqrt(2), 0, 1 / Math.Sqrt(2))
                        Else
                            ToolPoint = New XYZ(1 / Math.Sqrt(2), 0, -1 / Math.Sqrt(2))
                        End If
                    End If

            End Select

            ' Multiplying by _ToolOrientationMatrix makes the stored point follow the tool's
            ' orientation instead of the local holder frame.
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
            ' The base call runs first, so the ToolName chosen below replaces whatever it set.
            MyBase._SetMoriTool(MoriTool)

            '// find out whether it is a round or non-round cutter
            '// cheat here, non-round = optimize = column style = column cutter
            IsRound = _Holder.IsRound

            ' A round holder always becomes BoringBar_Common2, whatever the mount direction.
            If IsRound = True Then
                MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.BoringBar_Common2
            Else
                ' Right, left and their centered variants map to BoringBar_Common3; any other
                ' value from _GetMoriMountDirection maps to GroovingTool_Common01.
                Select Case _GetMoriMountDirection()
                    Case VB.Utils.MoriSimData.Tool.MountDirections.espMountRight, _
                            VB.Utils.MoriSimData.Tool.MountDirections.Right_Centered, _
                            VB.Utils.MoriSimData.Tool.MountDirections.espMountLeft, _
                            VB.Utils.MoriSimData.Tool.MountDirections.Left_Centered
                        MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.BoringBar_Common3
                    Case Else
                        MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.GroovingTool_Common01
                End Select
            End If

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

#End Region ' Methods

End Class

#End Region ' LatheGroove ===============================================================================
