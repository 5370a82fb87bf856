' Models the single head of the document's mill machine setup. Unlike the lathe heads, the setup
' is not looked up by HeadID: the name and the station count both come from MillMachineSetup
' itself, and HeadID is only passed to the constructor. Create picks MillHorizontalToolSpindle or
' MillToolSpindle from markers in the setup's first custom string setting.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.ESPRITUtilities
Imports EspritConstants

Public Class IMillHead
    Inherits IHead

    Public Enum MillHeadTypes
        Unknown

        MillToolSpindle
        MillHorizontalToolSpindle
    End Enum
    Protected _MillHeadType As MillHeadTypes
    Public ReadOnly Property MillHeadType() As MillHeadTypes
        Get
            Return _MillHeadType
        End Get
    End Property

    Public Sub New(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer)
        MyBase.New(Document, Machine, HeadID)
        _Type = Types.MillHead
    End Sub
    Public Shared Function Create(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer) As IMillHead
        Dim millHead As IMillHead = Nothing
        Try
            Dim espritMillSetup As ESPRIT.MillMachineSetup = Document.MillMachineSetup()

            ' Only these two subclasses can result; Create never returns a plain IMillHead.
            If IsHorizontalToolSpindle(espritMillSetup) Then
                millHead = New MillHorizontalToolSpindle(Document, Machine, HeadID)
            Else
                millHead = New MillToolSpindle(Document, Machine, HeadID)
            End If

        Catch ex As System.Exception
            Throw
        End Try

        Return millHead
    End Function
    ''' <summary>
    ''' True when CustomSettingStr1 contains any of the four marker substrings anywhere, so text
    ''' that merely includes NH among other characters also matches. String.Contains is ordinal and
    ''' case-sensitive. A Nothing setting throws inside the Try, the exception is swallowed, and the
    ''' answer is False.
    ''' </summary>
    Public Shared Function IsHorizontalToolSpindle(ByRef MillMachineSetup As ESPRIT.MillMachineSetup) As Boolean
        Dim bIsHorizontalToolSpindle As Boolean = False
        Try
            Dim millToolSpindleSetting As String = MillMachineSetup.CustomSettingStr1
            If millToolSpindleSetting.Contains("NH") OrElse _
                millToolSpindleSetting.Contains("NMH") OrElse _
                millToolSpindleSetting.Contains("DHP") OrElse _
                millToolSpindleSetting.Contains("JIG") Then
                bIsHorizontalToolSpindle = True
            End If
        Catch ex As System.Exception
        End Try
        Return bIsHorizontalToolSpindle
    End Function

    Protected Overrides Sub _ReadParameters(ByRef Document As ESPRIT.Document)
        Try
            Dim espritMillSetup As ESPRIT.MillMachineSetup = Document.MillMachineSetup()

            _Name = espritMillSetup.Name

        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    Protected Overrides Sub _ReadStations(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine)
        Try
            Dim espritMillSetup As ESPRIT.MillMachineSetup = Document.MillMachineSetup()
            ' Stations are numbered from 1 to the count of CustomTurretStations and keyed by that
            ' number in _Stations.
            For stationID As Integer = 1 To espritMillSetup.CustomTurretStations.Count
                _Stations.Add(stationID, IStation.Create(Document, Machine, Me, stationID))
            Next

        Catch ex As System.Exception
            Throw
        End Try
    End Sub
End Class
