' Models the lower lathe turret, reached from ITurret.Create for head ID 2. Its factory
' substitutes machine-specific subclasses by post type name. Its parameter read sets four
' orientation frames to the same fixed axes, a half turn about Z relative to the identity frame.
' The image getters return the lower-turret resource for each station, tool, holder and offset
' image kind.
Imports System.Drawing
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.ESPRITUtilities
Imports EspritConstants

Public Class LowerTurret
    Inherits ITurret

    ''' <summary>
    ''' Three post type names give NTLowerTurret, and three further single names each give one of
    ''' the NZX Turret2 classes. The compared strings are all distinct, so at most one test can
    ''' match and their order does not change the result. Any other name yields a plain LowerTurret.
    ''' </summary>
    Public Shared Shadows Function Create(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer) As ITurret
        Try
            Dim postType As String = MachineSetupUtilities.GetPostTypeName(Document)
            If postType = "NT-SZ" OrElse _
                postType = "NT1000-WZ" OrElse _
                postType = "NT1000-SZ" Then
                Return New NTLowerTurret(Document, Machine, HeadID)
            End If
            If postType = "NZX-S" Then
                Return New NZXSTurret2(Document, Machine, HeadID)
            End If
            If postType = "NZX-ST" Then
                Return New NZXSTTurret2(Document, Machine, HeadID)
            End If
            If postType = "NZX" Then
                Return New NZXTurret2(Document, Machine, HeadID)
            End If
            Return New LowerTurret(Document, Machine, HeadID)
        Catch ex As System.Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' By this point the base constructors have set _Type to LatheHead, _LatheHeadType to Turret
    ''' and _IsTurret to True; this line only adds the lower turret kind.
    ''' </summary>
    Public Sub New(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer)
        MyBase.New(Document, Machine, HeadID)
        _TurretType = ITurret.TurretTypes.LowerTurret
    End Sub

    ''' <summary>
    ''' The base read takes the name from the turret at _HeadID, and the frames are assigned after
    ''' it.
    ''' </summary>
    Protected Overrides Sub _ReadParameters(ByRef Document As ESPRIT.Document)
        MyBase._ReadParameters(Document)
        Try

            _SetOrientation(Document)
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    Protected Overridable Sub _SetOrientation(ByRef Document As ESPRIT.Document)
        Try
            ' U=(-1,0,0), V=(0,-1,0), W=(0,0,1) stays right-handed: U x V = (0,0,1) = W. The same
            ' three axes are written into the ESPRIT, tool position and mill mount direction
            ' frames, so all four frames agree for this turret.
            _OrientationU.SetXYZ(-1.0, 0.0, 0.0)
            _OrientationV.SetXYZ(0.0, -1.0, 0.0)
            _OrientationW.SetXYZ(0.0, 0.0, 1.0)

            _ESPRITOrientationU.SetXYZ(-1.0, 0.0, 0.0) 'Note: Just to make the Culculation more concise.
            _ESPRITOrientationV.SetXYZ(0.0, -1.0, 0.0) 'Note: Just to make the Culculation more concise.
            _ESPRITOrientationW.SetXYZ(0.0, 0.0, 1.0) 'Note: Just to make the Culculation more concise.

            _ToolPositionOrientationU.SetXYZ(-1.0, 0.0, 0.0) 'Note: Just to make the Culculation more concise.
            _ToolPositionOrientationV.SetXYZ(0.0, -1.0, 0.0) 'Note: Just to make the Culculation more concise.
            _ToolPositionOrientationW.SetXYZ(0.0, 0.0, 1.0) 'Note: Just to make the Culculation more concise.

            _MillBradelinMountDirectionU.SetXYZ(-1.0, 0.0, 0.0) 'Note: Just to make the Culculation more concise.
            _MillBradelinMountDirectionV.SetXYZ(0.0, -1.0, 0.0) 'Note: Just to make the Culculation more concise.
            _MillBradelinMountDirectionW.SetXYZ(0.0, 0.0, 1.0) 'Note: Just to make the Culculation more concise.

        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    Public Overrides Function GetStationDefaultImage() As Image
        Return My.Resources.LowerTurretStationDefault
    End Function
    Public Overrides Function GetStationUnMountImage() As Image
        Return My.Resources.LowerTurretStationUnMount
    End Function

    Public Overrides Function GetStationAttachPositionImage() As Image
        Return My.Resources.LowerTurretStationAttachPosition
    End Function

    Public Overrides Function GetStationModelImage() As Image
        Return My.Resources.LowerTurretStationModel
    End Function

    Public Overrides Function GetToolDefaultImage() As Image
        Return My.Resources.LowerTurretToolDefault
    End Function
    Public Overrides Function GetToolAttachPositionImage() As Image
        Return My.Resources.LowerTurretToolAttachPosition
    End Function

    Public Overrides Function GetToolHolderDefaultImage() As Image
        Return My.Resources.LowerTurretToolHolderDefault
    End Function
    Public Overrides Function GetToolHolderAttachPositionImage() As Image
        Return My.Resources.LowerTurretToolHolderAttachPosition
    End Function

    Public Overrides Function GetToolOffsetDefaultImage() As Image
        Return My.Resources.LowerTurretToolOffsetDefault
    End Function
    Public Overrides Function GetToolOffsetAttachPositionImage() As Image
        Return My.Resources.LowerTurretToolOffsetAttachPosition
    End Function

End Class
