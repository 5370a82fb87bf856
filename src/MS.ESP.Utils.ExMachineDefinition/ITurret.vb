' Base class for lathe turrets. It marks the head as a turret, routes creation by head ID to the
' lower or upper turret factory, and turns a tool's number and length compensation register into T
' codes.
Imports System.Collections.Generic
Imports MS.VB.Utils.MathUtilities
Imports MS.ESP.Utils.ESPRITUtilities
Imports EspritConstants

Public Class ITurret
    Inherits ILatheHead

    Public Enum TurretTypes
        Unknown

        UpperTurret
        LowerTurret
    End Enum
    Protected _TurretType As TurretTypes
    Public ReadOnly Property TurretType() As TurretTypes
        Get
            Return _TurretType
        End Get
    End Property
    Public Sub New(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer)
        MyBase.New(Document, Machine, HeadID)
        _LatheHeadType = LatheHeadTypes.Turret
        _IsTurret = True
    End Sub

    ''' <summary>
    ''' Head ID 2 goes to LowerTurret.Create; every other ID, including 1, goes to
    ''' UpperTurret.Create.
    ''' </summary>
    Public Shared Shadows Function Create(ByRef Document As ESPRIT.Document, ByRef Machine As IMachine, ByVal HeadID As Integer) As ITurret
        Try
            If HeadID = 2 Then
                Return LowerTurret.Create(Document, Machine, HeadID)
            Else
                Return UpperTurret.Create(Document, Machine, HeadID)
            End If
        Catch ex As System.Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns at most one code. Numbers 1 to 99 become ToolNumber*100 plus the register, so tool 5
    ''' with register 5 gives 505. Numbers from 100 through 99,999,999 pass through unchanged, and
    ''' zero, negative or larger numbers give an empty list.
    ''' </summary>
    Public Overrides Function GetTCodes(ByRef Tool As ITool) As List(Of Integer)
        Dim TCodes As New List(Of Integer)
        Try
            If 0 < Tool.ToolNumber AndAlso Tool.ToolNumber < 10000 Then
                If Tool.ToolNumber < 100 Then
                    TCodes.Add(Tool.ToolNumber * 100 + Tool.LengthCompRegister)
                Else
                    TCodes.Add(Tool.ToolNumber)
                End If
            ElseIf 10000 <= Tool.ToolNumber AndAlso Tool.ToolNumber < 100000000 Then
                TCodes.Add(Tool.ToolNumber)

            End If
        Catch ex As System.Exception
            Throw
        End Try
        Return TCodes
    End Function
    ''' <summary>
    ''' Turrets report no H code; 0 is returned for every tool.
    ''' </summary>
    Public Overrides Function GetHCode(ByRef Tool As ITool) As Integer
        Return 0
    End Function
End Class
