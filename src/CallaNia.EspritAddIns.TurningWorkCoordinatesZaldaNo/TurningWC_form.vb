' Dialog that shows and edits the turning work coordinates held by a TurningWorkCoordinates object
' for one or two spindles. The constructor copies that object's arrays and flags into public
' fields, Load fills the controls from them and from user settings, and the Validating handlers
' parse edits back into the same array slots. Apply writes names, Z reversal and B-axis mode back
' to the object and calls CreateTurningWorkCoordinates, while Close saves the option settings and
' calls WriteFile.
Imports CallaNia.AnnexLibraries.UtilityAnnex

Friend Class TurningWC_form
    Inherits System.Windows.Forms.Form

    Public Document As Esprit.Document
    ''' <summary>
    ''' Per-spindle arrays are read from index 1 for the first spindle and index 2 for the second.
    ''' </summary>
    Public NameWC(2) As String
    Public WCN1(2) As Integer
    Public WCN2(2) As Integer
    Public SpindleCount As Integer
    Public BaxisMode As Integer
    Public SpindleOrientation(2) As Integer
    ''' <summary>
    ''' Indexes 1 and 2 hold each spindle's Z offset; index 0 receives the second spindle's edited
    ''' value and is copied into index 2 only by Apply.
    ''' </summary>
    Public Zoff(2) As Double
    ''' <summary>
    ''' Raised once the second Z offset box validates, so that Apply runs the stock-length check
    ''' before copying Zoff(0) into Zoff(2).
    ''' </summary>
    Public Zoff2Changed As Boolean = False
    Public Zrev(2) As Integer
    Public TurningWC As TurningWorkCoordinates
    Public ImageL As ImageList
    Public BackPN As Integer = 0
    Public NZ, NT1000, MSLathe As Boolean

    ''' <summary>
    ''' InitializeComponent must run before the handlers below are attached to its text boxes, and
    ''' these fields must be filled before Load reads them.
    ''' </summary>
    Public Sub New(ByVal TurningWorkCoordinate As TurningWorkCoordinates)
        MyBase.New()
        InitializeComponent()
        TurningWC = TurningWorkCoordinate
        NameWC = TurningWorkCoordinate.NameWC
        WCN1 = TurningWorkCoordinate.WCN1
        WCN2 = TurningWorkCoordinate.WCN2
        SpindleCount = TurningWorkCoordinate.SpindleCount
        BaxisMode = TurningWorkCoordinate.BaxisMode
        SpindleOrientation = TurningWorkCoordinate.SpindleOrientation
        Zoff = TurningWorkCoordinate.Zoff
        Zrev = TurningWorkCoordinate.Zrev
        Document = TurningWorkCoordinate.Document
        BackPN = TurningWorkCoordinate.BackPN
        NZ = TurningWorkCoordinate.NZ
        NT1000 = TurningWorkCoordinate.NT1000
        MSLathe = TurningWorkCoordinate.MSLathe

        ' The handlers attached below swap the keypad decimal key's character for the culture
        ' separator, because Double.TryParse in the Validating handlers parses with the current
        ' culture.
        Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        ' Remap the keypad decimal key when the culture does not use a period
        If Not culture.IsNeutralCulture AndAlso culture.NumberFormat.NumberDecimalSeparator <> "." Then
            AddHandler _ZOffset_0.KeyDown, AddressOf _ZOffset_0_KeyDown
            AddHandler _ZOffset_0.KeyPress, AddressOf _ZOffset_0_KeyPress
            AddHandler _ZOffset_1.KeyDown, AddressOf _ZOffset_1_KeyDown
            AddHandler _ZOffset_1.KeyPress, AddressOf _ZOffset_1_KeyPress
            Try
                ' CChar keeps only the first character of the separator; if the conversion throws,
                ' a period is used.
                decimalSeparator = CChar(culture.NumberFormat.NumberDecimalSeparator)
            Catch ex As Exception
                ' cast failed - default to period
                decimalSeparator = "."c
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Runs on every close path, including Cancel, so the window position and any settings changed
    ''' while the dialog was open, such as DefaultOptions set in Load, are saved even when nothing
    ''' is applied.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Save the screen location
        My.Settings.TurningWCLocation = Me.Location
        ' persist config
        My.Settings.Save()

        MyBase.OnFormClosing(e)
    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        ' Closes without calling back into TurningWC, though OnFormClosing still saves settings.
        Me.Close()
    End Sub

    Private Sub TurningWC_form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Force form on screen
        FormUtilities.ValidateScreenLocation(Me, My.Settings.TurningWCLocation)

        Me.Text = My.Resources.TurningWorkCoordinate
        Options_Frame.Text = My.Resources.Options
        _ZAxisDirection_label_0.Text = My.Resources.SpindleOrientation
        _ZAxisDirection_label_1.Text = My.Resources.SpindleOrientation
        ToolParallelToX_label.Text = My.Resources.ZAxisParallel
        ' Items go in a fixed order because each selected index is stored as a number. BaxisMode,
        ' Autorun and the G68.1 setting map straight onto these positions, and the lists must be
        ' filled before the SelectedIndex assignments below, which throw for an index outside the
        ' list.
        With ToolParallelToX.Items
            .Clear()
            .Add(My.Resources.TiltedOrientation)
            .Add(My.Resources.TiltedVertOrientation)
            .Add(My.Resources.Always)
        End With

        With ReverseZ.Items
            .Clear()
            .Add(My.Resources.ReverseZNo)
            .Add(My.Resources.ReverseZYes)
        End With

        With Autorun.Items
            .Clear()
            .Add(My.Resources.None)
            .Add(My.Resources.BeforePost)
            .Add(My.Resources.BeforeSim)
            .Add(My.Resources.BeforePostSim)
        End With

        With G68Option.Items
            .Clear()
            .Add(My.Resources.G68_1No)
            .Add(My.Resources.G68_1Yes)
        End With


        _WCName_0.Text = NameWC(1)
        _WCName_1.Text = NameWC(2)
        _PrimaryWCNumber_0.Text = CStr(WCN1(1))
        _PrimaryWCNumber_1.Text = CStr(WCN1(2))
        _SecondaryWCNumber_0.Text = CStr(WCN2(1))
        _SecondaryWCNumber_1.Text = CStr(WCN2(2))
        _ZOffset_0.Text = CStr(Zoff(1))
        _ZOffset_1.Text = CStr(Zoff(2))
        ' ReverseZ shows only the first spindle's reversal, and Apply writes that one choice to
        ' both spindles.
        G68Option.SelectedIndex = My.Settings.G681Support
        Autorun.SelectedIndex = My.Settings.AuRun
        ToolParallelToX.SelectedIndex = BaxisMode
        ReverseZ.SelectedIndex = Zrev(1)

        ' Orientation codes 0 to 3 select LeftPlus, LeftMinus, RightPlus and RightMinus; any other
        ' value leaves the picture unchanged.
        If SpindleCount = 1 Then
            _SpindleFrame_0.Text = TurningWC.SpindleName(1)
            Select Case SpindleOrientation(1)
                Case 0 'Left
                    _SpindleDirection_0.Image = My.Resources.LeftPlus
                Case 1 'Left
                    _SpindleDirection_0.Image = My.Resources.LeftMinus
                Case 2 'Right
                    _SpindleDirection_0.Image = My.Resources.RightPlus
                Case 3 'Right
                    _SpindleDirection_0.Image = My.Resources.RightMinus
            End Select
        Else
            _SpindleFrame_0.Text = TurningWC.SpindleName(1)
            Select Case SpindleOrientation(1)
                Case 0 'Left
                    _SpindleDirection_0.Image = My.Resources.LeftPlus
                Case 1 'Left
                    _SpindleDirection_0.Image = My.Resources.LeftMinus
                Case 2 'Right
                    _SpindleDirection_0.Image = My.Resources.RightPlus
                Case 3 'Right
                    _SpindleDirection_0.Image = My.Resources.RightMinus
            End Select

            _SpindleFrame_1.Text = TurningWC.SpindleName(2)
            Select Case SpindleOrientation(2)
                Case 0 'Left
                    _SpindleDirection_1.Image = My.Resources.LeftPlus
                Case 1 'Left
                    _SpindleDirection_1.Image = My.Resources.LeftMinus
                Case 2 'Right
                    _SpindleDirection_1.Image = My.Resources.RightPlus
                Case 3 'Right
                    _SpindleDirection_1.Image = My.Resources.RightMinus
            End Select
        End If

        ' Second-spindle controls are enabled only when two spindles exist. A nonzero BackPN locks
        ' the B-axis and Z reversal lists in either case.
        If SpindleCount = 1 Then
            _SpindleFrame_1.Enabled = False
            _WCName_label_1.Enabled = False
            _WCName_1.Enabled = False
            _WCNumbers_label_1.Enabled = False
            _PrimaryWCNumber_1.Enabled = False
            _SecondaryWCNumber_1.Enabled = False
            _ZOffset_label_1.Enabled = False
            _ZOffset_1.Enabled = False
            _ZAxisDirection_label_1.Enabled = False
            _SpindleDirection_1.Enabled = False
            If BackPN <> 0 Then
                ToolParallelToX.Enabled = False
                ReverseZ.Enabled = False
            End If
            ' While DefaultOptions is false and NZ is set, G68.1 is forced to the first item and
            ' locked. Once DefaultOptions is true, the saved choice is restored and the list is
            ' re-enabled for NZ. With NZ false, the value set from settings above stays.
            If My.Settings.DefaultOptions = False Then
                If NZ Then
                    G68Option.SelectedIndex = 0
                    G68Option.Enabled = False
                End If
            Else
                If NZ Then
                    G68Option.Enabled = True
                End If
                G68Option.SelectedIndex = My.Settings.G681Support
            End If
        Else
            _SpindleFrame_1.Enabled = True
            _WCName_label_1.Enabled = True
            _WCName_1.Enabled = True
            _WCNumbers_label_1.Enabled = True
            _PrimaryWCNumber_1.Enabled = True
            _SecondaryWCNumber_1.Enabled = True
            _ZOffset_label_1.Enabled = True
            _ZOffset_1.Enabled = True
            _ZAxisDirection_label_1.Enabled = True
            _SpindleDirection_1.Enabled = True
            If BackPN <> 0 Then
                ToolParallelToX.Enabled = False
                ReverseZ.Enabled = False
            End If
            ' On the first two-spindle load, NT1000 forces the second item and locks it; otherwise
            ' the first item is preselected. DefaultOptions is then set true, so later loads take
            ' the else branch, and the Save in OnFormClosing persists that flag.
            If My.Settings.DefaultOptions = False Then
                If NT1000 Then
                    G68Option.SelectedIndex = 1
                    G68Option.Enabled = False
                Else
                    G68Option.SelectedIndex = 0
                    G68Option.Enabled = True
                End If
                My.Settings.DefaultOptions = True
            Else
                ' This forces the second item for NT1000, or for MSLathe without NZ, and otherwise
                ' restores the saved choice.
                If NT1000 OrElse (MSLathe AndAlso NZ = False) Then
                    G68Option.SelectedIndex = 1
                    G68Option.Enabled = False
                Else
                    G68Option.SelectedIndex = My.Settings.G681Support
                    G68Option.Enabled = True
                End If
            End If
        End If

    End Sub


    Private Sub btnApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnApply.Click

        ' Zrev(1) here is still the value from before this Apply, because the ReverseZ choice is
        ' copied in further down.
        If Zoff2Changed Then
            Dim PosN As Integer
            ' PosN is the sign that a second-spindle offset equal to the stock length would carry.
            ' For example, Zrev(1) = 0 with orientation 0 or 1 gives -1, so a stock length of 100
            ' matches a Zoff(2) of -100. With Zrev(1) = 1, orientations 0 and 3 give -1.
            If Zrev(1) = 0 Then
                If SpindleOrientation(1) = 0 OrElse SpindleOrientation(1) = 1 Then
                    PosN = -1
                Else
                    PosN = 1
                End If
            Else
                If SpindleOrientation(1) = 0 OrElse SpindleOrientation(1) = 3 Then
                    PosN = -1
                Else
                    PosN = 1
                End If
            End If

            ' The user is asked only when the previous offset matched the signed stock length
            ' within system tolerance. The new stock length is the magnitude of Zoff(0), so -120
            ' becomes 120, and the answer is recorded on TurningWC.
            If AnnexLibraries.EspritAnnex.SystemToleranceProvider.EqualWithinTolerance(Zoff(2), PosN * Document.LatheMachineSetup.PartStockLength) Then
                Dim dr As DialogResult = MessageBox.Show(Me, My.Resources.UpdatePartStockLength, My.Resources.UpdatePartStockLengthCaption, MessageBoxButtons.YesNo)
                If dr = Windows.Forms.DialogResult.Yes Then
                    Document.LatheMachineSetup.PartStockLength = Math.Abs(Zoff(0))
                    TurningWC.Spindle2ZOffsetFromPartStockLength = True
                Else
                    TurningWC.Spindle2ZOffsetFromPartStockLength = False
                End If
            End If

            ' The staged value replaces the second spindle's offset whatever the answer was.
            Zoff(2) = Zoff(0)

        End If


        NameWC(1) = _WCName_0.Text
        NameWC(2) = _WCName_1.Text
        TurningWC.NameWC = NameWC
        ' One list drives Z reversal for both spindles.
        Zrev(1) = ReverseZ.SelectedIndex
        Zrev(2) = ReverseZ.SelectedIndex
        TurningWC.Zrev = Zrev
        BaxisMode = ToolParallelToX.SelectedIndex
        TurningWC.BaxisMode = BaxisMode
        My.Settings.AuRun = Autorun.SelectedIndex
        My.Settings.G681Support = G68Option.SelectedIndex
        My.Settings.Save()

        ' Runs after every value and setting above is written, so it sees the edited names,
        ' reversal, B-axis mode and the saved Autorun and G68.1 options.
        TurningWC.CreateTurningWorkCoordinates()

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Saves only the two option lists, without pushing the other edits to TurningWC, then has
        ' TurningWC write its file.
        My.Settings.AuRun = Autorun.SelectedIndex
        My.Settings.G681Support = G68Option.SelectedIndex
        My.Settings.Save()

        TurningWC.WriteFile()

        Me.Close()
    End Sub

    Private Sub PrimaryWCNumber_0_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles _PrimaryWCNumber_0.Validating
        ' TryParse writes straight into the array slot and stores 0 when parsing fails. Cancelling
        ' keeps focus in the box until the text is a valid integer.
        eventArgs.Cancel = Not Integer.TryParse(_PrimaryWCNumber_0.Text, WCN1(1))
    End Sub

    Private Sub PrimaryWCNumber_1_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles _PrimaryWCNumber_1.Validating
        eventArgs.Cancel = Not Integer.TryParse(_PrimaryWCNumber_1.Text, WCN1(2))
    End Sub

    Private Sub SecondaryWCNumber_0_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles _SecondaryWCNumber_0.Validating
        eventArgs.Cancel = Not Integer.TryParse(_SecondaryWCNumber_0.Text, WCN2(1))
    End Sub

    Private Sub SecondaryWCNumber_1_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles _SecondaryWCNumber_1.Validating
        eventArgs.Cancel = Not Integer.TryParse(_SecondaryWCNumber_1.Text, WCN2(2))
    End Sub

    Private Sub SpindleDirection_0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _SpindleDirection_0.Click
        ' Orientation cannot be changed here; clicking either picture only shows the EditMS
        ' message.
        MessageBox.Show(Me, My.Resources.EditMS, My.Resources.TurningWorkCoordinate)
    End Sub

    Private Sub SpindleDirection_1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _SpindleDirection_1.Click
        MessageBox.Show(Me, My.Resources.EditMS, My.Resources.TurningWorkCoordinate)
    End Sub

    ''' <summary>
    ''' Index 0 tracks the first Z offset box and index 1 tracks the second.
    ''' </summary>
    Private decimalKeyDown(1) As Boolean

    Private Sub _ZOffset_0_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' KeyDown fires before KeyPress, so this flag tells the following KeyPress whether its
        ' character came from the keypad decimal key.
        decimalKeyDown(0) = e.KeyCode = Keys.Decimal
    End Sub

    Private Sub _ZOffset_0_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If decimalKeyDown(0) Then
            e.KeyChar = decimalSeparator
        End If
    End Sub

    ''' <summary>
    ''' Assigned only in the constructor, at the same point where the key handlers that read it are
    ''' attached.
    ''' </summary>
    Private decimalSeparator As Char

    Private Sub ZOffset_0_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles _ZOffset_0.Validating
        ' Parses straight into Zoff(1), so the first spindle's offset needs no staging step; a
        ' failed parse stores 0 and keeps focus.
        eventArgs.Cancel = Not Double.TryParse(_ZOffset_0.Text, Zoff(1))
    End Sub

    Private Sub _ZOffset_1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        decimalKeyDown(1) = e.KeyCode = Keys.Decimal
    End Sub

    Private Sub _ZOffset_1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If decimalKeyDown(1) Then
            e.KeyChar = decimalSeparator
        End If
    End Sub

    Private Sub _ZOffset_1_Validated(sender As Object, e As EventArgs) Handles _ZOffset_1.Validated
        ' Validated follows only a successful Validating, so the flag is raised only for a
        ' parsable value.
        Zoff2Changed = True
    End Sub

    Private Sub ZOffset_1_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles _ZOffset_1.Validating
        ' Parses into the staging slot Zoff(0) rather than Zoff(2), so that Apply can still
        ' compare the old offset with the stock length.
        eventArgs.Cancel = Not Double.TryParse(_ZOffset_1.Text, Zoff(0))
    End Sub

End Class
