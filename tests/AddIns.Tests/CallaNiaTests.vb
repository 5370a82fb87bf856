Imports System.IO
Imports Xunit

Public Class JalvaVelTests

    ''' <summary>
    ''' Sets the shared data folder, connects JalvaVel, opens the documents in order, then quits and
    ''' disconnects before reading the output window. The returned lines therefore include
    ''' everything written up to the disconnect.
    ''' </summary>
    Private Shared Function Run(ByVal dataFolder As String, ByVal ParamArray documents() As String) As List(Of String)
        Esprit.Application.DataFolder = dataFolder
        Dim connected As New Host("JalvaVel.Connect")
        For Each document As String In documents
            connected.App.OpenDocument(Host.Data(document))
        Next
        connected.Dispose()
        Return connected.App.OutputWindow.Lines
    End Function

    <Fact>
    Public Sub ChecksTheLatheAndMillSetupsOfOpenedDocuments_WhenTheSetupsFolderHoldsTheBrandsData()
        ' Contains checks only that each line is present, not the order, so lines from both setups
        ' can be listed together.
        Dim lines As List(Of String) = Run(Host.Data("HostData"), "lathe.xml", "mill.xml")
        Assert.Contains("Info: Check spindle1 direction. Spindle1 has correct direction.", lines)
        Assert.Contains("Error: Check spindle2 direction. Spindle2 should be CCWPositive.", lines)
        Assert.Contains("Warning: Check axis feedrate mode. Axis Feedrate mode should be AxialOnlyMovement.", lines)
        Assert.Contains("Error: Check direction of rotation axis. C axis direction should be negative.", lines)
        Assert.Contains("Info: Check rotary retract movement. Retract position and rotary clearance are correct.", lines)
        Assert.Contains("Warning: Check parentheses in CustomString3. CustomString3 contains parentheses.", lines)
        ' Check results begin with a level and a colon, so this separately requires that no line
        ' begins with "Error in".
        Assert.Empty(lines.Where(Function(l) l.StartsWith("Error in")))
    End Sub

    <Fact>
    Public Sub ChecksNothingWithoutTheBrandsMachineData()
        ' Without the HostData contents the add-in writes nothing at all, not even an error.
        Assert.Empty(Run(Host.Data(""), "lathe.xml"))
    End Sub

    <Fact>
    Public Sub ThePartNumberAndRevisionMustBeInTheInstalledMachineData()
        ' A fresh data folder for this test, holding only the copied technology file and a machine
        ' data file that is rewritten for each case.
        Dim dataFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(dataFolder, "Technology"))
        File.Copy(Host.Data("HostData/Technology/E1A_NT1000_Metric.ems"), Path.Combine(dataFolder, "Technology", "E1A_NT1000_Metric.ems"))
        ' The upper-cased namespace of the Application type names both the file and its XML
        ' elements. For example, a namespace Esprit would give ESPRITMachineData.xml with the root
        ' element ESPRIT-INFO.
        Dim hostName As String = GetType(Esprit.Application).Namespace.ToUpperInvariant()
        Dim machineData As String = Path.Combine(dataFolder, hostName & "MachineData.xml")
        ' The first value starts with 123456B and should give the Info line; the second differs
        ' and should give the Error line.
        For Each installed As String In {"123456B-2026", "654321A"}
            File.WriteAllText(machineData, String.Format("<{0}-INFO><{0}MachineData Value=""{1}"" /></{0}-INFO>", hostName, installed))
            Dim lines As List(Of String) = Run(dataFolder, "lathe.xml", "mill.xml")
            ' The first PartNo line holds the comparison with the installed value.
            Assert.Equal(If(installed.StartsWith("123456B"),
                            "Info: Check PartNo in machine setup. PartNo in machine setup is same as XML version.",
                            "Error: Check PartNo in machine setup. PartNo in machine setup is different from XML version."),
                         lines.First(Function(l) l.Contains("Check PartNo")))
            ' The mill setup has a part number but no revision.
            Assert.Equal("Warning: Check PartNo in machine setup. There is PartNo, but No Version", lines.Last())
        Next
    End Sub

End Class

Public Class AutoParkTests

    <Fact>
    Public Sub ReportsTheDataFolder_AndFindsTheModelAndParkPositionsOfTheLatheSetupsPartNumberOnly()
        Esprit.Application.DataFolder = Host.Data("HostData")
        ' Host opens lathe.xml while connecting, before lathe-unknown.xml is opened.
        Dim connected As New Host("BraveFen.Connect", "lathe.xml")
        connected.App.OpenDocument(Host.Data("lathe-unknown.xml"))
        Dim lines As List(Of String) = connected.App.OutputWindow.Lines
        ' Equal requires exactly these five lines in this order. Inches are millimetres divided by
        ' 25.4: 500 mm gives 19.685 in, and 38 mm gives 1.496, shown as 1.5. The warning keeps its
        ' embedded line feeds, including the trailing one.
        Assert.Equal({"Info: Data folder = " & Path.Combine(Host.Data("HostData"), "Technology", "Auto Park"),
                      "Info: Machine tool model data of part number 123456: series NT, model 1000, bed length 1500 mm, options W (123456.xml)",
                      "Info: Spindle 1 park position: axis Z, 500 mm, 19.685 in, CL file value 4008, code G28",
                      "Info: Spindle 2 park position: axis B, 38 mm, 1.5 in, CL file value 4008, code G53",
                      "Warning: No valid data items" & vbLf & "could be found in the Data folder." & vbLf},
                     lines)
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub ReportsAMissingAutoParkFolder()
        Esprit.Application.DataFolder = Host.Data("")
        Dim connected As New Host("BraveFen.Connect")
        ' Connecting alone is enough: with no Auto Park folder, the last output line is this
        ' error.
        Assert.Equal("Error: No data folder could be found", connected.App.OutputWindow.Lines.Last())
        connected.Dispose()
    End Sub

End Class
