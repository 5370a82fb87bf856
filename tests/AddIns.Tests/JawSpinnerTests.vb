Imports System.IO
Imports Xunit

Public Class JawSpinnerTests

    ''' <summary>Simulates the document with the add-in connected; gives what the simulation showed.</summary>
    Private Shared Function Simulate(ByVal document As String, Optional ByVal dataFolder As String = Nothing) As Host
        ' Nothing as the data folder means HostData. The folder is set before Host connects and
        ' opens the document.
        Esprit.Application.DataFolder = If(dataFolder, Host.Data("HostData"))
        Dim connected As New Host("JawSpinner.Connect", document)
        ' Run fills Simulation.Log, which Moment and the assertions read afterwards.
        connected.App.Document.Simulation.Run()
        Return connected
    End Function

    Private Shared Function Moment(ByVal connected As Host, ByVal name As String) As String
        ' Exactly one log entry must start with the moment's name and a colon; otherwise Single
        ' throws.
        Return connected.App.Document.Simulation.Log.Single(Function(l) l.StartsWith(name & ":"))
    End Function

    <Fact>
    Public Sub JawsSpinWhileATurningToolCuts_AndCollisionsWithTheirChuckOrBetweenDefaultJawsAreSuppressed()
        Dim connected As Host = Simulate("jaws.xml")
        ' At the turning start the spinning jaw is on and the other is off. At the milling start
        ' the spinning jaw is off. At the end nothing is marked spinning.
        Assert.Contains("Jaw(Spinning), Jaw (off)", Moment(connected, "Turn OD started"))
        Assert.Contains("Jaw(Spinning) (off), Jaw", Moment(connected, "Mill flat started"))
        Assert.DoesNotContain("(Spinning)", Moment(connected, "simulation ended"))

        Dim log As List(Of String) = connected.App.Document.Simulation.Log
        Assert.Contains("collision Jaw(Spinning) / Chuck: overridden", log)
        Assert.Contains("collision Spindle1_DefaultJaw / Spindle1_DefaultJaw2: overridden", log)
        Assert.Contains("collision Jaw(Spinning) / Tool holder: reported", log)
        ' Equal shows that only the two reported collisions reach the output window. Each appears
        ' as a blank line, a numbered header and its two solids; overridden collisions print
        ' nothing.
        Assert.Equal({"", "OnCollision #1", "Solid #1: Jaw(Spinning)", "Solid #2: Tool holder", "", "OnCollision #2", "Solid #1: Jaw", "Solid #2: Tool holder"},
                     connected.App.OutputWindow.Lines)
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub WithTheDisabledFlagFileTheSimulationIsLeftAlone()
        Dim dataFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dataFolder)
        ' The fresh folder holds only the flag file.
        File.WriteAllText(Path.Combine(dataFolder, "JawSpinner.disabled"), "")
        Dim connected As Host = Simulate("jaws.xml", dataFolder)
        ' Spinning names may appear only in lines that start with "no collision".
        Assert.DoesNotContain(connected.App.Document.Simulation.Log, Function(l) l.Contains("(Spinning)") AndAlso Not l.StartsWith("no collision"))
        Assert.Empty(connected.App.OutputWindow.Lines)
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub ABarFeedRebuildsTheSpinningJawsAtEveryItem()
        Dim connected As Host = Simulate("barfeed.xml")
        Assert.Contains("Jaw(Spinning), Jaw (off)", Moment(connected, "Bar feed started"))
        Assert.DoesNotContain("(Spinning)", Moment(connected, "Bar feed ended"))
        connected.Dispose()
    End Sub

    <Fact>
    Public Sub SynchronizedSpindlesStopTogetherWhenNoneShouldSpin()
        Dim connected As Host = Simulate("synced.xml")
        Assert.Contains("Jaw(Spinning), Chuck 2, Spindle2_DefaultJaw(Spinning), Jaw 2(Spinning)", Moment(connected, "Transfer started"))
        ' Once the "(Spinning) (off)" entries are removed, no "(Spinning)" may be followed by a
        ' comma. So no listed solid except possibly the last still spins.
        Assert.DoesNotContain("(Spinning),", Moment(connected, "Mill main again started").Replace("(Spinning) (off)", ""))
        connected.Dispose()
    End Sub

End Class
