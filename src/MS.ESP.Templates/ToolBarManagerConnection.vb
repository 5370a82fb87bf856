Partial Public Class ToolBarManager

    ''' <summary>
    ''' Creates or reuses the toolbar of this name and adds its entry to View > Toolbars, then
    ''' follows the open document, whose simulation keeps the entry from toggling the toolbar.
    ''' </summary>
    Public Sub New(ByVal application As Esprit.Application, ByVal addIn As EspritCommands.AddIn, ByVal name As String)
        _Application = application
        _AddIn = addIn
        _Name = name
        InitializeToolBar()
        InitializeToolBarMenu()
        AddHandler _Application.AfterDocumentOpen, AddressOf _Application_AfterDocumentOpen
        AddHandler _Application.AfterNewDocumentOpen, AddressOf _Application_AfterNewDocumentOpen
        AddHandler _Application.AfterTemplateOpen, AddressOf _Application_AfterTemplateOpen
        InitializeDocument()
    End Sub

    ''' <summary>Takes the application's document and its simulation, which starts out not running.</summary>
    Protected Sub InitializeDocument()
        If _Simulation IsNot Nothing Then
            RemoveHandler _Simulation.OnSimulationStart, AddressOf Simulation_OnSimulationStart
            RemoveHandler _Simulation.OnSimulationEnd, AddressOf Simulation_OnSimulationEnd
        End If
        simulationActive = False
        _Document = _Application.Document
        _Simulation = Nothing
        If _Document IsNot Nothing Then
            _Simulation = _Document.Simulation
            AddHandler _Simulation.OnSimulationStart, AddressOf Simulation_OnSimulationStart
            AddHandler _Simulation.OnSimulationEnd, AddressOf Simulation_OnSimulationEnd
        End If
    End Sub

    Private Sub Simulation_OnSimulationStart()
        simulationActive = True
    End Sub

    Private Sub Simulation_OnSimulationEnd()
        simulationActive = False
    End Sub

End Class
