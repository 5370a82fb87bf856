' Keeps ESPRIT operation technologies supplied with add-in CL parameters while a recognized
' machine model is active: rotary axis clamp flags and labels, the axis count, feed unit, length
' offset register, platter, finish cutting mode and four NC text blocks. It also lays these
' parameters out in a custom group on the technology page. Machine-mode changes and lathe or mill
' setup modifications decide whether the model qualifies and reload the rotary axes found on the
' setup. When the axis labels differ from the previous snapshot, every lathe or mill operation is
' rewritten through UpdateOperations and the AddCLCodes overloads. The isNTModel and
' supportCAxisOnly flags must be set before any rewrite, since they choose which codes are added.
' The CL file output handlers stamp each technology with the add-in version only while the output
' is written.
Imports CallaNia.AnnexLibraries.EspritAnnex
Imports CallaNia.ZaldaNoApplications

Partial Public Class UserParameterManager
    ''' <summary>
    ''' Lathe models for which the handlers stop before any codes are written; in the mode-change
    ''' handler the CL file output handlers are attached before this check.
    ''' </summary>
    Private ReadOnly ignoreModels As New List(Of String) From {"NLX", "NZ", "NZL", "NZX"}
    ''' <summary>
    ''' Lathe models allowed to list every rotary axis of the setup; any other recognized lathe
    ''' model sets supportCAxisOnly and gets a single default C axis slot.
    ''' </summary>
    Private ReadOnly supportAllRotaryAxes As New List(Of String) From {"NMV"}

    ''' <summary>
    ''' Number of clamp slots, matching codes RotaryAxis1Clamped to RotaryAxis9Clamped (4041 to
    ''' 4049); parent axes beyond this count get no slot.
    ''' </summary>
    Private Const MaximumRotaryAxisCount As Integer = 9

    Private activeDocument As Esprit.Document
    Private activeModelName As String
    ''' <summary>
    ''' True only for lathe models "NT" and "NTX"; it enables FinishCuttingMode and a feed unit on
    ''' drilling technologies.
    ''' </summary>
    Private isNTModel As Boolean
    ''' <summary>
    ''' Guard flags checked before calling the Try add and remove helpers, so attach and detach
    ''' calls are made only when the recorded state differs.
    ''' </summary>
    Private ClfileOutputHandlersAdded As Boolean
    Private OnEditHandlerAdded As Boolean
    ''' <summary>
    ''' When True, the setup's rotary axes are ignored and each milling or park technology gets only
    ''' a default C axis in slot 1.
    ''' </summary>
    Private supportCAxisOnly As Boolean

    Private WithEvents latheMachineSetup As Esprit.LatheMachineSetup
    Private WithEvents millMachineSetup As Esprit.MillMachineSetup
    Private operations As Esprit.Operations

    ''' <summary>
    ''' Rotary and C axes of the current setup: for a lathe in the order turrets, spindles,
    ''' tailstock, steady rests; for a mill, table then turret.
    ''' </summary>
    Private allAvailableRotaryAxes As List(Of Esprit.CustomMachineAxis)
    ''' <summary>
    ''' Two-element label snapshot: index 0 holds the previous list and index 1 the current one, and
    ''' comparing them decides whether operations are rewritten.
    ''' </summary>
    Private allAvailableRotaryAxesLabels(1) As List(Of String)

    ''' <summary>
    ''' Technology open in the editor; OnCustomizeGui and the HasCLCode helpers dereference it, so
    ''' it must be set before the page is customized.
    ''' </summary>
    Private editedTechnology As EspritTechnology.Technology
    Private technologyUtility As EspritTechnology.TechnologyUtility

    ''' <summary>
    ''' Created on first use when child axes are merged, then reused by Distinct and Contains to
    ''' compare axes.
    ''' </summary>
    Private customMachineAxisComparer As CustomMachineAxisComparer

    ''' <summary>
    ''' Lathe, mill, wire and mill-mold modes check the model and refresh axes, and mill-turn only
    ''' attaches the edit handler. Any other mode detaches both handler sets and drops the
    ''' operations and technology utility references.
    ''' </summary>
    Private Sub activeDocument_OnMachineModeChange(ByVal machineMode As EspritConstants.espMachiningMode)
        ' Reset first so that an early exit for an unrecognized or ignored model leaves no stale
        ' C-only restriction.
        supportCAxisOnly = False

        Select Case machineMode
            Case EspritConstants.espMachiningMode.espLatheMode, EspritConstants.espMachiningMode.espMillMode, EspritConstants.espMachiningMode.espMillTurnMode, EspritConstants.espMachiningMode.espWireMode, EspritConstants.espMachiningMode.espMillMoldMode
                If machineMode = EspritConstants.espMachiningMode.espLatheMode Then
                    If Not Connect.ZaldaNoMachineDataManager.IsZaldaNoModel(latheMachineSetup, activeModelName, Nothing) Then
                        Exit Sub
                    End If

                    If Not ClfileOutputHandlersAdded Then
                        TryAddClfileOutputHandlers()
                    End If

                    If ignoreModels.Contains(activeModelName) Then
                        Exit Sub
                    End If

                    isNTModel = (activeModelName = "NT" OrElse activeModelName = "NTX")
                    supportCAxisOnly = Not supportAllRotaryAxes.Contains(activeModelName)

                    UpdateAllAvailableRotaryAxesLathe()
                    ' Runs even when the axis update above already rewrote operations, so a
                    ' first-time or unchanged setup is still processed.
                    UpdateOperations()
                ElseIf machineMode <> EspritConstants.espMachiningMode.espMillTurnMode Then
                    If Not Connect.ZaldaNoMachineDataManager.IsZaldaNoModel(millMachineSetup, activeModelName, Nothing) Then
                        Exit Sub
                    End If

                    If Not ClfileOutputHandlersAdded Then
                        TryAddClfileOutputHandlers()
                    End If

                    ' Mill models never use NT handling, and supportCAxisOnly stays False from the
                    ' reset, so all setup axes are listed.
                    isNTModel = False

                    UpdateAllAvailableRotaryAxesMill()
                    UpdateOperations()
                End If

                If Not OnEditHandlerAdded Then
                    TryAddOnEditHandler()
                End If
            Case Else
                ' Leaving the supported modes detaches handlers and releases references; a later
                ' supported mode reattaches them through the steps above.
                ClearTechnologyUtility()
        End Select
    End Sub

    ''' <summary>
    ''' Detaches the output handlers tied to operations, then the edit handler tied to the
    ''' technology utility, each only if its reference exists and its flag is set.
    ''' </summary>
    Private Sub ClearTechnologyUtility()
        If Not operations Is Nothing Then
            If ClfileOutputHandlersAdded Then
                TryRemoveClfileOutputHandlers()
            End If

            operations = Nothing
        End If

        If Not technologyUtility Is Nothing Then
            If OnEditHandlerAdded Then
                TryRemoveOnEditHandler()
            End If

            technologyUtility = Nothing
        End If
    End Sub

    ''' <summary>
    ''' In lathe mode, a recognized, non-ignored model refreshes flags and axes and makes sure the
    ''' handlers exist, while an unrecognized model detaches them. An ignored model leaves the
    ''' handler state as it was.
    ''' </summary>
    Private Sub latheMachineSetup_OnModify() Handles latheMachineSetup.OnModify
        supportCAxisOnly = False
        ' The lathe setup can change while another mode is active; only lathe mode acts on it
        ' here.
        If activeDocument.MachiningMode <> EspritConstants.espMachiningMode.espLatheMode Then
            Exit Sub
        End If

        If Connect.ZaldaNoMachineDataManager.IsZaldaNoModel(latheMachineSetup, activeModelName, Nothing) Then
            If ignoreModels.Contains(activeModelName) Then
                Exit Sub
            End If

            supportCAxisOnly = Not supportAllRotaryAxes.Contains(activeModelName)
            ' Set before the rotary axes are compared, since a change of labels rewrites the
            ' operations with this flag.
            isNTModel = (activeModelName = "NT" OrElse activeModelName = "NTX")

            ' Unlike the mode-change path, UpdateOperations is not called directly, so operations
            ' are rewritten only when the label list changed.
            UpdateAllAvailableRotaryAxesLathe()

            If Not ClfileOutputHandlersAdded Then
                TryAddClfileOutputHandlers()
            End If

            If Not OnEditHandlerAdded Then
                TryAddOnEditHandler()
            End If
        Else
            If ClfileOutputHandlersAdded Then
                TryRemoveClfileOutputHandlers()
            End If

            If OnEditHandlerAdded Then
                TryRemoveOnEditHandler()
            End If

            isNTModel = False
        End If
    End Sub

    ''' <summary>
    ''' Mill counterpart, keyed on MachiningType rather than MachiningMode; neither the ignore list
    ''' nor the C-only rule applies to mill models.
    ''' </summary>
    Private Sub millMachineSetup_OnModify() Handles millMachineSetup.OnModify
        If activeDocument.MachiningType <> EspritConstants.espMachiningType.espMill Then
            Exit Sub
        End If

        isNTModel = False
        supportCAxisOnly = False

        If Connect.ZaldaNoMachineDataManager.IsZaldaNoModel(millMachineSetup, activeModelName, Nothing) Then
            UpdateAllAvailableRotaryAxesMill()

            If Not ClfileOutputHandlersAdded Then
                TryAddClfileOutputHandlers()
            End If

            If Not OnEditHandlerAdded Then
                TryAddOnEditHandler()
            End If
        Else
            If ClfileOutputHandlersAdded Then
                TryRemoveClfileOutputHandlers()
            End If

            If OnEditHandlerAdded Then
                TryRemoveOnEditHandler()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removing the version code after output means it stays on the technology only while the CL
    ''' file is written.
    ''' </summary>
    Private Sub operations_AfterClfileOutput(ByVal Operation As Object)
        Dim esprOperation = DirectCast(Operation, Esprit.Operation)
        Dim technology = DirectCast(esprOperation.Technology, EspritTechnology.ITechnology)

        With technology
            If .HasClCode(CL_.ZaldaNoAddInVersion) Then
                .RemoveClCode(CLStr_.ZaldaNoAddInVersion)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Remove-then-add makes the code always carry the current add-in version as text, whatever
    ''' value or code type was stored before.
    ''' </summary>
    Private Sub operations_BeforeClfileOutput(ByVal Operation As Object)
        Dim esprOperation = DirectCast(Operation, Esprit.Operation)
        Dim technology = DirectCast(esprOperation.Technology, EspritTechnology.ITechnology)

        With technology
            If .HasClCode(CL_.ZaldaNoAddInVersion) Then
                .RemoveClCode(CLStr_.ZaldaNoAddInVersion)
            End If

            .AddClCode(CL_.ZaldaNoAddInVersion, EspritConstants.espTechnologyCodeType.espTechnologyText, "ZaldaNoAddInVersion").Value = ZaldaNoMachineDataManager.ZaldaNoAddInVersion
        End With
    End Sub

    ''' <summary>
    ''' Returns early when the page's technology type differs from editedTechnology. Otherwise it
    ''' builds the IXRAREX group with up to three subgroups, each created only when it gets at least
    ''' one control.
    ''' </summary>
    Private Sub technologyUtility_OnCustomizeGui(ByVal Technology As Object, ByVal TechPageGuiInfo As Object)
        Dim customEditedTechnology = DirectCast(Technology, EspritTechnology.Technology)

        If customEditedTechnology.TechnologyType <> editedTechnology.TechnologyType Then
            Exit Sub
        End If

        Dim techInfo As ESPRIT.TechPageGUI.TechInfo = DirectCast(TechPageGuiInfo, ESPRIT.TechPageGUI.TechInfo)

        Dim ixraRexGroup = TechPageUtilities.AddGroup(techInfo, "UserParameterManager.IXRAREX", My.Resources.Resources.IXRAREXTabText)

        Dim subGroups(2) As ESPRIT.TechPageGUI.SubGroup

        ' These tests read editedTechnology rather than the page's technology, and count only
        ' parameters flagged UserAdded.
        Dim hasFeedUnitCLCode = HasCLCodeUserAdded(CLCodes.CL.FEED_UNIT)
        Dim hasFinishCuttingModeCLCode = HasCLCodeUserAdded(CL_.FinishCuttingMode)
        Dim hasLengthCompRegisterCLCode = HasCLCodeUserAdded(CLCodes.CL.LENOFF_REG)
        ' Platter also requires the AddPlatter setting, the same condition under which AddCLCodes
        ' creates it.
        Dim hasPlatterCLCode = My.Settings.AddPlatter AndAlso HasCLCodeUserAdded(CL_.Platter)

        If hasFeedUnitCLCode OrElse hasFinishCuttingModeCLCode OrElse hasLengthCompRegisterCLCode OrElse hasPlatterCLCode Then
            subGroups(0) = TechPageUtilities.AddSubGroup(ixraRexGroup, "CuttingConditions", My.Resources.Resources.CuttingConditionsGroup)

            If hasFeedUnitCLCode Then
                TechPageUtilities.AddEnum(subGroups(0), "FeedUnit", CLCodes.CL.FEED_UNIT)
            End If

            If hasFinishCuttingModeCLCode Then
                TechPageUtilities.AddEnum(subGroups(0), "FinishCuttingMode", CL_.FinishCuttingMode)
            End If

            If hasLengthCompRegisterCLCode Then
                TechPageUtilities.AddInteger(subGroups(0), "LengthCompRegister", CLCodes.CL.LENOFF_REG)
            End If

            If hasPlatterCLCode Then
                TechPageUtilities.AddInteger(subGroups(0), "Platter", CL_.Platter)
            End If
        End If

        If HasRotaryAxisClampedCode() Then
            subGroups(1) = TechPageUtilities.AddSubGroup(ixraRexGroup, "RotaryAxisClamping", My.Resources.Resources.RotaryAxisClampingGroup)

            ' Slots with a blank caption are skipped, and AddCLCodesForRotaryAxes blanks the
            ' caption of slots above the axis count, so unused slots get no control.
            For cLCode As Integer = CL_.RotaryAxis1Clamped To CL_.RotaryAxisClampedMax
                If customEditedTechnology.HasClCode(cLCode) AndAlso Not String.IsNullOrWhiteSpace(customEditedTechnology.Item(CStr(cLCode)).Caption) Then
                    TechPageUtilities.AddEnum(subGroups(1), "RotaryAxis" & cLCode & "Clamped", cLCode)
                End If
            Next
        End If

        With customEditedTechnology
            ' Flags are in the fixed order BeforeApproach, AfterApproach, BeforeRetract,
            ' AfterRetract, and the indices below rely on it.
            Dim hasInsertCodes = {.HasClCode(CL_.BeforeApproach),
                                  .HasClCode(CL_.AfterApproach),
                                  .HasClCode(CL_.BeforeRetract),
                                  .HasClCode(CL_.AfterRetract)}
            If hasInsertCodes.Any(Function(item) item) Then
                subGroups(2) = TechPageUtilities.AddSubGroup(ixraRexGroup, "InsertNCCodeBlocks", My.Resources.Resources.AddNCCodeBlocksGroup)

                If hasInsertCodes(0) Then
                    TechPageUtilities.AddText(subGroups(2), "BeforeApproachBlock", CL_.BeforeApproach)
                End If

                If hasInsertCodes(1) Then
                    TechPageUtilities.AddText(subGroups(2), "AfterApproachBlock", CL_.AfterApproach)
                End If

                If hasInsertCodes(2) Then
                    TechPageUtilities.AddText(subGroups(2), "BeforeRetractBlock", CL_.BeforeRetract)
                End If

                If hasInsertCodes(3) Then
                    TechPageUtilities.AddText(subGroups(2), "AfterRetractBlock", CL_.AfterRetract)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' When an operation has children but no rotary axes of its own, the children's axes are merged
    ''' and passed down to each child before the operation's own codes are set.
    ''' </summary>
    Private Sub AddCLCodes(ByVal operation As Esprit.Operation,
                           ByVal operationTechnology As EspritTechnology.ITechnology)
        Dim rotaryAxes = GetRotaryAxes(operation)

        ' Example: children using B, C and B give merged axes {B, C}; a child using only B gets
        ' both slots, but its C slot gets value -1 and no new caption.
        If operation.Count > 0 AndAlso Not rotaryAxes.Any() Then
            If supportCAxisOnly Then
                For index = 1 To operation.Count
                    Dim childOperation = operation.Item(index)
                    Dim childTechnology = DirectCast(childOperation.Technology, EspritTechnology.Technology)

                    AddCLCodes(childTechnology)
                Next
            Else
                Dim allChildRotaryAxes As New List(Of Esprit.CustomMachineAxis)
                Dim childRotaryAxesByOperation As New Dictionary(Of String, IEnumerable(Of Esprit.CustomMachineAxis))

                For index = 1 To operation.Count
                    Dim childOperation = operation.Item(index)
                    Dim childrenRotaryAxes = GetRotaryAxes(childOperation)

                    allChildRotaryAxes.AddRange(childrenRotaryAxes)
                    ' Dictionary.Add throws if two children share a Key.
                    childRotaryAxesByOperation.Add(childOperation.Key, childrenRotaryAxes)
                Next

                If customMachineAxisComparer Is Nothing Then
                    customMachineAxisComparer = New CustomMachineAxisComparer()
                End If

                ' Distinct keeps the first occurrence of each axis in child order; the result is
                ' deferred and is enumerated again by each consumer below.
                rotaryAxes = allChildRotaryAxes.Distinct(customMachineAxisComparer)

                For index = 1 To operation.Count
                    Dim childOperation = operation.Item(index)
                    Dim childTechnology = DirectCast(childOperation.Technology, EspritTechnology.Technology)

                    If Not childRotaryAxesByOperation.ContainsKey(childOperation.Key) Then
                        Continue For
                    End If

                    AddCLCodes(childTechnology, rotaryAxes, childRotaryAxesByOperation.Item(childOperation.Key))
                Next
            End If
        End If

        ' rotaryAxes is either the operation's own axes or the merged child axes; in C-only mode
        ' AddCLCodesForRotaryAxes does not read it.
        AddCLCodes(operationTechnology, rotaryAxes)
    End Sub

    ''' <summary>
    ''' Adds any missing add-in codes to one technology and refreshes the captions of user-added
    ''' ones; for the plain codes an existing value is kept.
    ''' </summary>
    Private Sub AddCLCodes(ByVal technology As EspritTechnology.ITechnology,
                           Optional ByVal parentRotaryAxes As IEnumerable(Of Esprit.CustomMachineAxis) = Nothing,
                           Optional ByVal childRotaryAxes As IEnumerable(Of Esprit.CustomMachineAxis) = Nothing)
        ' Park technologies get rotary axis codes like milling does, but they are excluded from
        ' FinishCuttingMode below.
        Dim isPark = TechnologyUtilities.IsPark(technology)
        Dim isNotCustomCycle = Not TechnologyUtilities.IsCustomCycle(technology)

        With technology
            ' Unless supportCAxisOnly is set, parentRotaryAxes must not be Nothing, because
            ' AddCLCodesForRotaryAxes counts it.
            If isPark OrElse TechnologyUtilities.IsMilling(technology) Then
                AddCLCodesForRotaryAxes(technology, parentRotaryAxes, childRotaryAxes)
            End If

            If My.Settings.AddPlatter AndAlso TechnologyUtilities.IsMillOrMillMold(technology) Then
                If Not .HasClCode(CL_.Platter) Then
                    .AddClCode(CL_.Platter, EspritConstants.espTechnologyCodeType.espTechnologyInteger, "Platter").Value = 0
                End If

                SetCaption(.Item(CLStr_.Platter), "Platter")
            End If

            If technology.TechnologyType = EspritTechnology.espTechnologyType.espMill_MillTurn OrElse TechnologyUtilities.IsMillTurn(technology) Then
                If Not .HasClCode(CLCodes.CL.LENOFF_REG) Then
                    .AddClCode(CLCodes.CL.LENOFF_REG, EspritConstants.espTechnologyCodeType.espTechnologyInteger, "LengthCompRegister").Value = 0
                End If

                SetCaption(.Item(CStr(CLCodes.CL.LENOFF_REG)), My.Resources.LengthCompRegisterCaption)
            End If

            ' A feed unit is added for NT drilling, or, with AddFeedUnit on, when both the
            ' per-minute and per-revolution codes exist; a new code defaults to espFPM.
            If (isNTModel AndAlso IsDrilling(technology)) OrElse
               (My.Settings.AddFeedUnit AndAlso
                .HasClCode(CLCodes.CL.FEED_UNIT_PER_MIN) AndAlso
                .HasClCode(CLCodes.CL.FEED_UNIT_PER_REV)) Then
                If Not .HasClCode(CLCodes.CL.FEED_UNIT) Then
                    .AddClCode(CLCodes.CL.FEED_UNIT, EspritConstants.espTechnologyCodeType.espTechnologyEnumeration, "FeedUnit").Value = EspritConstants.espFeedUnit.espFPM
                End If

                SetCaption(.Item(CStr(CLCodes.CL.FEED_UNIT)), My.Resources.FeedUnitCaption)
            Else
                If .HasClCode(CLCodes.CL.FEED_UNIT) Then
                    SetCaption(.Item(CStr(CLCodes.CL.FEED_UNIT)), My.Resources.FeedUnitCaption)
                End If
            End If
        End With

        ' FinishCuttingMode goes only to NT models on technologies that are not custom cycles,
        ' parks or turning transitions, and it starts at 0.
        If isNTModel Then
            If isNotCustomCycle Then
                If Not isPark AndAlso Not TechnologyUtilities.IsTurningTransition(technology) Then
                    With technology
                        If Not .HasClCode(CL_.FinishCuttingMode) Then
                            .AddClCode(CL_.FinishCuttingMode, EspritConstants.espTechnologyCodeType.espTechnologyBoolean, "FinishCuttingMode").Value = 0
                        End If

                        SetCaption(.Item(CLStr_.FinishCuttingMode), My.Resources.FinishCuttingMode)
                    End With
                End If
            End If
        End If

        ' Custom cycles get none of the four NC text slots; the other technologies get them empty
        ' so the page can offer them.
        If isNotCustomCycle Then
            AddStringCLCode(technology, CL_.BeforeApproach, CLStr_.BeforeApproach, "BeforeApproach", My.Resources.BeforeApproach)
            AddStringCLCode(technology, CL_.AfterApproach, CLStr_.AfterApproach, "AfterInitialApproachText", My.Resources.AfterApproach)
            AddStringCLCode(technology, CL_.BeforeRetract, CLStr_.BeforeRetract, "BeforeFinalRetractText", My.Resources.BeforeRetract)
            AddStringCLCode(technology, CL_.AfterRetract, CLStr_.AfterRetract, "EndOperationText", My.Resources.AfterRetract)
        End If
    End Sub

    ''' <summary>
    ''' Writes clamp and label codes for each slot, clears the slots that are not used, and stores
    ''' the final slot count in RotaryAxisCount.
    ''' </summary>
    Private Sub AddCLCodesForRotaryAxes(ByVal technology As EspritTechnology.ITechnology,
                                        Optional ByVal parentRotaryAxes As IEnumerable(Of Esprit.CustomMachineAxis) = Nothing,
                                        Optional ByVal childRotaryAxes As IEnumerable(Of Esprit.CustomMachineAxis) = Nothing)
        Dim isWrap = TechnologyUtilities.IsWrap(technology)

        Dim rotaryAxisCount As Integer = 0
        ' In lathe mode a default C axis is appended, unless one of the listed axes is parallel to
        ' Z.
        Dim addDefaultCAxis As Boolean = activeDocument.MachiningMode = EspritConstants.espMachiningMode.espLatheMode

        If Not supportCAxisOnly Then
            ' Example: 11 parent axes give a count of 9, and axes 10 and 11 get no slot.
            rotaryAxisCount = If(parentRotaryAxes.Count > MaximumRotaryAxisCount, MaximumRotaryAxisCount, parentRotaryAxes.Count)

            ' Walks from the highest slot down; once an axis parallel to Z is seen,
            ' addDefaultCAxis stays False for the rest of the loop.
            For rotaryAxisIndex = rotaryAxisCount To 1 Step -1
                Dim rotaryAxisParent = parentRotaryAxes(rotaryAxisIndex - 1)

                If addDefaultCAxis Then
                    addDefaultCAxis = Not ComGeometryUtilities.IsParallelToZ(rotaryAxisParent)
                End If

                Dim include As Boolean = childRotaryAxes Is Nothing OrElse
                                         childRotaryAxes.Contains(rotaryAxisParent, customMachineAxisComparer)

                ' Only the highest-index axis, which is visited first, is treated as the wrap axis
                ' and created hidden.
                Dim isWrapRotaryAxis As Boolean = rotaryAxisIndex = rotaryAxisCount AndAlso isWrap

                AddCLCodesForRotaryAxis(technology, rotaryAxisParent.Label, rotaryAxisIndex, include, isWrapRotaryAxis)
            Next
        End If

        ' Example: lathe mode with two axes, neither parallel to Z, puts them in slots 1 and 2,
        ' the default C axis in slot 3, and the count becomes 3. In C-only mode the count starts
        ' at 0, so the C axis takes slot 1.
        If addDefaultCAxis OrElse supportCAxisOnly Then
            rotaryAxisCount += 1
            AddCLCodesForRotaryAxis(technology, My.Resources.DefaultCAxisLabel, rotaryAxisCount, True, isWrap)
        End If

        With technology
            ' Slots above the count lose their caption and are set to 1; with a count of 3, codes
            ' 4044 to 4049 are cleared if present.
            For rotaryAxisIndex = rotaryAxisCount + 1 To MaximumRotaryAxisCount
                Dim cLCode = CL_.RotaryAxis1Clamped - 1 + rotaryAxisIndex

                If .HasClCode(cLCode) Then
                    With .Item(CStr(cLCode))
                        .Caption = String.Empty
                        .Value = 1
                    End With
                End If
            Next

            ' A RotaryAxisCount code of any other type is replaced, so the integer value written
            ' below fits.
            If .HasClCode(CL_.RotaryAxisCount) Then
                If .Item(CLStr_.RotaryAxisCount).TechnologyCodeType <> EspritConstants.espTechnologyCodeType.espTechnologyInteger Then
                    .RemoveClCode(CL_.RotaryAxisCount)
                End If
            End If

            If Not .HasClCode(CL_.RotaryAxisCount) Then
                .AddClCode(CL_.RotaryAxisCount, EspritConstants.espTechnologyCodeType.espTechnologyInteger, "RotaryAxisCount")
            End If

            .Item(CLStr_.RotaryAxisCount).Value = rotaryAxisCount
        End With
    End Sub

    ''' <summary>
    ''' Maps a slot index to its codes: clamp = 4040 + index and label = clamp + 500, so index 2
    ''' gives 4042 and 4542.
    ''' </summary>
    Private Sub AddCLCodesForRotaryAxis(ByVal technology As EspritTechnology.ITechnology,
                                        ByVal axisLabel As String,
                                        ByVal index As Integer,
                                        ByVal showCaption As Boolean,
                                        Optional ByVal makeHidden As Boolean = False)
        With technology
            Dim cLCode = CL_.RotaryAxis1Clamped - 1 + index
            Dim cLCodeLabel = cLCode + 500

            If Not .HasClCode(cLCodeLabel) Then
                .AddClCode(cLCodeLabel, EspritConstants.espTechnologyCodeType.espTechnologyText, "RotaryAxis" & index & "Label")
            End If

            ' The label is overwritten on every call, so it follows renamed axes.
            .Item(CStr(cLCodeLabel)).Value = axisLabel

            Dim rotaryAxisClampedCLCode As EspritTechnology.Parameter = Nothing

            ' The hidden state and starting value are decided only when the clamp code is first
            ' created; later calls keep them unless the rules below change the value.
            If .HasClCode(cLCode) Then
                rotaryAxisClampedCLCode = .Item(CStr(cLCode))
            Else
                rotaryAxisClampedCLCode = .AddClCode(cLCode, EspritConstants.espTechnologyCodeType.espTechnologyCheckBox, "RotaryAxis" & index & "Clamped")

                If makeHidden Then
                    rotaryAxisClampedCLCode.Hidden = True
                End If

                ' A new hidden wrap slot starts at 0 and a visible slot at 1.
                rotaryAxisClampedCLCode.Value = If(makeHidden, 0, 1)
            End If

            With rotaryAxisClampedCLCode
                ' A captioned slot that is hidden is forced to 0 each time; an axis the child does
                ' not use gets -1 and no new caption.
                If showCaption Then
                    .Caption = SafeFormat(My.Resources.AxisClampedCaption, "{0} Axis Clamped", axisLabel)

                    If .Hidden Then
                        .Value = 0
                    End If
                Else
                    .Value = -1
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' Creates an empty text code if it is missing; the caption is applied only when the parameter
    ''' is user-added.
    ''' </summary>
    Private Sub AddStringCLCode(ByVal technology As EspritTechnology.ITechnology, ByVal clCode As Integer, ByVal clCodeStr As String, ByVal name As String, ByVal caption As String)
        With technology
            If Not .HasClCode(clCode) Then
                .AddClCode(clCode, EspritConstants.espTechnologyCodeType.espTechnologyText, name).Value = String.Empty
            End If

            SetCaption(.Item(clCodeStr), caption)
        End With
    End Sub

    ''' <summary>
    ''' Rewrites operations when the previous and current label lists differ in length, or differ at
    ''' any position under case-insensitive comparison. Example: {"B","C"} and {"b","C"} count as
    ''' equal, but {"B","C"} and {"C","B"} do not. Both lists must be set.
    ''' </summary>
    Private Sub CheckRotaryAxes()
        If allAvailableRotaryAxesLabels(0).Count = allAvailableRotaryAxesLabels(1).Count Then
            With allAvailableRotaryAxesLabels(0)
                For index = 0 To .Count - 1
                    If Not .Item(index).Equals(allAvailableRotaryAxesLabels(1).Item(index), StringComparison.OrdinalIgnoreCase) Then
                        UpdateOperations()
                        Exit Sub
                    End If
                Next
            End With
        Else
            UpdateOperations()
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from tailstock or steady rest axes are swallowed, so the other components still
    ''' contribute their axes.
    ''' </summary>
    Private Function GetRotaryAxes(ByVal latheMachineSetup As Esprit.ILatheMachineSetup) As List(Of Esprit.CustomMachineAxis)
        Dim rotaryAxes As New List(Of Esprit.CustomMachineAxis)

        With latheMachineSetup
            For Each turret As Esprit.Turret In .Turrets
                rotaryAxes.AddRange(GetRotaryAxes(turret.CustomTurretDefinition.CustomMachineAxes))
            Next

            For Each spindle As Esprit.Spindle In .Spindles
                rotaryAxes.AddRange(GetRotaryAxes(spindle.CustomSpindleDefinition.CustomMachineAxes))
            Next

            If Not .Tailstock Is Nothing Then
                Try
                    rotaryAxes.AddRange(GetRotaryAxes(.Tailstock.CustomMachineAxes))
                Catch ex As Exception
                    ' do nothing
                End Try
            End If

            For Each steadyRest As Esprit.SteadyRest In .SteadyRests
                Try
                    rotaryAxes.AddRange(GetRotaryAxes(steadyRest.CustomMachineAxes))
                Catch ex As Exception
                    ' do nothing
                End Try
            Next
        End With

        Return rotaryAxes
    End Function

    Private Function GetRotaryAxes(ByVal millMachineSetup As Esprit.IMillMachineSetup) As List(Of Esprit.CustomMachineAxis)
        Dim rotaryAxes As New List(Of Esprit.CustomMachineAxis)

        With millMachineSetup
            rotaryAxes.AddRange(GetRotaryAxes(.CustomTableDefinition.CustomMachineAxes))
            rotaryAxes.AddRange(GetRotaryAxes(.CustomTurretDefinition.CustomMachineAxes))
        End With

        Return rotaryAxes
    End Function

    ''' <summary>
    ''' The query is deferred: operation.GetRotaryAxes() is called again each time the result is
    ''' enumerated, and the As clause casts each item.
    ''' </summary>
    Private Function GetRotaryAxes(ByVal operation As Esprit.Operation) As IEnumerable(Of Esprit.CustomMachineAxis)
        ' strongly typed microsoft magic
        Return From axis As Esprit.CustomMachineAxis In operation.GetRotaryAxes() Where IsRotaryAxis(axis)
    End Function

    Private Function GetRotaryAxes(ByVal customMachineAxes As Esprit.ICustomMachineAxes) As IEnumerable(Of Esprit.CustomMachineAxis)
        Return From axis As Esprit.CustomMachineAxis In customMachineAxes Where IsRotaryAxis(axis)
    End Function

    Private Function HasCLCodeUserAdded(ByVal clcode As Integer) As Boolean
        With editedTechnology
            If .HasClCode(clcode) AndAlso .Item(CStr(clcode)).UserAdded Then
                Return True
            End If
        End With

        Return False
    End Function

    ''' <summary>
    ''' Returns False when none of codes 4041 to 4049 exists, because a VB function that ends its
    ''' loop without returning yields the Boolean default.
    ''' </summary>
    Private Function HasRotaryAxisClampedCode() As Boolean
        For cLCode As Integer = CL_.RotaryAxis1Clamped To CL_.RotaryAxis9Clamped
            If editedTechnology.HasClCode(cLCode) Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Matches on the runtime type name, which must start with "ITech" and contain "Drill",
    ''' ignoring case.
    ''' </summary>
    Private Function IsDrilling(ByVal technology As EspritTechnology.ITechnology) As Boolean
        Dim technologyTypeName As String = TypeName(technology)
        Return technologyTypeName.IndexOf("Drill", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso technologyTypeName.StartsWith("ITech", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function IsLatheOrMill(ByVal technology As EspritTechnology.ITechnology) As Boolean
        Return TechnologyUtilities.IsLathe(technology) OrElse TechnologyUtilities.IsMillOrMillMold(technology)
    End Function

    ''' <summary>
    ''' C axes count as rotary here, alongside general rotary axes.
    ''' </summary>
    Private Function IsRotaryAxis(ByVal customMachineAxis As Esprit.ICustomMachineAxis) As Boolean
        Return customMachineAxis.Type = EspritConstants.espMachineAxisType.espRotaryAxis OrElse customMachineAxis.Type = EspritConstants.espMachineAxisType.espCAxis
    End Function

    ''' <summary>
    ''' Tries the resource format first, then the fallback, then returns an empty string; a bad
    ''' placeholder such as "{1}" makes TryFormat return Nothing, so the next format is used.
    ''' </summary>
    Public Shared Function SafeFormat(ByVal customFormat As String, ByVal defaultFormat As String, ByVal arg0 As Object) As String
        Return If(TryFormat(customFormat, arg0), If(TryFormat(defaultFormat, arg0), String.Empty))
    End Function

    ''' <summary>
    ''' Captions are written only on user-added parameters, so built-in codes keep their own
    ''' captions.
    ''' </summary>
    Private Shared Sub SetCaption(ByVal parameter As EspritTechnology.Parameter, ByVal caption As String)
        With parameter
            If .UserAdded Then
                .Caption = caption
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds user-added parameters that have a caption: all of them are removed, then re-added
    ''' from the highest code to the lowest. Two parameters with the same ClCode would make
    ''' SortedDictionary.Add throw.
    ''' </summary>
    Private Shared Sub SortUserAddedCLCodes(ByVal technology As EspritTechnology.ITechnology)
        Dim cLCodes As New SortedDictionary(Of Integer, ParameterData)

        For Each parameter As EspritTechnology.Parameter In technology
            With parameter
                If .UserAdded AndAlso Not String.IsNullOrEmpty(.Caption) Then
                    cLCodes.Add(.ClCode, New ParameterData(parameter))
                End If
            End With
        Next

        For Each keyValuePair In cLCodes
            technology.RemoveClCode(keyValuePair.Key)
        Next

        For Each keyValuePair In cLCodes.Reverse()
            keyValuePair.Value.AddTo(technology)
        Next
    End Sub

    Private Shared Function TechnologyTypesMatch(ByVal editedOperation As Esprit.IOperation, ByVal editedTechnology As EspritTechnology.ITechnology) As Boolean
        Dim technology = DirectCast(editedOperation.Technology, EspritTechnology.Technology)
        Return editedTechnology.TechnologyType = technology.TechnologyType
    End Function

    ''' <summary>
    ''' Any exception from String.Format, including one from a Nothing format, becomes Nothing, so
    ''' SafeFormat can fall back.
    ''' </summary>
    Private Shared Function TryFormat(ByVal format As String, ByVal arg0 As Object) As String
        Try
            Return String.Format(format, arg0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the operation only when the document group holds exactly one item and that item is
    ''' an Operation; the Group collection is indexed from 1.
    ''' </summary>
    Private Function TryGetEditedOperation() As Esprit.Operation
        Dim groupOfEditedOperations = activeDocument.Group

        If groupOfEditedOperations.Count = 1 Then
            Return TryCast(groupOfEditedOperations.Item(1), Esprit.Operation)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Moves the current labels into the previous slot before reloading; on the first call the
    ''' previous slot is Nothing, so no comparison or rewrite happens.
    ''' </summary>
    Private Sub UpdateAllAvailableRotaryAxesLathe()
        allAvailableRotaryAxesLabels(0) = allAvailableRotaryAxesLabels(1)

        allAvailableRotaryAxes = GetRotaryAxes(DirectCast(latheMachineSetup, Esprit.ILatheMachineSetup))
        allAvailableRotaryAxesLabels(1) = (From axis In allAvailableRotaryAxes Select axis.Label).ToList()

        If Not allAvailableRotaryAxesLabels(0) Is Nothing Then
            CheckRotaryAxes()
        End If
    End Sub

    ''' <summary>
    ''' Mill counterpart of the lathe reload, with the same first-call rule.
    ''' </summary>
    Private Sub UpdateAllAvailableRotaryAxesMill()
        allAvailableRotaryAxesLabels(0) = allAvailableRotaryAxesLabels(1)

        allAvailableRotaryAxes = GetRotaryAxes(DirectCast(millMachineSetup, Esprit.IMillMachineSetup))
        allAvailableRotaryAxesLabels(1) = (From axis In allAvailableRotaryAxes Select axis.Label).ToList()

        If Not allAvailableRotaryAxesLabels(0) Is Nothing Then
            CheckRotaryAxes()
        End If
    End Sub

    ''' <summary>
    ''' Child keys are recorded after their parent is processed, so a child met later in the
    ''' enumeration is skipped. Operations that are neither lathe nor mill are skipped without
    ''' recording their children.
    ''' </summary>
    Private Sub UpdateOperations()
        Dim processed As New List(Of String)

        For Each operation As Esprit.Operation In operations
            If Not processed.Contains(operation.Key) Then
                Dim technology = DirectCast(operation.Technology, EspritTechnology.Technology)

                If Not IsLatheOrMill(technology) Then
                    Continue For
                End If

                AddCLCodes(operation, technology)

                For index = 1 To operation.Count
                    processed.Add(operation.Item(index).Key)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' RotaryAxis9Clamped and RotaryAxisClampedMax share 4049, giving nine clamp slots; label codes
    ''' sit 500 above the clamp codes, from 4541 to 4549.
    ''' </summary>
    Private Enum CL_ As Integer
        FinishCuttingMode = 4038
        RotaryAxisCount = 4040
        RotaryAxis1Clamped = 4041
        RotaryAxis9Clamped = 4049
        RotaryAxisClampedMax = 4049
        Platter = 4081
        BeforeApproach = 4501
        AfterApproach = 4502
        BeforeRetract = 4503
        AfterRetract = 4504
        ZaldaNoAddInVersion = 4998
        RotaryAxis1Label = 4541
    End Enum

    ''' <summary>
    ''' String keys for Item lookups: CStr on an enum value yields its number, for example "4040".
    ''' </summary>
    Private Class CLStr_
        Public Shared ReadOnly AfterApproach As String = CStr(CL_.AfterApproach)
        Public Shared ReadOnly AfterRetract As String = CStr(CL_.AfterRetract)
        Public Shared ReadOnly BeforeApproach As String = CStr(CL_.BeforeApproach)
        Public Shared ReadOnly BeforeRetract As String = CStr(CL_.BeforeRetract)
        Public Shared ReadOnly FinishCuttingMode As String = CStr(CL_.FinishCuttingMode)
        Public Shared ReadOnly ZaldaNoAddInVersion As String = CStr(CL_.ZaldaNoAddInVersion)
        Public Shared ReadOnly Platter As String = CStr(CL_.Platter)
        Public Shared ReadOnly RotaryAxis1Clamped As String = CStr(CL_.RotaryAxis1Clamped)
        Public Shared ReadOnly RotaryAxis1Label As String = CStr(CL_.RotaryAxis1Label)
        Public Shared ReadOnly RotaryAxis9Clamped As String = CStr(CL_.RotaryAxis9Clamped)
        Public Shared ReadOnly RotaryAxisClampedMax As String = CStr(CL_.RotaryAxisClampedMax)
        Public Shared ReadOnly RotaryAxisCount As String = CStr(CL_.RotaryAxisCount)
    End Class
End Class
