Imports Xunit

Public Class UserParameterManagerTests

    ''' <summary>
    ''' Open points the host at the test data folder before constructing it, since the host is what
    ''' loads the document and connects the add-in. It can then overwrite the setup's model string,
    ''' and it switches to lathe mode last. The tests read the parameters that exist after that mode
    ''' change.
    ''' </summary>
    Private Shared Function Open(ByVal document As String, Optional ByVal model As String = Nothing) As Host
        Esprit.Application.DataFolder = Host.Data("HostData")
        Dim connected As New Host("UserParameterManager.Connect", document)
        ' The model is set before the mode change so the change sees it; passing Nothing keeps the
        ' model stored in the document.
        If model IsNot Nothing Then connected.App.Document.LatheMachineSetup.CustomSettingStr1 = model
        connected.App.Document.ChangeMachineMode(EspritConstants.espMachiningMode.espLatheMode)
        Return connected
    End Function

    ''' <summary>
    ''' Codes maps each technology parameter's CL code to its text. ToDictionary throws on a
    ''' repeated code, so a parameter written twice to one operation would also fail these tests.
    ''' </summary>
    Private Shared Function Codes(ByVal connected As Host, ByVal operation As String) As Dictionary(Of Integer, String)
        Return connected.App.Document.Operations(operation).OperationTechnology.Parameters.ToDictionary(Function(p) p.ClCode, Function(p) p.Text)
    End Function

    <Fact>
    Public Sub AModeChangeWritesTheBrandsParameters_AndCLOutputCarriesTheVersionOnlyWhileItRuns()
        Dim connected As Host = Open("parameters.xml")

        ' An NT lathe: turning gets the finish-cutting flag and NC blocks, drilling also the feed
        ' unit, drilling and park the default C axis clamp; the B axis is not numbered.
        Assert.Equal({4038, 4501, 4502, 4503, 4504}, Codes(connected, "Face").Keys.OrderBy(Function(c) c))
        ' The drill dictionary is kept because its values are checked, not only its keys: 4040 and
        ' 4041 hold "1", 4541 holds "C" and 193 holds "0".
        Dim drill As Dictionary(Of Integer, String) = Codes(connected, "Cross drill")
        Assert.Equal({191, 192, 193, 4038, 4040, 4041, 4501, 4502, 4503, 4504, 4541}, drill.Keys.OrderBy(Function(c) c))
        Assert.Equal({"1", "1", "C", "0"}, {drill(4040), drill(4041), drill(4541), drill(193)})
        Assert.Equal({4040, 4041, 4501, 4502, 4503, 4504, 4541}, Codes(connected, "Park").Keys.OrderBy(Function(c) c))

        Dim clfile As String = connected.App.Document.Operations.OutputClfile()
        ' Splitting on line feeds and counting matching lines checks the exact number of version
        ' lines, which Assert.Contains alone could not.
        Assert.Equal(3, clfile.Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("4998 ZaldaNoAddInVersion = 1.0.0.0")))
        ' The version appears in the CL output but never stays among an operation's parameters
        ' once output is done.
        Assert.DoesNotContain(4998, Codes(connected, "Face").Keys)
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub IgnoredModelsGetNoParameters_AndOtherMachinesAreLeftAlone()
        Dim ignored As Host = Open("parameters-ignored.xml")
        Assert.Empty(Codes(ignored, "Face"))
        ' An ignored model still gets the version line in CL output, even though its operations
        ' receive no parameters.
        Assert.Contains("4998 ZaldaNoAddInVersion", ignored.App.Document.Operations.OutputClfile())
        ignored.Dispose()

        Dim other As Host = Open("parameters-other.xml")
        Assert.Empty(Codes(other, "Face"))
        ' A machine that does not match gets neither parameters nor the version line.
        Assert.DoesNotContain("4998", other.App.Document.Operations.OutputClfile())
        other.Dispose()
    End Sub

    <Fact>
    Public Sub ASetupEditedToAnotherMachineNoLongerGetsTheVersion()
        Dim connected As Host = Open("parameters.xml")
        ' Clearing the custom properties and calling Modify is enough to make the setup stop
        ' matching, so the next output drops the version.
        connected.App.Document.LatheMachineSetup.CustomProperties.Items.Clear()
        connected.App.Document.LatheMachineSetup.Modify()
        Assert.DoesNotContain("4998", connected.App.Document.Operations.OutputClfile())
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub ASetupEditedToAnNTModelWithOtherAxisLabelsGetsTheNTParameters()
        Dim connected As Host = Open("parameters.xml", "MX")
        Dim setup As Esprit.LatheMachineSetup = connected.App.Document.LatheMachineSetup
        ' With the "MX" model from Open, Face starts without 4038.
        Assert.DoesNotContain(4038, Codes(connected, "Face").Keys)

        setup.CustomSettingStr1 = "NT"
        ' Relabelling an axis does not stop the "NT" model from getting its parameters once Modify
        ' is called.
        setup.TurretItems(0).CustomTurretDefinition.CustomMachineAxes(1).Label = "A"
        setup.Modify()
        Assert.Contains(4038, Codes(connected, "Face").Keys)
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub TheTechnologyPageShowsTheParametersGroup()
        Dim connected As Host = Open("parameters.xml")
        Dim drill As Esprit.Operation = connected.App.Document.Operations("Cross drill")
        connected.App.Document.Group.Items.Add(drill)
        Dim page As Esprit.TechPageGUI.TechInfo = connected.App.TechnologyUtility.Edit(drill.OperationTechnology)
        Dim group As Esprit.TechPageGUI.Group = page.Groups.Single()
        Assert.Equal("Machine parameters", group.Caption)
        ' Assert.Equal compares sequences in order, so this fixes both the field names and their
        ' order across sub-groups, as flattened by SelectMany.
        Assert.Equal({"FeedUnit", "FinishCuttingMode", "RotaryAxis4041Clamped", "BeforeApproachBlock", "AfterApproachBlock", "BeforeRetractBlock", "AfterRetractBlock"},
                     group.SubGroups.SelectMany(Function(s) s.Fields).Select(Function(f) f.Name))
        connected.Dispose()
    End Sub

End Class
