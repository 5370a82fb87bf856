Imports CallaNia.AnnexLibraries.EspritAnnex

Partial Public Class UserParameterManager

    ''' <summary>
    ''' Follows a document: its machining-mode changes, its machine setups' edits, its CL file
    ''' output and the technology page of its operations.
    ''' </summary>
    Public Sub New(ByVal document As Esprit.Document)
        activeDocument = document
        latheMachineSetup = document.LatheMachineSetup
        millMachineSetup = document.MillMachineSetup
        operations = document.Operations
        technologyUtility = document.Application.TechnologyUtility
        customMachineAxisComparer = New CustomMachineAxisComparer()
        AddHandler activeDocument.OnMachineModeChange, AddressOf activeDocument_OnMachineModeChange
    End Sub

    ''' <summary>Lets go of the document and every handler on it.</summary>
    Public Sub OnDisconnect()
        RemoveHandler activeDocument.OnMachineModeChange, AddressOf activeDocument_OnMachineModeChange
        ClearTechnologyUtility()
        latheMachineSetup = Nothing
        millMachineSetup = Nothing
        activeDocument = Nothing
    End Sub

    Private Sub TryAddClfileOutputHandlers()
        If operations Is Nothing Then
            operations = activeDocument.Operations
        End If
        AddHandler operations.BeforeClfileOutput, AddressOf operations_BeforeClfileOutput
        AddHandler operations.AfterClfileOutput, AddressOf operations_AfterClfileOutput
        ClfileOutputHandlersAdded = True
    End Sub

    Private Sub TryRemoveClfileOutputHandlers()
        RemoveHandler operations.BeforeClfileOutput, AddressOf operations_BeforeClfileOutput
        RemoveHandler operations.AfterClfileOutput, AddressOf operations_AfterClfileOutput
        ClfileOutputHandlersAdded = False
    End Sub

    Private Sub TryAddOnEditHandler()
        If technologyUtility Is Nothing Then
            technologyUtility = activeDocument.Application.TechnologyUtility
        End If
        AddHandler technologyUtility.OnTechnologyEdit, AddressOf technologyUtility_OnTechnologyEdit
        AddHandler technologyUtility.OnCustomizeGui, AddressOf technologyUtility_OnCustomizeGui
        OnEditHandlerAdded = True
    End Sub

    Private Sub TryRemoveOnEditHandler()
        RemoveHandler technologyUtility.OnTechnologyEdit, AddressOf technologyUtility_OnTechnologyEdit
        RemoveHandler technologyUtility.OnCustomizeGui, AddressOf technologyUtility_OnCustomizeGui
        OnEditHandlerAdded = False
    End Sub

    ''' <summary>
    ''' The technology page opens for a technology. When it is the selected operation's, that
    ''' operation's codes are brought up to date; a new technology gets the codes of the machine's
    ''' rotary axes.
    ''' </summary>
    Private Sub technologyUtility_OnTechnologyEdit(ByVal Technology As Object)
        editedTechnology = DirectCast(Technology, EspritTechnology.Technology)
        Dim editedOperation As Esprit.Operation = TryGetEditedOperation()
        If editedOperation IsNot Nothing AndAlso TechnologyTypesMatch(editedOperation, editedTechnology) Then
            AddCLCodes(editedOperation, editedTechnology)
        ElseIf IsLatheOrMill(editedTechnology) Then
            AddCLCodes(editedTechnology, allAvailableRotaryAxes)
        End If
    End Sub

End Class
