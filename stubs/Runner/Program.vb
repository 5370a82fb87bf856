' Stand-in for the host: the runner plays the host's part. It creates an add-in's Connect by ProgId
' (the add-ins are installed beside it, where CreateObject finds them), connects it with a stand-in application, carries out the steps
' named on its command line, prints the output window and disconnects the add-in.
Imports Extensibility

Public Module Program

    Private Const Usage As String =
        "Runner <ProgId> [data=<host data folder>] [step ...]" & vbLf &
        "steps: open=<document.xml>  ui  command=<name>  click=<name> (its dialogs wait for you)  save=<document.xml>  close" & vbLf &
        "       mode=<espMachiningMode>  modify=lathe|mill  output (CL file)  edit=<operation> (technology page)" & vbLf &
        "       simulate (prints what the simulation showed)"

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine(Usage)
            Return 2
        End If
        Dim app As New Esprit.Application()
        Dim settings As IEnumerable(Of String) = args.Skip(1).Where(Function(a) a.StartsWith("data="))
        If settings.Any() Then Esprit.Application.DataFolder = settings.Last().Substring(5)
        Dim addIn As IDTExtensibility2 = CType(CreateObject(args(0)), IDTExtensibility2)
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, Nothing, Nothing)
        Console.WriteLine("Connected " & args(0))
        PrintCommands(app)

        For Each [step] As String In args.Skip(1).Where(Function(a) Not a.StartsWith("data="))
            Dim parts() As String = [step].Split({"="c}, 2)
            Dim value As String = If(parts.Length > 1, parts(1), Nothing)
            Console.WriteLine("> " & [step])
            Select Case parts(0)
                Case "open" : app.OpenDocument(value)
                Case "save" : app.Document.SaveAs(value)
                Case "close" : app.CloseDocument()
                Case "ui" : PrintStates(app)
                Case "mode" : app.Document.ChangeMachineMode(CType([Enum].Parse(GetType(EspritConstants.espMachiningMode), value), EspritConstants.espMachiningMode))
                Case "modify" : If value = "mill" Then app.Document.MillMachineSetup.Modify() Else app.Document.LatheMachineSetup.Modify()
                Case "output" : Console.Write(app.Document.Operations.OutputClfile())
                Case "simulate"
                    app.Document.Simulation.Run()
                    app.Document.Simulation.Log.ForEach(Sub(line) Console.WriteLine("  " & line))
                Case "edit" : PrintPage(app, app.Document.Operations(value))
                Case "command"
                    Dim command As EspritCommands.Command = app.AddIn.Commands.Find(Function(c) c.Name = value)
                    Using New DialogWatcher(AddressOf Console.WriteLine)
                        app.AddIn.Click(command)
                    End Using
                Case "click" : app.AddIn.Click(app.AddIn.Commands.Find(Function(c) c.Name = value))
                Case Else
                    Console.Error.WriteLine(Usage)
                    Return 2
            End Select
        Next

        app.Quit()
        ' Only OnDisconnection is called, with ext_dm_HostShutdown. Under the IDTExtensibility2
        ' contract, a host that is shutting down calls OnBeginShutdown before OnDisconnection, but
        ' this runner never calls OnBeginShutdown. The application is also quit here before the
        ' add-in is disconnected.
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Console.WriteLine("Disconnected; commands left: " & app.AddIn.Commands.Count)
        Console.WriteLine("Output window:")
        For Each line As String In app.OutputWindow.Lines
            Console.WriteLine("  " & line)
        Next
        Return 0
    End Function

    Private Sub PrintCommands(ByVal app As Esprit.Application)
        For Each command As EspritCommands.Command In app.AddIn.Commands
            Console.WriteLine("Command {0} ""{1}"" (cookie {2}, user id {3})", command.Id, command.Name, command.Cookie, command.UserId)
        Next
        For Each bar As Esprit.ToolBar In app.ToolBars
            For Each control As Esprit.ToolBarControl In bar.Controls
                Console.WriteLine("Toolbar ""{0}"": {1} ""{2}"" command {3}, bitmap {4}", bar.Name, control.Type, control.Caption, control.Command, control.SmallBitmap)
            Next
        Next
    End Sub

    ' Opens the operation's technology page, as the user does by editing the operation.
    Private Sub PrintPage(ByVal app As Esprit.Application, ByVal operation As Esprit.Operation)
        app.Document.Group.Items.Clear()
        app.Document.Group.Items.Add(operation)
        For Each group As Esprit.TechPageGUI.Group In app.TechnologyUtility.Edit(operation.OperationTechnology).Groups
            Console.WriteLine("  page group ""{0}""", group.Caption)
            For Each subGroup As Esprit.TechPageGUI.SubGroup In group.SubGroups
                Console.WriteLine("    ""{0}"": {1}", subGroup.Caption, String.Join(", ", subGroup.Fields.Select(Function(f) f.Name & " (" & f.ClCode & ")")))
            Next
        Next
    End Sub

    Private Sub PrintStates(ByVal app As Esprit.Application)
        For Each command As EspritCommands.Command In app.AddIn.Commands
            Dim enabled, checked As Boolean
            app.AddIn.QueryState(command, enabled, checked)
            Console.WriteLine("  ""{0}"": enabled {1}, checked {2}", command.Name, enabled, checked)
        Next
    End Sub

End Module
