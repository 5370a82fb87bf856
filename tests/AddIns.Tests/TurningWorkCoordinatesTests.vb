Imports System.IO
Imports Xunit

Public Class TurningWorkCoordinatesTests

    ''' <summary>
    ''' Each test gets its own copy of turning.xml, made in the constructor, because the first test
    ''' saves into it and reopens it.
    ''' </summary>
    Private ReadOnly document As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")

    Public Sub New()
        File.Copy(Host.Data("turning.xml"), document)
    End Sub

    Private Function Open() As Host
        Dim connected As New Host("TurningWorkCoordinatesZaldaNo.Connect")
        connected.App.OpenDocument(document)
        Return connected
    End Function

    Private Shared Sub Type(ByVal dialog As Form, ByVal name As String, ByVal text As String)
        ' Finds the named field anywhere in the dialog and sets its text.
        DialogUser.Field(dialog, name).Text = text
    End Sub

    <Fact>
    Public Sub ApplyCreatesBothSpindlesWorkCoordinates_AndCloseKeepsTheChoicesForTheNextOpening()
        Dim connected As Host = Open()
        Dim validated As Boolean
        ' The actions go to modal dialogs in turn: the first fills and applies, the second answers
        ' the question that Apply raises, and the third closes the main dialog.
        Using New DialogUser(
            Sub(dialog)
                Type(dialog, "_WCName_0", "Front")
                Type(dialog, "_PrimaryWCNumber_0", "56")
                Type(dialog, "_ZOffset_0", "2.5")
                Type(dialog, "_WCName_1", "Back")
                Type(dialog, "_SecondaryWCNumber_1", "3")
                Type(dialog, "_ZOffset_1", "-130")
                ' Validating before Apply records whether every typed field was accepted.
                validated = dialog.ValidateChildren()
                CType(DialogUser.Field(dialog, "btnApply"), Button).PerformClick()
            End Sub,
            Sub(question) question.DialogResult = DialogResult.Yes,
            Sub(dialog) CType(DialogUser.Field(dialog, "btnClose"), Button).PerformClick())
            ' Click blocks while the modal dialog runs; the DialogUser timer drives it from the
            ' message loop.
            connected.App.AddIn.Click(connected.Command("Turning Work Coordinate"))
        End Using
        Assert.True(validated)

        ' The sub spindle's offset was the stock length, so the stock length follows it.
        Dim lathe As Esprit.ILatheMachineSetup = connected.App.Document.LatheMachineSetup
        Assert.Equal(130.0, lathe.PartStockLength)
        Dim created As List(Of Esprit.WorkCoordinate) = connected.App.Document.WorkCoordinateItems
        Assert.Equal({"Front", "Back"}, created.Select(Function(w) w.Name))
        ' Back's standard number 55 was not typed; the 3 typed as its secondary number becomes
        ' NumberAdditional.
        Assert.Equal({56, 55}, created.Select(Function(w) w.NumberStandard))
        Assert.Equal({0, 3}, created.Select(Function(w) w.NumberAdditional))
        ' Main spindle: Z plus at 2.5; sub spindle: Z minus at -130.
        Assert.Equal({2.5, -130.0}, created.Select(Function(w) w.WorkPlane.Z))
        ' Wz 1 and -1 are the main and sub spindles' facing directions.
        Assert.Equal({1.0, -1.0}, created.Select(Function(w) w.WorkPlane.Wz))
        ' Saved to the same copy, so the reopened host reads the kept values.
        connected.App.Document.SaveAs(document)
        connected.Dispose()

        Dim reopened As Host = Open()
        Dim shown As New Dictionary(Of String, String)
        Using New DialogUser(
            Sub(dialog)
                For Each name As String In {"_WCName_0", "_PrimaryWCNumber_0", "_ZOffset_0", "_WCName_1", "_SecondaryWCNumber_1", "_ZOffset_1"}
                    shown(name) = DialogUser.Field(dialog, name).Text
                Next
                CType(DialogUser.Field(dialog, "btnApply"), Button).PerformClick()
                dialog.Close()
            End Sub)
            reopened.App.AddIn.Click(reopened.Command("Turning Work Coordinate"))
        End Using
        Assert.Equal({"Front", "56", "2.5", "Back", "3", "-130"}, shown.Values)
        ' Apply again updates the same two work coordinates.
        Assert.Equal(2, reopened.App.Document.WorkCoordinateItems.Count)
        reopened.Dispose()
    End Sub

    ''' <summary>Chooses the dialog's Autorun entry and closes the dialog, which keeps the choice.</summary>
    Private Shared Sub ChooseAutorun(ByVal connected As Host, ByVal index As Integer)
        Using New DialogUser(
            Sub(dialog)
                CType(DialogUser.Field(dialog, "Autorun"), ComboBox).SelectedIndex = index
                CType(DialogUser.Field(dialog, "btnClose"), Button).PerformClick()
            End Sub)
            connected.App.AddIn.Click(connected.Command("Turning Work Coordinate"))
        End Using
    End Sub

    <Fact>
    Public Sub AutorunBeforePostCreatesTheWorkCoordinatesAtTheCLFileOutput_AndNotAtTheSimulation()
        Dim connected As Host = Open()
        Try
            ChooseAutorun(connected, 1)
            connected.App.Document.Simulation.Run()
            ' With entry 1 chosen, running the simulation creates no work coordinate.
            Assert.Empty(connected.App.Document.WorkCoordinateItems)
            connected.App.Document.Operations.OutputClfile()
            ' Creating the CL file output creates both spindles' work coordinates.
            Assert.Equal({"Main spindle", "Sub spindle"}, connected.App.Document.WorkCoordinateItems.Select(Function(w) w.Name))
        Finally
            ' Entry 0 is chosen again even if an assertion failed, so the kept choice does not
            ' carry into later tests.
            ChooseAutorun(connected, 0)
            connected.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ANonNumericZOffsetIsRefused()
        Dim connected As Host = Open()
        ' Starting as True makes the assertion show that ValidateChildren returned False.
        Dim validated As Boolean = True
        Using New DialogUser(
            Sub(dialog)
                Type(dialog, "_ZOffset_1", "far")
                validated = dialog.ValidateChildren()
                ' The form keeps the field until it holds a number.
                Type(dialog, "_ZOffset_1", "-125")
                dialog.Close()
            End Sub)
            connected.App.AddIn.Click(connected.Command("Turning Work Coordinate"))
        End Using
        Assert.False(validated)
        connected.Dispose()
    End Sub

End Class
