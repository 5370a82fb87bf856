' Models a lathe-side head backed by one turret of the ESPRIT document's lathe machine setup,
' chosen by HeadID. The shared Create factory inspects that turret to pick the concrete subclass.
' A turret with exactly one station, or whose stations all have automatic tool changers, is a tool
' spindle. Among tool spindles, a custom turret with a rotary axis whose Uy is 1 becomes a B-axis
' spindle, and every other turret goes to ITurret.Create. The overridden read steps take the head
' name and one station object per turret station from that same turret.
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.ESPRITUtilities
Imports EspritConstants

Public Class ILatheHead
    Inherits IHead

    ''' <summary>
    ''' Subclass constructors assign _LatheHeadType, so a head that sets nothing keeps Unknown, the
    ''' enum's default value.
    ''' </summary>
    Public Enum LatheHeadTypes
        Unknown

        Turret
        LatheToolSpindle
        LatheBAxisToolSpindle
    End Enum
    Protected _LatheHeadType As LatheHeadTypes
    Public ReadOnly Property LatheHeadType() As LatheHeadTypes
        Get
            Return _LatheHeadType
        End Get
    End Property

    Public Sub New(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer)
        MyBase.New(Document, Machine, HeadID)
        _Type = Types.LatheHead
    End Sub
    ''' <summary>
    ''' Every branch returns a subclass; no path builds a plain ILatheHead.
    ''' </summary>
    Public Shared Function Create(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer) As ILatheHead
        Try
            Dim espritLatheSetup As ESPRIT.LatheMachineSetup = Document.LatheMachineSetup()

            Dim espritLatheTurret As ESPRIT.Turret = espritLatheSetup.Turrets(HeadID)

            If IsToolSpindle(espritLatheTurret) Then
                If IsBAxisToolSpindle(espritLatheTurret) Then
                    Return LatheBAxisToolSpindle.Create(Document, Machine, HeadID)
                Else
                    Return New LatheToolSpindle(Document, Machine, HeadID)
                End If
            Else
                Return ITurret.Create(Document, Machine, HeadID)
            End If
        Catch ex As System.Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A single-station turret counts as a spindle outright. Otherwise every station must have
    ''' AutoToolChanger set, so a turret with zero stations also yields True. If reading the
    ''' stations throws, the exception is swallowed and the function ends without a Return, giving
    ''' False.
    ''' </summary>
    Public Shared Function IsToolSpindle(ByRef Turret As ESPRIT.Turret) As Boolean
        Try
            If Turret.Stations.Count = 1 Then
                Return True
            End If

            For Each station As ESPRIT.Station In Turret.Stations
                If station.AutoToolChanger = False Then
                    Return False
                End If
            Next
            Return True
        Catch ex As System.Exception
        End Try
    End Function

    ''' <summary>
    ''' Stops at the first rotary axis whose Uy equals 1 within 1e-6; other rotary axes are skipped.
    ''' A Nothing turret or any exception leaves the flag False.
    ''' </summary>
    Public Shared Function IsBAxisToolSpindle(ByRef Turret As ESPRIT.Turret) As Boolean
        Dim bIsBAxisToolSpindle As Boolean = False
        Try
            With Turret
                If Turret Is Nothing Then
                    Exit Try
                End If
                Dim customTurret As ESPRIT.CustomTurret = .CustomTurretDefinition()
                ' check if turret type is Milling type.
                For Each axis As ESPRIT.CustomMachineAxis In customTurret.CustomMachineAxes
                    If axis.Type = EspritConstants.espMachineAxisType.espRotaryAxis Then
                        If CommonMath.IsEqual(axis.Uy, 1.0, 0.000001) = False Then
                            Continue For
                        End If
                        bIsBAxisToolSpindle = True
                        Exit For
                    End If
                Next
            End With
        Catch ex As System.Exception
        End Try
        Return bIsBAxisToolSpindle
    End Function

    Protected Overrides Sub _ReadParameters(ByRef Document As ESPRIT.Document)
        Try
            Dim espritLatheSetup As ESPRIT.LatheMachineSetup = Document.LatheMachineSetup()

            Dim espritLatheTurret As ESPRIT.Turret = espritLatheSetup.Turrets(_HeadID)

            _Name = espritLatheTurret.Name
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Station IDs run from 1 to Stations.Count and are the keys in _Stations. Each IStation
    ''' receives this head as its owner, and a turret with no stations adds nothing.
    ''' </summary>
    Protected Overrides Sub _ReadStations(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine)
        Try
            Dim espritLatheSetup As ESPRIT.LatheMachineSetup = Document.LatheMachineSetup()

            Dim espritLatheTurret As ESPRIT.Turret = espritLatheSetup.Turrets(_HeadID)
            For stationID As Integer = 1 To espritLatheTurret.Stations.Count
                _Stations.Add(stationID, IStation.Create(Document, Machine, Me, stationID))
            Next
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
End Class
