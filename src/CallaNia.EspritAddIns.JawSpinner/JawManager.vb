Imports CallaNia.AnnexLibraries.EspritAnnex
Imports CallaNia.AnnexLibraries.EspritAnnex.CLCodes
Imports Esprit
Imports EspritConstants
Imports EspritGeometry
Imports EspritSimulation
Imports EspritTechnology

Partial Public Class JawManager

#Region " Constants "

    ''' <summary>
    ''' Tolerance passed both to GenerateRotatedProfile and to CreateRevolved when a spinning jaw
    ''' solid is built.
    ''' </summary>
    Private Const fixtureTolerance As Double = 0.0001
    ''' <summary>
    ''' Used as Transparency = static * 0.5 + 50, so an opaque jaw (0) becomes 50, a jaw at 40
    ''' becomes 70, and a jaw at 100 stays 100.
    ''' </summary>
    Private Const jawTransparencyRatio As Double = 0.5
    ''' <summary>
    ''' Appended to a static jaw's key to form its spinning fixture's key. fullSimu_BeforeCollision
    ''' recognises spinning jaws by finding this text after the start of a key.
    ''' </summary>
    Private Const spinningIndicator As String = "(Spinning)"

#End Region

#Region " Variables "

    Private activeDocument As Document

    Private addIn As EspritCommands.AddIn

    Private application As Application

    ''' <summary>
    ''' File path for checking the existence of the disabled flag file. If this file exists,
    ''' simulation support will not be active.
    ''' </summary>
    Private disabledFlagFilePath As String

    Private fullSimu As FullSimu

    Private simulation As Simulation

#Region " Jaw Spindle Tracking Variables "

    ''' <summary>
    ''' The type of operation that resulted in the delayed update, or nothing if there is
    ''' no delayed update.
    ''' </summary>
    Private delayedUpdate As espTechnologyType?

    ''' <summary>
    ''' The last requested simulation command, e.g. Pause, etc.
    ''' </summary>
    Private lastSimulationCommand As SimulationCommand

    ''' <summary>
    ''' Number of onCollision events that have been triggered.
    ''' </summary>
    Private onCollisionCount As Integer

    ''' <summary>
    ''' Number of spindles that have jaw assemblies.
    ''' </summary>
    Private spindleCount As Integer

    ''' <summary>
    ''' Operations not started.
    ''' </summary>
    Private operationsNotStarted As List(Of Operation)

    ''' <summary>
    ''' The original value of the Fire On Simulate Tool Path Item flag, so that it can
    ''' be further enhanced by this add-in.
    ''' </summary>
    Private originalFireOnSimulateToolPathItem As Boolean?

    ''' <summary>
    ''' Desired state of spinning for each spindle.
    ''' </summary>
    Private shouldBeSpinning As Boolean?()

    ''' <summary>
    ''' Flag indicating whether spindles are synced.
    ''' </summary>
    Private spindlesSynced As Boolean

    ''' <summary>
    ''' Tools not started.
    ''' </summary>
    ''' Any tool contained here will not be dequeued by a simulate tool event.
    ''' This is because some operations, like turning operations, use multiple tools in a 
    ''' single sequence, so one tool may completely exit the material though the operation
    ''' still needs to be simulated with that tool.
    Private toolsNotStarted As List(Of String)()

    ''' <summary>
    ''' Associates an operation with an array for each of its toolpath items.
    ''' If the toolpath item at a given index indicates that a jaw should be spinning,
    ''' the value at that index is True. If the jaw should not be spinning, the value at
    ''' that index is False.
    ''' </summary>
    ''' <remarks>
    ''' We need to track this hash (dictionary in .NET terms) to enable us to re-evaluate 
    ''' whether the spinning state has changed when a tool is changed. This is necessary
    ''' in cases where the same tool is used several times in a row, but cutting is
    ''' interrupted in between. Each time the tool starts again, the spinning state may
    ''' need to change.
    ''' </remarks>
    Private trackedToolPathItems As Dictionary(Of Operation, ToolPathItem())

#End Region

#Region " Jaw Static Solid Variables "

    ''' <summary>
    ''' The per-spindle arrays below are indexed directly by spindle ID, 1 To spindleCount, and are
    ''' sized together by ResizeArrays.
    ''' </summary>
    Private jawAssemblySolids As List(Of CustomMachineSolid)()
    Private defaultJawClamp As SimuClamp()
    Private defaultJawClampIndex As Integer?()
    Private staticJawSolids As List(Of ISimuSolid)()
    Private spindleBaseSolids As List(Of CustomMachineSolid)()
    ''' <summary>
    ''' Chuck base fixtures keyed by fixture key and shared by all spindles. A spinning jaw
    ''' colliding with one of these has the collision suppressed.
    ''' </summary>
    Private chuckSimuSolids As Dictionary(Of String, ISimuSolid)
    Private chuckAssembly As ISimuAssembly()

#End Region

#Region " Jaw Spinning Fixture Variables "

    ''' <summary>
    ''' Nothing for a spindle whose spinning fixtures are not built. SpinJawsOfSpindle builds them only
    ''' while this is Nothing.
    ''' </summary>
    Private spinningJaws As List(Of SimuFixture)()
    ''' <summary>
    ''' Operations announced by OnSimulateOperation, keyed by operation Key and removed again in
    ''' OnOperationEnd.
    ''' </summary>
    Private operationQueue As Dictionary(Of String, Operation)()
    ''' <summary>
    ''' Tools in queue order, each with the jaw state it asks for: True spins, False stops, and
    ''' Nothing leaves the jaws as they are.
    ''' </summary>
    Private toolQueue As List(Of KeyValuePair(Of String, Boolean?))()

#End Region

#Region " Reset Variables "

    Private previousTableSpindleVisibility As Boolean

    Private Const helpDisplayedIdTableSpindleVisibility As Integer = 6264
    Private Const helpDisplayedIdForHelpPressF1 As Integer = 57345
    Private helpDisplayedCount As Integer()

#End Region

#Region " Read-only "

    Private ReadOnly SolidDescriptor As Dictionary(Of Integer, String)
    Private ReadOnly SolidDescriptorDefault As Dictionary(Of Integer, String)
    Private ReadOnly SolidNullDescriptor As Dictionary(Of Integer, String)

#End Region

#End Region

#Region " Methods "

#Region " Private Methods "

    ''' <summary>
    ''' ReDim allocates upperBound + 1 elements and discards earlier contents. Element 0 is never
    ''' visited by the 1 To spindleCount loops. The inner lists and queues are left Nothing here and
    ''' must be created before use.
    ''' </summary>
    Private Sub ResizeArrays(upperBound As Integer)

        spindleCount = upperBound

        ReDim jawAssemblySolids(spindleCount)
        ReDim defaultJawClamp(spindleCount)
        ReDim defaultJawClampIndex(spindleCount)
        ReDim staticJawSolids(spindleCount)
        ReDim spindleBaseSolids(spindleCount)
        ReDim chuckAssembly(spindleCount)

        ReDim spinningJaws(spindleCount)
        ReDim operationQueue(spindleCount)
        ReDim toolQueue(spindleCount)
        ReDim shouldBeSpinning(spindleCount)
        ReDim toolsNotStarted(spindleCount)

    End Sub

    ''' <summary>
    ''' Must run for every spindle ID before simulation events arrive, because the handlers call Add
    ''' and ContainsKey on these without a null check. Calling it again drops anything already
    ''' queued.
    ''' </summary>
    Private Sub InitializeQueues(spindleId As Integer)

        operationQueue(spindleId) = New Dictionary(Of String, Operation)
        toolQueue(spindleId) = New List(Of KeyValuePair(Of String, Boolean?))

    End Sub

    ''' <summary>
    ''' Setting pbOverride to True suppresses the collision. Only pairs where both solids are clamps
    ''' or fixtures can be suppressed.
    ''' </summary>
    Private Sub fullSimu_BeforeCollision(Solid1 As Object, Solid2 As Object, ByRef pbOverride As Boolean)

        Dim simuSolid(1) As ISimuSolid
        If IsSimuClampOrFixture(Solid1, simuSolid(0)) AndAlso IsSimuClampOrFixture(Solid2, simuSolid(1)) Then

            Dim key() As String = {simuSolid(0).Key, simuSolid(1).Key}
            Dim jawId(1) As Integer
            ' The branches are exclusive. When the first key is a spinning jaw but the second is
            ' not a chuck, neither the second-key test nor the default-jaw test runs, and the
            ' collision is logged.
            If key(0).IndexOf(spinningIndicator) > 0 Then

                'First is a spinning jaw.
                If chuckSimuSolids.ContainsKey(key(1)) Then

                    'Second is a chuck that the jaw attached to. 
                    'So, suppress the collision.
                    pbOverride = True
                    Exit Sub

                End If
            ElseIf key(1).IndexOf(spinningIndicator) > 0 Then

                'Second is a spinning jaw.
                If chuckSimuSolids.ContainsKey(key(0)) Then

                    'First is a chuck that the jaw attached to. 
                    'So, suppress the collision.
                    pbOverride = True
                    Exit Sub

                End If
            ElseIf IsDefaultJaw(key(0), jawId(0)) AndAlso
                   IsDefaultJaw(key(1), jawId(1)) AndAlso
                   jawId(0) = jawId(1) Then

                'Default Jaw solids would be colliding because they intersect the clamp they attach to.
                pbOverride = True
                Exit Sub

            End If

        End If

        ' Only collisions that were not suppressed are counted and written out.
        onCollisionCount += 1

        OutputWindowUtilitiesActive.WriteBlankLine()
        OutputWindowUtilitiesActive.WriteLine(SafeFormat(
            My.Resources.OnCollisionCount,
            "OnCollision #{0}",
            onCollisionCount))
        WriteSolidInfo(1, Solid1)
        WriteSolidInfo(2, Solid2)

    End Sub

    Private Sub simulation_OnOperationEnd(operation As Object)

        ' fullSimu is Nothing while support is inactive, and every handler returns at once in that
        ' case.
        If fullSimu Is Nothing Then Exit Sub

        ' A pending update from an earlier operation is applied before this operation's end
        ' handling, which may record a new one.
        If delayedUpdate.HasValue Then FinishDelayedUpdate()

        Dim technology As Technology = CType(CType(operation, Operation).Technology, Technology)

        ' Operations without a jaw spindle are never queued in OnSimulateOperation, so nothing
        ' needs removing for them.
        If Not technology.HasClCode(CL.JawSpindleId) Then Exit Sub
        Select Case technology.TechnologyType
            Case espTechnologyType.espLatheBarFeed,
                 espTechnologyType.espLatheFeedCycle
                ' Removing the fixtures sets spinningJaws to Nothing, so the next spin rebuilds
                ' them where the spindle now is.
                RemoveSpinningJawFixtures(GetSpindleId(technology))
                SetDelayedUpdate(technology)
                Untrack(CType(operation, Operation))
            Case espTechnologyType.espLatheProbeControl
                SetDelayedUpdate(technology)
            Case espTechnologyType.espLatheRelativeManipulation
                ' The operation is tracked only when it started with a nonzero speed. In that case
                ' the jaws are rebuilt where the move left them; otherwise they are only removed.
                If trackedToolPathItems.ContainsKey(CType(operation, Operation)) Then
                    RefreshSpinningJaws(technology)
                    Untrack(CType(operation, Operation))
                Else
                    RemoveSpinningJawFixtures(GetSpindleId(technology))
                End If
                SetDelayedUpdate(technology)
        End Select

        ' A key is added to one spindle queue only, so the search stops at the first match.
        Dim operationKey As String = CType(operation, Operation).Key
        For spindleId As Integer = 1 To spindleCount
            With operationQueue(spindleId)
                If .ContainsKey(operationKey) Then
                    .Remove(operationKey)
                    Exit Sub
                End If
            End With
        Next

    End Sub

    Private Sub simulation_OnOperationStart(Operation As Object)

        If fullSimu Is Nothing Then Exit Sub

        With CType(Operation, Operation)

            ' From here on, this operation's tool path item events are handled instead of ignored.
            operationsNotStarted.Remove(CType(Operation, Operation))

            Dim technology As Technology = CType(.Technology, Technology)

            If Not technology.HasClCode(CL.JawSpindleId) Then Exit Sub
            Select Case technology.TechnologyType
                Case espTechnologyType.espLatheBarFeed,
                    espTechnologyType.espLatheRelativeManipulation,
                    espTechnologyType.espLatheFeedCycle
                    ' Bar feed sets the sync flag from its type, relative manipulation always
                    ' syncs, and feed cycle keeps the current flag.
                    If technology.TechnologyType = espTechnologyType.espLatheBarFeed Then
                        With CType(technology, TechLatheBarfeed)
                            spindlesSynced = (.BarFeedType = espBarfeedType.espBarfeedType_Synced)
                        End With
                    ElseIf technology.TechnologyType = espTechnologyType.espLatheRelativeManipulation Then
                        spindlesSynced = True
                    End If
                    Dim currentSpindleId As Integer = GetSpindleId(technology)

                    If delayedUpdate.HasValue Then

                        ' The current spindle is handled just below, so only the other spindles
                        ' get their desired state reapplied.
                        If Not spindlesSynced Then
                            Select Case delayedUpdate.Value
                                Case espTechnologyType.espLatheProbeControl,
                                    espTechnologyType.espLatheFeedCycle
                                    Dim spindleId As Integer
                                    For spindleId = 1 To spindleCount
                                        If spindleId <> currentSpindleId Then CheckShouldBeSpinning(spindleId)
                                    Next

                            End Select
                        End If

                        ' Cleared without calling FinishDelayedUpdate, so the pending sync or
                        ' unsync is not run and this operation's settings take its place.
                        delayedUpdate = Nothing
                    End If

                    ' The speed is read from the CL.Dwell parameter. Zero means the spindle is not
                    ' turning.
                    If GetSpindleSpeedRPM(technology) = 0 Then
                        StopSpinningJaws(currentSpindleId)
                    Else
                        With .ToolPath
                            ' Dictionary.Add throws if the operation is still tracked, so Untrack
                            ' must have run for any earlier start of the same operation.
                            trackedToolPathItems.Add(CType(Operation, Operation),
                                                     CType(.ItemCopyArray(1, .Count), IEnumerable).Cast(Of ToolPathItem)().ToArray())
                            .Close()
                        End With
                        SetFireOnSimulateToolPathItem()
                        SpinJaws(currentSpindleId)
                    End If
                Case Else
                    If delayedUpdate.HasValue Then FinishDelayedUpdate()

                    With technology
                        ' Without a tool description there is nothing to queue. An explicit False
                        ' DrillAtToolChange also skips queuing.
                        If Not .HasClCode(CL.TechToolDescription) Then Exit Sub
                        If .HasClCode(CL.DrillAtToolChange) AndAlso
                            Not CBool(.Parameter(CStr(CL.DrillAtToolChange)).Value) Then _
                            Exit Sub

                        ' A tool already queued by OnSimulateTool is preferred, so its entry is
                        ' reused. Otherwise the first tool that exists in the document is used,
                        ' tried in the order description, spindle tool, right block tool.
                        Dim toolId As String = GetQueuedToolId(technology)
                        Dim tool As Tool = Nothing
                        If toolId Is Nothing OrElse Not ToolUtilities.ToolExists(activeDocument, toolId, tool) Then
                            tool = GetFirstToolExists(technology)
                            If tool IsNot Nothing Then toolId = tool.ToolID
                        End If
                        If tool IsNot Nothing Then
                            Dim spindleId As Integer = CInt(.Parameter(CStr(CL.JawSpindleId)).Value)
                            QueueTool(technology, spindleId, tool, toolId, True)
                        End If
                    End With
            End Select
        End With

    End Sub

    Private Sub simulation_OnSimulateOperation(operation As Object)

        If fullSimu Is Nothing Then Exit Sub

        Dim operationObj As Operation = CType(operation, Operation)
        ' Until OnOperationStart removes it, OnSimulateToolPathItem ignores this operation's
        ' items.
        operationsNotStarted.Add(operationObj)

        Dim technology As Technology = CType(operationObj.Technology, Technology)

        If Not technology.HasClCode(CL.JawSpindleId) Then
            Exit Sub
        End If

        Dim jawSpindleId As Parameter = technology.Parameter(CStr(CL.JawSpindleId))
        Dim spindleId = CInt(jawSpindleId.Value)
        ' The spindle ID must lie in 1 To spindleCount with an initialised queue. A second Add of
        ' the same key throws ArgumentException.
        operationQueue(spindleId).Add(operationObj.Key, operationObj)

    End Sub

    Private Sub simulation_OnSimulateTool(toolObj As Object)

        If fullSimu Is Nothing Then Exit Sub
        If delayedUpdate.HasValue Then FinishDelayedUpdate()

        Dim tool As Tool = CType(toolObj, Tool)
        Dim toolId As String = tool.ToolID

        For spindleId As Integer = 1 To spindleCount

            ' Exit For leaves only this inner loop, so a tool may be queued on several spindles,
            ' each time for the first queued operation that uses it.
            For Each Operation As Operation In operationQueue(spindleId).Values
                If OperationUtilities.OperationTechnologyUsesTool(Operation, toolId, 0) Then
                    Dim technology As Technology = CType(Operation.Technology, Technology)
                    QueueTool(technology, spindleId, tool, toolId, False)
                    Exit For
                End If
            Next

        Next
    End Sub

    Private Sub simulation_OnSimulateToolPathItem(Operation As Object, ItemIndex As Integer)

        If fullSimu Is Nothing Then Exit Sub

        ' Items of operations that are queued but not yet started are skipped.
        If operationsNotStarted.Contains(CType(Operation, Operation)) Then
            Exit Sub
        End If

        If delayedUpdate.HasValue Then FinishDelayedUpdate()

        Dim technology As Technology = CType(CType(Operation, Operation).Technology, Technology)

        If technology.HasClCode(CL.Dwell) Then

            ' Items are handled only while the spindle turns; a zero speed leaves the jaws as they
            ' are.
            If GetSpindleSpeedRPM(technology) = 0 Then Exit Sub

            Select Case technology.TechnologyType
                Case espTechnologyType.espLatheBarFeed
                    Dim toolPathItemArray As ToolPathItem() = Nothing
                    If trackedToolPathItems.TryGetValue(CType(Operation, Operation), toolPathItemArray) Then
                        With toolPathItemArray(ItemIndex)
                            Select Case .Type
                                ' Both branches refresh the same way. A cancel item also ends
                                ' tracking, so later items of this operation find no entry.
                                Case espToolPathItemType.espCancelItem
                                    If spindlesSynced Then
                                        RefreshAllSpinningJaws()
                                    Else
                                        RefreshSpinningJaws(technology)
                                    End If
                                    Untrack(CType(Operation, Operation))
                                Case Else
                                    If spindlesSynced Then
                                        RefreshAllSpinningJaws()
                                    Else
                                        RefreshSpinningJaws(technology)
                                    End If
                            End Select
                        End With
                    End If
                Case espTechnologyType.espLatheRelativeManipulation

                    ' Item throws KeyNotFoundException for an untracked operation. Tracking is set
                    ' at start whenever the speed is nonzero, which the check above also requires.
                    Select Case trackedToolPathItems.Item(CType(Operation, Operation))(ItemIndex).Type
                        Case espToolPathItemType.espRapidRelative,
                             espToolPathItemType.espFeedRelative,
                             espToolPathItemType.espCancelItem,
                             espToolPathItemType.espDwellMs
                            RefreshSpinningJaws(technology)
                    End Select
                Case espTechnologyType.espLatheFeedCycle
                    Dim toolPathItemArray As ToolPathItem() = Nothing
                    If trackedToolPathItems.TryGetValue(CType(Operation, Operation), toolPathItemArray) Then
                        With toolPathItemArray(ItemIndex)
                            Select Case .Type
                                Case espToolPathItemType.espRapidRelative
                                    RefreshSpinningJaws(technology)
                                    Untrack(CType(Operation, Operation))
                                Case Else
                                    ' Scans earlier items backwards. Each rapid relative move
                                    ' before this item triggers a refresh and ends tracking, after
                                    ' which TryGetValue fails for later items.
                                    Dim i As Integer
                                    For i = ItemIndex - 1 To 0 Step -1
                                        With toolPathItemArray(i)
                                            If .Type = espToolPathItemType.espRapidRelative Then
                                                RefreshSpinningJaws(technology)
                                                Untrack(CType(Operation, Operation))
                                            End If
                                        End With
                                    Next
                            End Select
                        End With
                    End If
            End Select

        End If

    End Sub

    Private Sub simulation_OnToolCancel(tool As Object)

        If fullSimu Is Nothing Then Exit Sub

        If delayedUpdate.HasValue Then FinishDelayedUpdate()

        Dim toolId As String = CType(tool, Tool).ToolID

        ' A cancelled tool is dropped from every spindle's queue.
        Dim spindleId As Integer
        For spindleId = 1 To spindleCount
            TryDequeueTool(spindleId, toolId)
        Next

    End Sub

    Private Sub CheckShouldBeSpinning(spindleId As Integer)

        ' Nullable Equals returns False for Nothing, so a spindle with no desired state is left
        ' unchanged.
        If shouldBeSpinning(spindleId).Equals(True) Then
            SpinJaws(spindleId)
        ElseIf shouldBeSpinning(spindleId).Equals(False) Then
            StopSpinningJaws(spindleId)
        End If

    End Sub

    Private Function CreateSpinningJaws(fromStaticJaw As ISimuClamp,
                                        axis As ISimuAxis) As SimuFixture

        ' Without an axis, the jaw is revolved about the origin along Z.
        Dim basePoint As ComPoint = If(axis IsNot Nothing, CType(axis.AxisPoint, ComPoint), ComGeometryUtilities.ComOrigin)
        Dim normalVector As ComVector = If(axis IsNot Nothing, CType(axis.AxisVector, ComVector), ComGeometryUtilities.ComZVector)

        Dim profile As SimuProfile = fromStaticJaw.GenerateRotatedProfile(
            basePoint, normalVector, fixtureTolerance)

        Dim spinningJaw As New SimuFixtureClass
        With spinningJaw

            .CreateRevolved(profile, basePoint, normalVector, fixtureTolerance)
            .Color = fromStaticJaw.Color
            ' fullSimu_BeforeCollision relies on this suffix to tell spinning jaws apart.
            .Key = fromStaticJaw.Key & spinningIndicator
            .Transparency = CInt(fromStaticJaw.Transparency * jawTransparencyRatio + 50)

        End With

        Return spinningJaw

    End Function

    Private Function CreateSpinningJaws(fromStaticJaw As ISimuFixture,
                                        axis As ISimuAxis) As SimuFixture

        Dim basePoint As ComPoint = If(axis IsNot Nothing, CType(axis.AxisPoint, ComPoint), ComGeometryUtilities.ComOrigin)
        Dim normalVector As ComVector = If(axis IsNot Nothing, CType(axis.AxisVector, ComVector), ComGeometryUtilities.ComZVector)

        Dim profile As SimuProfile = fromStaticJaw.GenerateRotatedProfile(
            basePoint, normalVector, fixtureTolerance)

        Dim spinningJaw As New SimuFixtureClass
        With spinningJaw

            .CreateRevolved(profile, basePoint, normalVector, fixtureTolerance)
            .Color = fromStaticJaw.Color
            .Key = fromStaticJaw.Key & spinningIndicator
            .Transparency = CInt(fromStaticJaw.Transparency * jawTransparencyRatio + 50)

        End With

        Return spinningJaw

    End Function

    Private Sub FinishDelayedUpdate()

        ' delayedUpdate must have a value, because .Value throws InvalidOperationException
        ' otherwise. Every caller checks HasValue first.
        Select Case delayedUpdate.Value
            Case espTechnologyType.espLatheBarFeed
                If spindlesSynced Then SynchronizeSpindles()
            Case espTechnologyType.espLatheProbeControl
                UnsyncSpindles()
            Case espTechnologyType.espLatheRelativeManipulation
                If spindlesSynced Then SynchronizeSpindles()
            Case espTechnologyType.espLatheFeedCycle
                UnsyncSpindles()
        End Select

        ' Other technology types are cleared without any action.
        delayedUpdate = Nothing

    End Sub

    Private Function GetJawAssemblySolids(fromSpindle As Spindle) As List(Of CustomMachineSolid)

        GetJawAssemblySolids = New List(Of CustomMachineSolid)

        For Each solid As CustomMachineSolid In fromSpindle.CustomSpindleDefinition.CustomMachineSolids

            With solid

                ' Suppressed solids are skipped. Only static jaw and jaw 1 to 9 locations count as
                ' jaw solids.
                If Not .Suppress Then

                    Select Case .SpindleLocation
                        Case espSpindleLocationType.espStaticJaw,
                             espSpindleLocationType.espJaw1,
                             espSpindleLocationType.espJaw2,
                             espSpindleLocationType.espJaw3,
                             espSpindleLocationType.espJaw4,
                             espSpindleLocationType.espJaw5,
                             espSpindleLocationType.espJaw6,
                             espSpindleLocationType.espJaw7,
                             espSpindleLocationType.espJaw8,
                             espSpindleLocationType.espJaw9

                            GetJawAssemblySolids.Add(solid)

                    End Select

                End If

            End With

        Next

    End Function

    Private Function GetSpindleBaseSolids(fromSpindle As Spindle) As List(Of CustomMachineSolid)

        GetSpindleBaseSolids = New List(Of CustomMachineSolid)

        For Each solid As CustomMachineSolid In fromSpindle.CustomSpindleDefinition.CustomMachineSolids

            With solid

                If Not .Suppress Then

                    Select Case .SpindleLocation
                        Case espSpindleLocationType.espBase

                            GetSpindleBaseSolids.Add(solid)

                    End Select

                End If

            End With

        Next

    End Function

    ''' <summary>
    ''' Gets the spindle ID specified by the specified technology.
    ''' </summary>
    ''' <param name="technology">Technology that specifies the spindle ID.</param>
    ''' <returns>The spindle ID.</returns>
    Private Function GetSpindleId(technology As Technology) As Integer
        Return CInt(technology.Parameter(CStr(CL.JawSpindleId)).Value)
    End Function

    ''' <summary>
    ''' Gets the spindle speed in RPM from the specified technology.
    ''' </summary>
    ''' <param name="technology">Technology that specifies spindle speed.</param>
    ''' <returns>The spindle speed in RPM.</returns>
    Private Function GetSpindleSpeedRPM(technology As Technology) As Integer
        ' The value comes from the CL.Dwell parameter, rounded by CInt, so the technology must
        ' carry that parameter.
        Return CInt(technology.Parameter(CStr(CL.Dwell)).Value)
    End Function

    Private Function IsDefaultJaw(simuSolidKey As String, ByRef returnSpindleNumber As Integer) As Boolean

        ' Expected key form is "Spindle<n>_DefaultJaw…". For example, "Spindle2_DefaultJaw" gives
        ' 2.
        If Not simuSolidKey.StartsWith("Spindle", StringComparison.OrdinalIgnoreCase) Then Return False

        Dim returnValue As Boolean
        Dim underscoreIndex As Integer = simuSolidKey.IndexOf("_DefaultJaw", StringComparison.OrdinalIgnoreCase)
        If underscoreIndex > 0 Then

            ' The 7 skipped characters are "Spindle". A key with no number in between fails
            ' TryParse, which returns False and sets returnSpindleNumber to 0.
            returnValue = Integer.TryParse(simuSolidKey.Substring(7, underscoreIndex - 7), returnSpindleNumber)

        End If

        ' returnSpindleNumber is left untouched when "_DefaultJaw" is absent.
        Return returnValue

    End Function
    Private Function IsSimuClampOrFixture(simuSolid As Object, Optional ByRef returnSimuSolid As ISimuSolid = Nothing) As Boolean

        ' A clamp is tried first, then a fixture. returnSimuSolid is Nothing when the object is
        ' neither.
        returnSimuSolid = TryCast(simuSolid, SimuClamp)

        If returnSimuSolid IsNot Nothing Then Return True

        returnSimuSolid = TryCast(simuSolid, SimuFixture)

        Return (returnSimuSolid IsNot Nothing)

    End Function



#Region " Tool Queuing Methods "

    Private Function GetFirstToolExists(opTech As Technology) As Tool

        With opTech
            ' The first matching tool in this order wins.
            For Each clCode As CL In {CL.TechToolDescription, CL.SpindleToolId, CL.RightBlockToolId}
                If .HasClCode(clCode) Then

                    Dim technologyToolId As String = CStr(.Parameter(CStr(clCode)).Value)
                    Dim tool As Tool = Nothing
                    If ToolUtilities.ToolExists(activeDocument, technologyToolId, tool) Then
                        Return tool
                    End If

                End If
            Next
        End With

        Return Nothing

    End Function

    Private Function GetQueuedToolId(opTech As Technology) As String

        With opTech
            For Each clCode As CL In {CL.TechToolDescription, CL.SpindleToolId, CL.RightBlockToolId}
                If .HasClCode(clCode) Then

                    Dim technologyToolId As String = CStr(.Parameter(CStr(clCode)).Value)
                    If IsToolQueued(technologyToolId) Then
                        Return technologyToolId
                    End If

                End If
            Next
        End With

        Return Nothing

    End Function

    ''' <summary>
    ''' Determines if the specified tool is queued in any of the spindles.
    ''' </summary>
    ''' <param name="toolId">The tool ID to look for.</param>
    ''' <returns>True if the tool is queued; otherwise, False.</returns>
    Private Function IsToolQueued(toolId As String) As Boolean

        ' The comparison ignores case and covers all spindles. Lists still Nothing are skipped.
        Return toolQueue.Any(Function(list As List(Of KeyValuePair(Of String, Boolean?))) _
                                 list IsNot Nothing AndAlso
                                 list.Any(Function(entry As KeyValuePair(Of String, Boolean?)) _
                                              entry.Key.Equals(toolId,
                                                               StringComparison.OrdinalIgnoreCase)))

    End Function

    ''' <summary>
    ''' Queues the specified tool.
    ''' </summary>
    ''' <param name="opTech">The operation technology from which tool was selected.</param>
    ''' <param name="spindleId">The ID of the spindle this operation is using.</param>
    ''' <param name="tool">The tool object to queue.</param>
    ''' <param name="toolId">The tool ID of the tool to queue.</param>
    Private Sub QueueTool(opTech As Technology,
                          spindleId As Integer,
                          tool As Tool,
                          toolId As String,
                          Optional onOperationStart As Boolean = False)

        ' True means spin, False means stop, and Nothing means leave the jaws as they are. The
        ' technology type may override the tool's own turning flag.
        Dim isToolTurning? As Boolean = ToolUtilities.IsTurningTool(tool)
        Select Case opTech.TechnologyType
            Case espTechnologyType.espLathePunching,
                espTechnologyType.espLatheOutputProgram
                isToolTurning = Nothing
            Case espTechnologyType.espLatheGarrot
                isToolTurning = True
            Case espTechnologyType.espLatheBarFeed
                With CType(opTech, TechLatheBarfeed)
                    Select Case .BarFeedType
                        Case espBarfeedType.espBarfeedType_Unsynced
                            isToolTurning = False
                        Case espBarfeedType.espBarfeedType_Synced
                            isToolTurning = Nothing
                        Case Else
                    End Select
                End With
            Case Else
        End Select

        ' When the operation starts, the tool belongs to this spindle only.
        If onOperationStart Then

            ' Dequeue the tool from non-operating spindles
            Dim removeSpindleId As Integer
            For removeSpindleId = 1 To spindleCount
                If removeSpindleId <> spindleId Then
                    TryDequeueTool(removeSpindleId, toolId)
                End If
            Next

        End If

        'Get a reference to a list that stores the jaw-spinning state for
        'each tool used (are consecutively) by the current spindle's operations.
        With toolQueue(spindleId)

            ' Determine if this tool was previously queued by following this same procedure.
            ' That is, if there exists a queued tool that has the same tool ID,
            ' we can safely assume that at spindle used for that operation was also
            ' the same.
            Dim previousEntryIndex As Integer = -1
            Dim currentEntry As New KeyValuePair(Of String, Boolean?)(toolId, isToolTurning)

            If onOperationStart Then
                ' Existing entries for the tool are removed first, so the tool appears once.
                .FindAll(Function(entry As KeyValuePair(Of String, Boolean?)) _
                             entry.Key.Equals(toolId, StringComparison.OrdinalIgnoreCase)).ForEach(Sub(entry) .Remove(entry))
                ' If a tool that has not started yet is still queued, the starting tool goes to
                ' the front because it is now in use; otherwise it goes last.
                previousEntryIndex = .FindIndex(Function(entry As KeyValuePair(Of String, Boolean?)) _
                                                    toolsNotStarted(spindleId).Contains(entry.Key))

                If previousEntryIndex >= 0 Then

                    .Insert(0, currentEntry)

                Else

                    .Add(currentEntry)

                End If

                ' toolsNotStarted(spindleId) must already be a list here and below.
                toolsNotStarted(spindleId).Remove(toolId)

            Else

                'If no entry was found, add a new entry for this tool.
                .Add(currentEntry)
                toolsNotStarted(spindleId).Add(toolId)

            End If


            ' The state is updated only when the tool is the sole entry, or when it was put in
            ' front of a not-started tool that headed the list.
            If .Count = 1 OrElse previousEntryIndex = 0 Then
                'If this tool is the first tool on the stack,
                'determine if the current jaw-spinning state and desired jaw-spinning state is different.

                If Not shouldBeSpinning(spindleId).Equals(isToolTurning) Then
                    'When tool choice changes, we don't check whether the jaw's
                    ' spinning state is already correct because another tool may be validated to specify a state that does not match the current state but would
                    ' if this tool is invalidated (by the validate tool event argument). 
                    ' For example, take a workcell containing the following milling operations (with specified tool) in this order:
                    ' Operation A (Tool Q), Operation B (Tool R), and Operation C (Tool Q)
                    '
                    ' Assume the jaws are already spinning (Tool Q is nonturning and Tool R is turning).
                    ' Operation A has highest priority, so the simulate tool event is triggered for Tool Q 
                    ' and Operations B and C are queued.
                    ' Tool Q is invalidated, so the next operation, Operation B, is read (after the operation dequeued the 
                    ' onSimulateTool handler). Since Operation B uses Tool R to cut, the jaw remains spinning
                    ' (even without calling SpinJaws, since we had already called SpinJaws when Operation A was processed). 
                    shouldBeSpinning(spindleId) = isToolTurning
                    CheckShouldBeSpinning(spindleId)
                End If

            End If
        End With

    End Sub

    Private Sub TryDequeueTool(spindleId As Integer, toolId As String)
        With toolQueue(spindleId)

            If .Any(Function(entry As KeyValuePair(Of String, Boolean?)) _
                        entry.Key.Equals(toolId, StringComparison.OrdinalIgnoreCase)) Then

                .FindAll(Function(entry As KeyValuePair(Of String, Boolean?)) _
                             entry.Key.Equals(toolId, StringComparison.OrdinalIgnoreCase)).ForEach(Sub(entry) .Remove(entry))

                If .Any Then

                    ' The tool now in charge is the first one that has started. If none has
                    ' started and one entry remains, that entry is used. An empty list leaves the
                    ' state as it is.
                    Dim index As Integer = .FindIndex(Function(entry As KeyValuePair(Of String, Boolean?)) _
                                                          Not toolsNotStarted(spindleId).Contains(entry.Key))
                    If index < 0 AndAlso .Count = 1 Then index = 0

                    If index >= 0 Then

                        Dim dequeuedToolShouldBeSpinning As Boolean? = .ElementAt(index).Value
                        If Not dequeuedToolShouldBeSpinning.Equals(shouldBeSpinning(spindleId)) Then

                            'Set the should be spinning to whatever the dequeued tool should be doing
                            'now that the queued tool is dequeued.
                            shouldBeSpinning(spindleId) = dequeuedToolShouldBeSpinning
                            CheckShouldBeSpinning(spindleId)

                        End If
                    End If
                End If

            End If

        End With

    End Sub

#End Region

    Private Sub RefreshAllSpinningJaws()

        Dim spindleId As Integer
        For spindleId = 1 To spindleCount
            ' Removing first sets spinningJaws to Nothing, so SpinJawsOfSpindle rebuilds the fixtures
            ' instead of only re-enabling them.
            RemoveSpinningJawFixtures(spindleId)
            SpinJawsOfSpindle(spindleId)
        Next

    End Sub

    Private Sub RefreshSpinningJaws(technology As Technology)

        Dim spindleId As Integer = GetSpindleId(technology)
        RemoveSpinningJawFixtures(spindleId)
        SpinJawsOfSpindle(spindleId)

    End Sub

    Private Sub RemoveSpinningJawFixtures(spindleId As Integer)

        If spinningJaws(spindleId) IsNot Nothing Then

            With spinningJaws(spindleId)

                'Removes all jaw fixtures for the spindle. 
                ' A For Each loop won't work here because the list changes during the loop.
                Dim spindleFixtureIndex As Integer
                ' The index runs backwards because RemoveAt shifts later items.
                For spindleFixtureIndex = .Count - 1 To 0 Step -1

                    With .Item(spindleFixtureIndex)

                        .Enabled = False
                        .Visible = False
                        If SimulationCustomUtilities.RemoveFixture(fullSimu.Fixtures, .Key) Then
                            spinningJaws(spindleId).RemoveAt(spindleFixtureIndex)
                        End If

                    End With

                Next

                ' The default clamp is read again from fullSimu.Clamps by index on the next spin.
                ' chuckAssembly stays cached.
                defaultJawClamp(spindleId) = Nothing
                ' The whole list is dropped, even when RemoveFixture returned False for some
                ' fixture.
                spinningJaws(spindleId) = Nothing

            End With

        End If

    End Sub

    Private Sub ResumeSimulation()

        With simulation

            ' Replays the last command. Any other command resumes with Play.
            Select Case lastSimulationCommand

                Case SimulationCommand.MultiStepBack
                    .StepBack(.CutUpdateFrequencyBlocks)

                Case SimulationCommand.MultiStepForward
                    .Step(.CutUpdateFrequencyBlocks)

                Case SimulationCommand.Pause
                    .Pause()

                Case SimulationCommand.StepBack
                    .StepBack(1)

                Case SimulationCommand.StepForward
                    .Step(1)

                Case Else
                    .Play()

            End Select

        End With

    End Sub

    Private Sub SetDelayedUpdate(technology As Technology)

        delayedUpdate = technology.TechnologyType
        SetFireOnSimulateToolPathItem()

    End Sub

    Private Sub SpinJaws(spindleId As Integer)
        ' With synced spindles, every spindle follows.
        If Not spindlesSynced Then
            SpinJawsOfSpindle(spindleId)
        Else
            Dim syncedSpindleId As Integer
            For syncedSpindleId = 1 To spindleCount
                SpinJawsOfSpindle(syncedSpindleId)
            Next
        End If

    End Sub

    Private Sub SpinJawsOfSpindle(spindleId As Integer)

        ' Fixtures are built only once. Until they are removed, later calls only re-enable them.
        If spinningJaws(spindleId) Is Nothing Then

            spinningJaws(spindleId) = New List(Of SimuFixture)

            'Create spinning jaw fixtures.
            If defaultJawClamp(spindleId) Is Nothing AndAlso defaultJawClampIndex(spindleId).HasValue _
               Then defaultJawClamp(spindleId) = fullSimu.Clamps(defaultJawClampIndex(spindleId).Value)

            If defaultJawClamp(spindleId) IsNot Nothing Then

                If chuckAssembly(spindleId) Is Nothing Then

                    Dim parentAssembly As ISimuAssembly = Nothing
                    ' The grandparent of the assembly holding the clamp becomes the chuck
                    ' assembly, and its Parent is the axis the jaw is revolved about.
                    If TryGetParentAssembly(defaultJawClamp(spindleId), parentAssembly) Then

                        TryGetParentAssembly(parentAssembly, chuckAssembly(spindleId))

                    End If

                End If

                If chuckAssembly(spindleId) IsNot Nothing Then

                    With chuckAssembly(spindleId)

                        Dim spinningJaw As SimuFixture = CreateSpinningJaws(defaultJawClamp(spindleId), .Parent)
                        .Fixtures.Add(spinningJaw)
                        spinningJaws(spindleId).Add(spinningJaw)

                    End With

                End If

            End If

            Dim solid As CustomMachineSolid
            Dim index As Integer
            For index = 0 To jawAssemblySolids(spindleId).Count - 1

                solid = jawAssemblySolids(spindleId).Item(index)

                Dim fixture As SimuFixture = Nothing
                If SimulationCustomUtilities.FixtureExistsInAssemblies(solid.Name, fullSimu.Assemblies, fixture) Then

                    If chuckAssembly(spindleId) Is Nothing Then

                        Dim parentAssembly As ISimuAssembly = Nothing
                        If TryGetParentAssembly(fixture, parentAssembly) Then

                            TryGetParentAssembly(parentAssembly, chuckAssembly(spindleId))

                        End If

                    End If

                    If chuckAssembly(spindleId) IsNot Nothing Then

                        With chuckAssembly(spindleId)

                            Dim spinningJaw As SimuFixture = CreateSpinningJaws(fixture, .Parent)
                            .Fixtures.Add(spinningJaw)
                            spinningJaws(spindleId).Add(spinningJaw)

                        End With

                        If solid.SpindleLocation = espSpindleLocationType.espStaticJaw Then

                            ' A static jaw solid may appear as several fixtures with that name,
                            ' and all of them are switched. Other jaw locations switch only the
                            ' fixture found.
                            Dim fixtureArray As SimuFixture() = SimulationCustomUtilities.GetFixturesByName(
                                solid.Name,
                                fullSimu.Assemblies)
                            With fixtureArray
                                For i As Integer = .GetLowerBound(0) To .GetUpperBound(0)

                                    ' staticJawSolids(spindleId) must already be a list.
                                    staticJawSolids(spindleId).Add(fixtureArray.ElementAt(i))

                                Next

                            End With

                        Else
                            staticJawSolids(spindleId).Add(fixture)
                        End If

                    End If

                End If

            Next

            For index = 0 To spindleBaseSolids(spindleId).Count - 1

                Dim fixture As SimuFixture = Nothing

                If SimulationCustomUtilities.FixtureExistsInAssemblies(
                    spindleBaseSolids(spindleId)(index).Name, fullSimu.Assemblies, fixture) Then

                    Dim fixtureKey As String = fixture.Key
                    ' For example, "Chuck" on spindle 2 becomes "Chuck (Spindle2)" when "Chuck" is
                    ' already registered.
                    If chuckSimuSolids.ContainsKey(fixtureKey) Then fixtureKey &= " (Spindle" & CStr(spindleId) & ")"
                    ' A rebuild registers the same solid again, so the entry is replaced, not added.
                    chuckSimuSolids(fixtureKey) = fixture
                    If chuckAssembly(spindleId) Is Nothing Then

                        Dim parentAssembly As ISimuAssembly = Nothing
                        ' For base solids the direct containing assembly is used, not its
                        ' grandparent.
                        If TryGetParentAssembly(fixture, parentAssembly) Then

                            chuckAssembly(spindleId) = parentAssembly

                        End If

                    End If

                End If
            Next

        End If
        ' Runs on every call, whether or not the fixtures were just built.
        ToggleSpinningJaws(spindleId, True)

    End Sub
    ''' <summary>
    ''' Stops spinning jaws.
    ''' </summary>
    ''' <param name="spindleId">Spindle ID.</param>
    ''' <remarks>This method is called whenever it is necessary to stop spinning jaws.
    ''' The method does the following:
    ''' <list type="number">
    ''' <item>Disables spinning jaw solids for given spindle used in simulation.</item>
    ''' <item>Enables static jaw solids for given spindle used in simulation.</item>
    ''' </list>
    ''' </remarks>
    Private Sub StopSpinningJaws(spindleId As Integer)
        If Not spindlesSynced Then
            StopSpinningJawsOfSpindle(spindleId)
        Else
            Dim syncedSpindleId As Integer
            For syncedSpindleId = 1 To spindleCount
                StopSpinningJawsOfSpindle(syncedSpindleId)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Stops spinning jaws.
    ''' </summary>
    ''' <param name="spindleId">Spindle ID.</param>
    ''' <remarks>This method is called whenever it is necessary to stop spinning jaws.
    ''' The method does the following:
    ''' <list type="number">
    ''' <item>Disables spinning jaw solids for given spindle used in simulation.</item>
    ''' <item>Enables static jaw solids for given spindle used in simulation.</item>
    ''' </list>
    ''' </remarks>
    Private Sub StopSpinningJawsOfSpindle(spindleId As Integer)
        ToggleSpinningJaws(spindleId, False)
    End Sub
    Private Sub ToggleStaticJaws(spindleId As Integer, Optional enable As Boolean = True)
        'Enables static jaws
        With staticJawSolids(spindleId)
            For index As Integer = 0 To .Count - 1

                .Item(index).Enabled = enable

            Next
        End With
    End Sub
    Private Sub ToggleSpinningJaws(spindleId As Integer, Optional enable As Boolean = True)
        ' Static jaws go off before spinning jaws come on, and spinning jaws go off before static
        ' jaws come back, so the two are never enabled together.
        If enable Then ToggleStaticJaws(spindleId, Not enable)
        If spinningJaws(spindleId) IsNot Nothing Then
            'Shows spinning jaws
            With spinningJaws(spindleId)
                For index As Integer = 0 To .Count - 1

                    With .Item(index)

                        .Enabled = enable
                        .Visible = enable

                    End With

                Next
            End With
        End If

        'Enables static jaws
        If Not enable Then ToggleStaticJaws(spindleId)

    End Sub

    Public Shared Function SafeFormat(customFormat As String,
                                      defaultFormat As String,
                                      arg0 As Object) As String

        ' Falls back to the default format when the custom one throws. Returns an empty string
        ' when both throw.
        Dim result As String = TryFormat(customFormat, arg0)
        If result Is Nothing Then

            result = TryFormat(defaultFormat, arg0)
            If result Is Nothing Then

                Return String.Empty

            Else

                Return result

            End If

        Else

            Return result

        End If

    End Function

    Private Sub SynchronizeSpindles()

        Dim spindleID As Integer

        ' Any True makes every spindle spin. Only when every spindle's state (elements 1 to
        ' spindleCount) is False do all spindles stop. Otherwise nothing changes.
        If shouldBeSpinning.Any(Function(item As Boolean?) _
                                    item.Equals(True)) Then

            For spindleID = 1 To spindleCount
                SpinJawsOfSpindle(spindleID)
            Next

        ElseIf shouldBeSpinning.Skip(1).All(Function(item As Boolean?) _
                                                item.Equals(False)) Then


            For spindleId = 1 To spindleCount
                StopSpinningJawsOfSpindle(spindleId)
            Next

        End If

    End Sub

    Private Shared Function TryFormat(format As String, ParamArray args As Object()) As String

        Try

            Return String.Format(format, args)

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns the grandparent. Returns False when Parent is Nothing or an exception occurs, and in
    ''' the first case returnAssembly is unchanged.
    ''' </summary>
    Private Function TryGetParentAssembly(assembly As ISimuAssembly, ByRef returnAssembly As ISimuAssembly) As Boolean

        Try

            If assembly.Parent IsNot Nothing Then

                returnAssembly = assembly.Parent.Parent

                Return (returnAssembly IsNot Nothing)

            End If

        Catch ex As Exception

            Return False

        End Try

    End Function
    Private Function TryGetParentAssembly(clamp As ISimuClamp, ByRef returnAssembly As ISimuAssembly) As Boolean

        ' The ByRef argument is the loop variable. When nothing matches the result is False, so
        ' callers must check the result rather than returnAssembly.
        For Each returnAssembly In fullSimu.Assemblies
            If returnAssembly.Clamps.Cast(Of ISimuClamp)().Contains(clamp) Then
                Return True
            End If
        Next
    End Function
    Private Function TryGetParentAssembly(fixture As ISimuFixture, ByRef returnAssembly As ISimuAssembly) As Boolean
        For Each returnAssembly In fullSimu.Assemblies
            If returnAssembly.Fixtures.Cast(Of ISimuFixture)().Contains(fixture) Then
                Return True
            End If
        Next
    End Function

    Private Sub UnsyncSpindles()
        ' Clears the flag, then reapplies each spindle's own desired state. A state of Nothing
        ' leaves that spindle as it is.
        spindlesSynced = False
        Dim spindleId As Integer
        For spindleId = 1 To spindleCount

            If shouldBeSpinning(spindleId).Equals(True) Then
                SpinJawsOfSpindle(spindleId)
            ElseIf shouldBeSpinning(spindleId).Equals(False) Then
                StopSpinningJawsOfSpindle(spindleId)
            End If

        Next
    End Sub

    Private Sub WriteSolidInfo(id As Integer, solid As Object)

        ' id must be a key of the descriptor dictionaries; the collision handler passes 1 and 2.
        If solid IsNot Nothing Then

            Dim key As String = CType(solid, ISimuSolid).Key
            OutputWindowUtilitiesActive.WriteLine(SafeFormat(
                SolidDescriptor(id),
                SolidDescriptorDefault(id),
                key))

        Else

            OutputWindowUtilitiesActive.WriteLine(SolidNullDescriptor(id))

        End If

    End Sub

#End Region

#End Region

End Class
