' Models a lathe B-axis tool spindle. It fixes its ESPRIT frame to U=(0,0,-1), V=(0,1,0),
' W=(1,0,0), supplies the B-axis images, and translates lathe tool orientation and tool nose
' geometry into the simulator's mount direction and imaginary tool nose point codes. Create is
' reached from ILatheHead.Create and substitutes NTToolSpindle for a fixed list of post types. The
' nose point and mount direction methods both read the holder's IsRound flag to choose between two
' tool frames.
Imports System.Collections.Generic
Imports System.Drawing
Imports MS.VB.Utils
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.ESPRITUtilities
Imports EspritConstants

Public Class LatheBAxisToolSpindle
    Inherits ILatheHead

    ''' <summary>
    ''' The post type name is compared against six exact strings. A match returns NTToolSpindle; any
    ''' other name falls through to a plain LatheBAxisToolSpindle.
    ''' </summary>
    Public Shared Shadows Function Create(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer) As LatheBAxisToolSpindle
        Try
            Dim postType As String = MachineSetupUtilities.GetPostTypeName(Document)
            If postType = "NT-S" OrElse _
               postType = "NT-SZ" OrElse _
                postType = "NT1000-W" OrElse _
                postType = "NT-1000WZ" OrElse _
                postType = "NT1000-S" OrElse _
                postType = "NT-1000SZ" Then
                Return New NTToolSpindle(Document, Machine, HeadID)
            End If
            Return New LatheBAxisToolSpindle(Document, Machine, HeadID)

        Catch ex As System.Exception
            Throw
        End Try
    End Function

    Public Sub New(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer)
        MyBase.New(Document, Machine, HeadID)
        _LatheHeadType = ILatheHead.LatheHeadTypes.LatheBAxisToolSpindle
    End Sub

    ''' <summary>
    ''' The base read fills _Name from the turret at _HeadID first. The frame is set afterwards
    ''' through the overridable _SetOrientation, so an override in a subclass takes effect here.
    ''' </summary>
    Protected Overrides Sub _ReadParameters(ByRef Document As ESPRIT.Document)
        MyBase._ReadParameters(Document)

        Try
            _SetOrientation(Document)
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Overridable so that subclasses can supply their own frame. The round-holder frame in
    ''' GetBradelinImaginaryToolNosePoint uses these same axes.
    ''' </summary>
    Protected Overridable Sub _SetOrientation(ByRef Document As ESPRIT.Document)
        Try
            ' The axes form a right-handed frame: U x V = (0,0,-1) x (0,1,0) = (1,0,0) = W. Only
            ' the _ESPRITOrientation vectors are assigned by this method.
            _ESPRITOrientationU.SetXYZ(0.0, 0.0, -1.0)
            _ESPRITOrientationV.SetXYZ(0.0, 1.0, 0.0)
            _ESPRITOrientationW.SetXYZ(1.0, 0.0, 0.0)
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    Public Overrides Function GetStationDefaultImage() As Image
        Return My.Resources.BAxisToolSpindleStationDefault
    End Function
    Public Overrides Function GetStationUnMountImage() As Image
        Return My.Resources.BAxisToolSpindleStationUnMount
    End Function

    Public Overrides Function GetStationAttachPositionImage() As Image
        Return My.Resources.BAxisToolSpindleStationAttachPosition
    End Function

    ''' <summary>
    ''' The model image reuses the station default resource.
    ''' </summary>
    Public Overrides Function GetStationModelImage() As Image
        Return My.Resources.BAxisToolSpindleStationDefault
    End Function

    Public Overrides Function GetToolDefaultImage() As Image
        Return My.Resources.BAxisToolSpindleToolDefault
    End Function
    Public Overrides Function GetToolAttachPositionImage() As Image
        Return My.Resources.BAxisToolSpindleToolAttachPosition
    End Function

    Public Overrides Function GetToolHolderDefaultImage() As Image
        Return My.Resources.BAxisToolSpindleToolHolderDefault
    End Function
    Public Overrides Function GetToolHolderAttachPositionImage() As Image
        Return My.Resources.BAxisToolSpindleToolHolderAttachPosition
    End Function

    Public Overrides Function GetToolOffsetDefaultImage() As Image
        Return My.Resources.BAxisToolSpindleToolOffsetDefault
    End Function
    Public Overrides Function GetToolOffsetAttachPositionImage() As Image
        Return My.Resources.BAxisToolSpindleToolOffsetAttachPosition
    End Function

    ''' <summary>
    ''' Maps the tool's W and U axes to a mount direction by comparing single components with +1 or
    ''' -1 within 1e-6. With W along +X, U.Z of +1 gives Z for square holders and U for round ones,
    ''' and U.Z of -1 gives Z_ or W_. With W along -Z, U.X of -1 gives W and +1 gives W_. With W
    ''' along +Z, U.X of -1 gives U_ and +1 gives U. Any orientation matching none of these keeps
    ''' the initial Z.
    ''' </summary>
    Protected Overrides Function _GetLatheBradelinMountDirection(ByRef Tool As ILatheTool) As BradelinSimData.Tool.MountDirections
        Dim mountDirection As BradelinSimData.Tool.MountDirections = BradelinSimData.Tool.MountDirections.Z 'Note: Just for initialization.

        Dim toolOrientationU As New XYZ(1.0, 0.0, 0.0)
        Dim toolOrientationW As New XYZ(0.0, 0.0, 1.0)
        Try

            Tool.OrientationU.CopyTo(toolOrientationU)
            Tool.OrientationW.CopyTo(toolOrientationW)
            If CommonMath.IsEqual(toolOrientationW.X, -1.0, 0.000001) Then
                If CommonMath.IsEqual(toolOrientationU.Z, -1.0, 0.000001) Then
                ElseIf CommonMath.IsEqual(toolOrientationU.Z, 1.0, 0.000001) Then
                End If
            ElseIf CommonMath.IsEqual(toolOrientationW.X, 1.0, 0.000001) Then
                If CommonMath.IsEqual(toolOrientationU.Z, 1.0, 0.000001) Then
                    If Not Tool.Holder.IsRound Then
                        mountDirection = BradelinSimData.Tool.MountDirections.Z
                    Else
                        mountDirection = BradelinSimData.Tool.MountDirections.U
                    End If
                ElseIf CommonMath.IsEqual(toolOrientationU.Z, -1.0, 0.000001) Then
                    If Not Tool.Holder.IsRound Then
                        mountDirection = BradelinSimData.Tool.MountDirections.Z_
                    Else
                        mountDirection = BradelinSimData.Tool.MountDirections.W_
                    End If
                End If
            ElseIf CommonMath.IsEqual(toolOrientationW.Z, -1.0, 0.000001) Then
                If CommonMath.IsEqual(toolOrientationU.X, -1.0, 0.000001) Then
                    mountDirection = BradelinSimData.Tool.MountDirections.W

                ElseIf CommonMath.IsEqual(toolOrientationU.X, 1.0, 0.000001) Then
                    mountDirection = BradelinSimData.Tool.MountDirections.W_

                End If
            ElseIf CommonMath.IsEqual(toolOrientationW.Z, 1.0, 0.000001) Then
                If CommonMath.IsEqual(toolOrientationU.X, -1.0, 0.000001) Then
                    mountDirection = BradelinSimData.Tool.MountDirections.U_

                ElseIf CommonMath.IsEqual(toolOrientationU.X, 1.0, 0.000001) Then
                    mountDirection = BradelinSimData.Tool.MountDirections.U
                End If
            End If


        Catch ex As System.Exception
            Throw
        End Try

        Return mountDirection
    End Function
    ''' <summary>
    ''' Classifies where the tool nose compensation point lies in the holder's local frame. It
    ''' returns a code from 1 to 9, or 0 for non-lathe tools and for points that match no case.
    ''' </summary>
    Public Overrides Function GetBradelinImaginaryToolNosePoint(ByRef Tool As ITool) As Integer
        Dim bradelinToolNosePoint As Integer = 0

        Dim latheTool As ILatheTool

        Dim toolU As New XYZ(1.0, 0.0, 0.0)
        Dim toolV As New XYZ(0.0, 1.0, 0.0)
        Dim toolW As New XYZ(0.0, 0.0, 1.0)

        Dim espritCoordSystemToLocalCoordSystemMatrix As Matrix4x4

        Try
            If Tool.Type = ITool.Types.LatheTool Then
                latheTool = CType(Tool, ILatheTool)
                If Not latheTool.Holder.IsRound Then
                    toolU.SetXYZ(1.0, 0.0, 0.0)
                    toolV.SetXYZ(0.0, 1.0, 0.0)
                    toolW.SetXYZ(0.0, 0.0, 1.0)
                Else
                    toolU.SetXYZ(0.0, 0.0, -1.0)
                    toolV.SetXYZ(0.0, 1.0, 0.0)
                    toolW.SetXYZ(1.0, 0.0, 0.0)
                End If
                ' The point is expressed in the frame built from toolU and toolV, and only its X
                ' and Z components decide the code.
                espritCoordSystemToLocalCoordSystemMatrix = Matrix4x4.CreateTransformMatrixToLocalCoord(toolU, toolV, Nothing)
                Dim toolNoseCenterPosition As XYZ = _
                    Matrix4x4.Multiply(espritCoordSystemToLocalCoordSystemMatrix, latheTool.ToolNoseCompensationPoint)


                ' Codes 1 to 4 are the diagonal unit positions, where each component is ±1/√2 ≈
                ' ±0.70710678. (X,Z) of (+,+) gives 1, (+,-) gives 2, (-,-) gives 3 and (-,+)
                ' gives 4. The tolerance is 1e-6, so a point at 0.7071 (off by about 6.8e-6)
                ' matches nothing and gives 0.
                If CommonMath.IsEqual(toolNoseCenterPosition.Z, 1.0 / System.Math.Sqrt(2), 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, 1.0 / System.Math.Sqrt(2), 0.000001) Then
                    bradelinToolNosePoint = 1

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, -1.0 / System.Math.Sqrt(2), 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, 1.0 / System.Math.Sqrt(2), 0.000001) Then
                    bradelinToolNosePoint = 2

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, -1.0 / System.Math.Sqrt(2), 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, -1.0 / System.Math.Sqrt(2), 0.000001) Then
                    bradelinToolNosePoint = 3

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, 1.0 / System.Math.Sqrt(2), 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, -1.0 / System.Math.Sqrt(2), 0.000001) Then
                    bradelinToolNosePoint = 4

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, 1.0, 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, 0.0, 0.000001) Then

                    ' This branch and the next three test unit points on the axes: Z=+1 gives 5,
                    ' X=+1 gives 6, Z=-1 gives 7 and X=-1 gives 8. Both components at zero gives
                    ' 9.
                    bradelinToolNosePoint = 5

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, 0.0, 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, 1.0, 0.000001) Then

                    bradelinToolNosePoint = 6

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, -1.0, 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, 0.0, 0.000001) Then

                    bradelinToolNosePoint = 7

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, 0.0, 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, -1.0, 0.000001) Then

                    bradelinToolNosePoint = 8

                ElseIf CommonMath.IsEqual(toolNoseCenterPosition.Z, 0.0, 0.000001) AndAlso _
                    CommonMath.IsEqual(toolNoseCenterPosition.X, 0.0, 0.000001) Then

                    bradelinToolNosePoint = 9

                End If

            End If
        Catch ex As System.Exception
            Throw
        End Try
        Return bradelinToolNosePoint
    End Function

    ''' <summary>
    ''' Returns 1 for any lathe tool and 0 otherwise, regardless of tool geometry.
    ''' </summary>
    Public Overrides Function GetBradelinM436SP(ByRef Tool As ITool) As Integer
        Dim bradelinM436SP As Integer = 0
        Try
            If Tool.Type = ITool.Types.LatheTool Then
                bradelinM436SP = 1
            End If
        Catch ex As System.Exception
            Throw
        End Try
        Return bradelinM436SP
    End Function
End Class
