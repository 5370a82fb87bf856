' Reads machine-setup data from an ESPRIT document, picking the mill or lathe setup by the
' document's machining type: milling uses MillMachineSetup, and every other type uses
' LatheMachineSetup. The public GetPostTypeName sends the setup to one of two private overloads.
' Each overload uses custom string 5 when it has text. Otherwise it falls back to custom string 1
' or, on a lathe, to rules built from strings 1 to 3 and the turret count. GetCustomSetting and
' GetCustomsString map a numeric ID onto the numbered custom properties of whichever setup
' applies. No state is kept between calls, and the Catch blocks rethrow every exception unchanged.
Imports espConst = EspritConstants
Imports espGeometry = EspritGeometry
Imports espGeometryBase = EspritGeometryBase
Imports espFeatures = EspritFeatures

Public Class MachineSetupUtilities

    ''' <summary>
    ''' Returns True only when the lathe setup has two or more spindles; one spindle or none gives
    ''' False. The lathe setup is read whatever the machining type, so a milling document also goes
    ''' through Document.LatheMachineSetup.
    ''' </summary>
    Public Shared Function IsSubSpindleExisting(ByRef Document As Esprit.Document) As Boolean
        Try           
            Dim latheMachineSetup As Esprit.LatheMachineSetup
            latheMachineSetup = Document.LatheMachineSetup
            With latheMachineSetup
                If .Spindles.Count > 1 Then
                    IsSubSpindleExisting = True
                Else
                    IsSubSpindleExisting = False
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The index is passed unchanged to the Spindles collection, so it must follow that
    ''' collection's indexing. An out-of-range index raises whatever the collection throws, and the
    ''' Catch passes it on.
    ''' </summary>
    Public Shared Function GetChuckLength(latheMachineSetup As Esprit.LatheMachineSetup, spindleIndex As Integer) As Double
        Try
            GetChuckLength = latheMachineSetup.Spindles(spindleIndex).ChuckLength
        Catch ex As Exception
            Throw
        End Try
    End Function
 
    ''' <summary>
    ''' Same lookup as GetChuckLength but reads JawLength, with the same indexing and exception
    ''' rules.
    ''' </summary>
    Public Shared Function GetJawLength(latheMachineSetup As Esprit.LatheMachineSetup, spindleIndex As Integer) As Double
        Try
            GetJawLength = latheMachineSetup.Spindles(spindleIndex).JawLength
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only espMilling goes to the mill overload; turning and any other machining type go to the
    ''' lathe overload. The result is preset to Nothing so it has a defined value before the Try.
    ''' </summary>
    Public Overloads Shared Function GetPostTypeName(ByRef Document As Esprit.Document) As String
        GetPostTypeName = Nothing
        Try
            If Document.MachiningType = espConst.espMachiningType.espMilling Then
                GetPostTypeName = GetPostTypeName(Document.MillMachineSetup)
            Else
                GetPostTypeName = GetPostTypeName(Document.LatheMachineSetup)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A custom string 5 that is non-empty and not only whitespace takes priority. Otherwise custom
    ''' string 1 is returned as it stands, even when it is empty or Nothing.
    ''' </summary>
    Private Overloads Shared Function GetPostTypeName(ByRef MillMachineSetup As Esprit.MillMachineSetup) As String
        Try
            With MillMachineSetup
                If Not String.IsNullOrWhiteSpace(.CustomSettingStr5) Then
                    GetPostTypeName = .CustomSettingStr5
                Else
                    GetPostTypeName = .CustomSettingStr1
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Overloads Shared Function GetPostTypeName(ByRef LatheMachineSetup As Esprit.LatheMachineSetup) As String
        Dim postTypeName As String = Nothing
        Try
            'Get the post type, the custom string will probably be lost 
            'So we have to find another way
            With LatheMachineSetup
                If Not String.IsNullOrWhiteSpace(.CustomSettingStr5) Then
                    postTypeName = .CustomSettingStr5
                ' This NT-with-1000 test must come before the plain NT test below, otherwise every
                ' NT 1000 machine would be classed only by its turret count.
                ElseIf .CustomSettingStr1 = "NT" AndAlso .CustomSettingStr2 = "1000" Then
                    'Machine NT 1000 with additionnal informaiton : Spindle or WorkZone
                    If .CustomSettingStr3.Contains("-WZ") Then
                        postTypeName = "NT1000-WZ"
                    ElseIf .CustomSettingStr3.Contains("-W") Then
                        postTypeName = "NT1000-W"
                    ElseIf .CustomSettingStr3.Contains("-SZ") Then
                        postTypeName = "NT1000-SZ"
                    ElseIf .CustomSettingStr3.Contains("-S") Then
                        postTypeName = "NT1000-S"
                    Else
                        postTypeName = "NT-S"
                    End If
                ElseIf .CustomSettingStr1 = "NT" Then
                    ' Exactly one turret gives NT-S; any other count, zero included, gives NT-SZ.
                    If .Turrets.Count = 1 Then
                        postTypeName = "NT-S"
                    Else
                        postTypeName = "NT-SZ"
                    End If
                ElseIf .CustomSettingStr1 = "NZ" Then
                    ' Exactly two turrets gives NZX-S; any other count gives NZX-ST.
                    If .Turrets.Count = 2 Then
                        postTypeName = "NZX-S"
                    Else
                        postTypeName = "NZX-ST"
                    End If
                Else
                    ' Any other family name in custom string 1 is returned as the post type
                    ' itself.
                    postTypeName = .CustomSettingStr1
                End If
            End With

            GetPostTypeName = postTypeName
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The ID is 1-based: the mill setup offers IDs 1 to 10 and the lathe setup 1 to 20. An ID
    ''' outside the applicable range matches no Case and keeps the preset 0, which looks the same as
    ''' a stored zero. There is no Try block here, so exceptions reach the caller directly.
    ''' </summary>
    Public Overloads Shared Function GetCustomSetting(ByRef Document As Esprit.Document, ID As Integer) As Double
        Dim latheMachineSetup As Esprit.LatheMachineSetup
        Dim millMachineSetup As Esprit.MillMachineSetup
        GetCustomSetting = 0
        If Document.MachiningType = espConst.espMachiningType.espMilling Then
            millMachineSetup = Document.MillMachineSetup
            Select Case ID
                Case 1
                    GetCustomSetting = millMachineSetup.CustomSetting1
                Case 2
                    GetCustomSetting = millMachineSetup.CustomSetting2
                Case 3
                    GetCustomSetting = millMachineSetup.CustomSetting3
                Case 4
                    GetCustomSetting = millMachineSetup.CustomSetting4
                Case 5
                    GetCustomSetting = millMachineSetup.CustomSetting5
                Case 6
                    GetCustomSetting = millMachineSetup.CustomSetting6
                Case 7
                    GetCustomSetting = millMachineSetup.CustomSetting7
                Case 8
                    GetCustomSetting = millMachineSetup.CustomSetting8
                Case 9
                    GetCustomSetting = millMachineSetup.CustomSetting9
                Case 10
                    GetCustomSetting = millMachineSetup.CustomSetting10
            End Select
        Else
            latheMachineSetup = Document.LatheMachineSetup
            Select Case ID
                Case 1
                    GetCustomSetting = latheMachineSetup.CustomSetting1
                Case 2
                    GetCustomSetting = latheMachineSetup.CustomSetting2
                Case 3
                    GetCustomSetting = latheMachineSetup.CustomSetting3
                Case 4
                    GetCustomSetting = latheMachineSetup.CustomSetting4
                Case 5
                    GetCustomSetting = latheMachineSetup.CustomSetting5
                Case 6
                    GetCustomSetting = latheMachineSetup.CustomSetting6
                Case 7
                    GetCustomSetting = latheMachineSetup.CustomSetting7
                Case 8
                    GetCustomSetting = latheMachineSetup.CustomSetting8
                Case 9
                    GetCustomSetting = latheMachineSetup.CustomSetting9
                Case 10
                    GetCustomSetting = latheMachineSetup.CustomSetting10
                Case 11
                    GetCustomSetting = latheMachineSetup.CustomSetting11
                Case 12
                    GetCustomSetting = latheMachineSetup.CustomSetting12
                Case 13
                    GetCustomSetting = latheMachineSetup.CustomSetting13
                Case 14
                    GetCustomSetting = latheMachineSetup.CustomSetting14
                Case 15
                    GetCustomSetting = latheMachineSetup.CustomSetting15
                Case 16
                    GetCustomSetting = latheMachineSetup.CustomSetting16
                Case 17
                    GetCustomSetting = latheMachineSetup.CustomSetting17
                Case 18
                    GetCustomSetting = latheMachineSetup.CustomSetting18
                Case 19
                    GetCustomSetting = latheMachineSetup.CustomSetting19
                Case 20
                    GetCustomSetting = latheMachineSetup.CustomSetting20
            End Select
        End If
    End Function

    ''' <summary>
    ''' This is the string counterpart of GetCustomSetting, with IDs 1 to 10 for both mill and
    ''' lathe. No default is assigned, so an ID outside 1 to 10 returns Nothing, the default value
    ''' of a String function result.
    ''' </summary>
    Public Overloads Shared Function GetCustomsString(ByRef Document As Esprit.Document, ID As Integer) As String
        Dim latheMachineSetup As Esprit.LatheMachineSetup
        Dim millMachineSetup As Esprit.MillMachineSetup
        If Document.MachiningType = espConst.espMachiningType.espMilling Then
            millMachineSetup = Document.MillMachineSetup
            Select Case ID
                Case 1
                    GetCustomsString = millMachineSetup.CustomSettingStr1
                Case 2
                    GetCustomsString = millMachineSetup.CustomSettingStr2
                Case 3
                    GetCustomsString = millMachineSetup.CustomSettingStr3
                Case 4
                    GetCustomsString = millMachineSetup.CustomSettingStr4
                Case 5
                    GetCustomsString = millMachineSetup.CustomSettingStr5
                Case 6
                    GetCustomsString = millMachineSetup.CustomSettingStr6
                Case 7
                    GetCustomsString = millMachineSetup.CustomSettingStr7
                Case 8
                    GetCustomsString = millMachineSetup.CustomSettingStr8
                Case 9
                    GetCustomsString = millMachineSetup.CustomSettingStr9
                Case 10
                    GetCustomsString = millMachineSetup.CustomSettingStr10
            End Select
        Else
            latheMachineSetup = Document.LatheMachineSetup
            Select Case ID
                Case 1
                    GetCustomsString = latheMachineSetup.CustomSettingStr1
                Case 2
                    GetCustomsString = latheMachineSetup.CustomSettingStr2
                Case 3
                    GetCustomsString = latheMachineSetup.CustomSettingStr3
                Case 4
                    GetCustomsString = latheMachineSetup.CustomSettingStr4
                Case 5
                    GetCustomsString = latheMachineSetup.CustomSettingStr5
                Case 6
                    GetCustomsString = latheMachineSetup.CustomSettingStr6
                Case 7
                    GetCustomsString = latheMachineSetup.CustomSettingStr7
                Case 8
                    GetCustomsString = latheMachineSetup.CustomSettingStr8
                Case 9
                    GetCustomsString = latheMachineSetup.CustomSettingStr9
                Case 10
                    GetCustomsString = latheMachineSetup.CustomSettingStr10
            End Select
        End If
    End Function

End Class
