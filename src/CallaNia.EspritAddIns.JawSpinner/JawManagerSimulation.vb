Imports System.IO
Imports CallaNia.AnnexLibraries.EspritAnnex
Imports Esprit
Imports EspritSimulation
Imports EspritTechnology

Partial Public Class JawManager

    ''' <summary>The commands the user gives the simulation; any other means Play.</summary>
    Private Enum SimulationCommand
        Play
        Pause
        StepForward
        StepBack
        MultiStepForward
        MultiStepBack
    End Enum

    ''' <summary>
    ''' Follows the document's simulation. A file JawSpinner.disabled in the host's data folder
    ''' turns the add-in's simulation support off.
    ''' </summary>
    Public Sub New(ByVal espritApplication As Application, ByVal document As Document)
        application = espritApplication
        addIn = espritApplication.AddIn
        activeDocument = document
        simulation = document.Simulation
        disabledFlagFilePath = Path.Combine(Esprit.Application.DataFolder, "JawSpinner.disabled")

        SolidDescriptor = New Dictionary(Of Integer, String) From {{1, My.Resources.Solid1Descriptor}, {2, My.Resources.Solid2Descriptor}}
        SolidDescriptorDefault = New Dictionary(Of Integer, String) From {{1, "Solid #1: {0}"}, {2, "Solid #2: {0}"}}
        SolidNullDescriptor = New Dictionary(Of Integer, String) From {{1, My.Resources.Solid1NullDescriptor}, {2, My.Resources.Solid2NullDescriptor}}

        AddHandler simulation.OnSimulationStart, AddressOf simulation_OnSimulationStart
        AddHandler simulation.OnSimulationEnd, AddressOf simulation_OnSimulationEnd
    End Sub

    ''' <summary>Lets go of the document's simulation, putting the static jaws back if it runs.</summary>
    Public Sub OnDisconnect()
        RemoveHandler simulation.OnSimulationStart, AddressOf simulation_OnSimulationStart
        RemoveHandler simulation.OnSimulationEnd, AddressOf simulation_OnSimulationEnd
        simulation_OnSimulationEnd()
    End Sub

    ''' <summary>
    ''' The simulation pauses while the jaws and chucks of each spindle are looked up and the
    ''' handlers attached, then goes on with the last command. With the disabled flag file present
    ''' nothing is attached, fullSimu stays Nothing, and the simulation is left as it is.
    ''' </summary>
    Private Sub simulation_OnSimulationStart()
        If File.Exists(disabledFlagFilePath) Then Return

        simulation.Pause()
        fullSimu = simulation.FullSimu
        Dim spindles As OneBased(Of Spindle) = activeDocument.LatheMachineSetup.Spindles
        ResizeArrays(spindles.Count)
        chuckSimuSolids = New Dictionary(Of String, ISimuSolid)
        operationsNotStarted = New List(Of Operation)
        trackedToolPathItems = New Dictionary(Of Operation, ToolPathItem())
        onCollisionCount = 0
        spindlesSynced = False
        delayedUpdate = Nothing

        For spindleId As Integer = 1 To spindleCount
            InitializeQueues(spindleId)
            toolsNotStarted(spindleId) = New List(Of String)
            staticJawSolids(spindleId) = New List(Of ISimuSolid)
            jawAssemblySolids(spindleId) = GetJawAssemblySolids(spindles(spindleId))
            spindleBaseSolids(spindleId) = GetSpindleBaseSolids(spindles(spindleId))
            For index As Integer = 1 To fullSimu.ClampCount
                Dim jawSpindleId As Integer
                If IsDefaultJaw(fullSimu.Clamps(index).Key, jawSpindleId) AndAlso jawSpindleId = spindleId Then
                    defaultJawClampIndex(spindleId) = index
                    Exit For
                End If
            Next
        Next

        AddHandler simulation.OnSimulateOperation, AddressOf simulation_OnSimulateOperation
        AddHandler simulation.OnSimulateTool, AddressOf simulation_OnSimulateTool
        AddHandler simulation.OnOperationStart, AddressOf simulation_OnOperationStart
        AddHandler simulation.OnSimulateToolPathItem, AddressOf simulation_OnSimulateToolPathItem
        AddHandler simulation.OnOperationEnd, AddressOf simulation_OnOperationEnd
        AddHandler simulation.OnToolCancel, AddressOf simulation_OnToolCancel
        AddHandler fullSimu.BeforeCollision, AddressOf fullSimu_BeforeCollision

        ResumeSimulation()
    End Sub

    ''' <summary>The static jaws come back, the spinning fixtures go, and the simulation's flag is restored.</summary>
    Private Sub simulation_OnSimulationEnd()
        If fullSimu Is Nothing Then Return

        For spindleId As Integer = 1 To spindleCount
            StopSpinningJawsOfSpindle(spindleId)
            RemoveSpinningJawFixtures(spindleId)
        Next
        If originalFireOnSimulateToolPathItem.HasValue Then
            simulation.FireOnSimulateToolPathItem = originalFireOnSimulateToolPathItem.Value
            originalFireOnSimulateToolPathItem = Nothing
        End If

        RemoveHandler simulation.OnSimulateOperation, AddressOf simulation_OnSimulateOperation
        RemoveHandler simulation.OnSimulateTool, AddressOf simulation_OnSimulateTool
        RemoveHandler simulation.OnOperationStart, AddressOf simulation_OnOperationStart
        RemoveHandler simulation.OnSimulateToolPathItem, AddressOf simulation_OnSimulateToolPathItem
        RemoveHandler simulation.OnOperationEnd, AddressOf simulation_OnOperationEnd
        RemoveHandler simulation.OnToolCancel, AddressOf simulation_OnToolCancel
        RemoveHandler fullSimu.BeforeCollision, AddressOf fullSimu_BeforeCollision
        fullSimu = Nothing
    End Sub

    ''' <summary>Asks the simulation for tool path item events, keeping its own setting to restore.</summary>
    Private Sub SetFireOnSimulateToolPathItem()
        If Not originalFireOnSimulateToolPathItem.HasValue Then
            originalFireOnSimulateToolPathItem = simulation.FireOnSimulateToolPathItem
        End If
        simulation.FireOnSimulateToolPathItem = True
    End Sub

    Private Sub Untrack(ByVal operation As Operation)
        trackedToolPathItems.Remove(operation)
    End Sub

End Class
