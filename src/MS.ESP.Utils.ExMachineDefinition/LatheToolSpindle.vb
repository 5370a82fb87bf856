' Models a lathe tool spindle without a B axis. It sets its lathe head type and reports a fixed
' simulator mount direction.
Imports MS.VB.Utils
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.ESPRITUtilities
Imports EspritConstants

Public Class LatheToolSpindle
    Inherits ILatheHead


    Public Sub New(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer)
        MyBase.New(Document, Machine, HeadID)
        _LatheHeadType = ILatheHead.LatheHeadTypes.LatheToolSpindle
    End Sub
    ''' <summary>
    ''' Every tool gets mount direction Z; the tool's orientation is never consulted.
    ''' </summary>
    Protected Overrides Function _GetLatheBradelinMountDirection(ByRef Tool As ILatheTool) As BradelinSimData.Tool.MountDirections
        Dim mountDirection As BradelinSimData.Tool.MountDirections = BradelinSimData.Tool.MountDirections.Z 'Note: Just for initialization.
        Try
        Catch ex As System.Exception
            Throw
        End Try
        Return mountDirection
    End Function
End Class
