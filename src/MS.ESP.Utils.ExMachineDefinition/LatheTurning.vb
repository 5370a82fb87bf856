Imports MS.VB.Utils.MathUtilities

#Region " ===== LatheTurning =================================================================================="

''' <summary>
''' Turning tool on a lathe. It adds a touch-off angle that becomes the simulation B-axis angle
''' on B-axis tool spindles.
''' </summary>
Public Class LatheTurning
    Inherits ILatheTool

#Region " ----- Properties -----------------------------------------------------------------------"
    ' The tool nose compensation
    Protected _ToolNoseCompensation As EspritConstants.espInsertToolCompensation
    Public Property ToolNoseCompensation() As EspritConstants.espInsertToolCompensation
        Get
            Return _ToolNoseCompensation
        End Get
        Set(ByVal value As EspritConstants.espInsertToolCompensation)
            _ToolNoseCompensation = value
        End Set
    End Property

    ' The TouchOffAngle
    Protected _TouchOffAngle As Double
    Public Property TouchOffAngle() As Double
        Get
            Return _TouchOffAngle
        End Get
        Set(ByVal value As Double)
            _TouchOffAngle = value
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
            MyBase._SetGeometries(Tool)

            Technology = CType(Tool, EspritTechnology.Technology)

            _ToolNoseCompensation = Technology("ToolNoseCompensation").Value
            ' The touch-off angle is kept as read. It only takes effect through
            ' _GetMoriBAxisAngle.
            _TouchOffAngle = Technology("TouchOffAngle").Value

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
            ' None and unlisted modes give no offset. Shift45CW gives (-0.7071, 0, -0.7071),
            ' and ShiftZ gives (-1, 0, 0), before rotation by the orientation matrix.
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

            ' The rotation into the machine frame needs _ToolOrientationMatrix set before this
            ' method runs.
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
            MyBase._SetMoriTool(MoriTool)

            '// find out whether it is a round or non-round cutter
            '// cheat here, non-round = optimize = column style = column cutter
            IsRound = _Holder.IsRound

            ' Round holders get ColumnTurningTool_Common02. Non-round left or right mounts,
            ' including centred ones, get ColumnStyleTurningTool_Common02, and any other mount
            ' gets Common1.
            If IsRound = True Then
                MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.ColumnTurningTool_Common02     '   16000
            Else

                Select Case _GetMoriMountDirection()
                    Case VB.Utils.MoriSimData.Tool.MountDirections.espMountRight, _
                            VB.Utils.MoriSimData.Tool.MountDirections.Right_Centered, _
                            VB.Utils.MoriSimData.Tool.MountDirections.espMountLeft, _
                            VB.Utils.MoriSimData.Tool.MountDirections.Left_Centered
                        MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.ColumnStyleTurningTool_Common02   '= 17000
                    Case Else
                        MoriTool.ToolName = VB.Utils.MoriSimData.Tool.ToolNames.Common1
                End Select
            End If

            ' Set after the tool name. A subclass can change the angle by overriding
            ' _GetMoriBAxisAngle.
            MoriTool.BAxisAngle = _GetMoriBAxisAngle()

        Catch ex As System.Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Caclulates the B axis angle for Mori CTX beta
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' This adds the touch off angle to the B axis angle. It only notices a change if
    ''' the B axis angle will slightly differ from the angle of the tool holder in Esprit.
    ''' </remarks>
    Protected Overridable Function _GetMoriBAxisAngle() As Double
        ' Returns the touch-off angle only when the head carrying this tool is a lathe head of
        ' type LatheBAxisToolSpindle, and 0 for every other head. For example, a TouchOffAngle
        ' of 5 gives a B-axis angle of 5 on such a spindle and 0 anywhere else.
        Dim NCAngle As Double
        Dim Head As IHead

        ' 0 is the result whenever either head check fails.
        NCAngle = 0

        Try
            Head = _Machine.GetHead(_ToolID)
            If Head.Type = IHead.Types.LatheHead Then
                ' The cast to ILatheHead is reached only after Type has reported LatheHead.
                If CType(Head, ILatheHead).LatheHeadType = ILatheHead.LatheHeadTypes.LatheBAxisToolSpindle Then
                    NCAngle = _TouchOffAngle
                End If
            End If

        Catch ex As System.Exception
            Throw

        End Try

        Return NCAngle
    End Function

#End Region ' Methods

End Class

#End Region ' LatheTurning ==============================================================================
