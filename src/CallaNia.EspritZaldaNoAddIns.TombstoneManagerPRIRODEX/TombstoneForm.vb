Imports System.ComponentModel
Imports System.IO
Imports System.Math
Imports CallaNia.AnnexLibraries.UtilityAnnex.StringUtilities

''' <summary>
''' Dialog that builds a multi-sided fixture layout as a three-level tree of side, part and value
''' nodes, and turns it into planes, work coordinates and copied operations.
''' </summary>
Public Class TombstoneForm

    ''' <summary>
    ''' The flags below are set by CreateTombstoneParts and are never reset.
    ''' </summary>
    Private ManualWC As Boolean = False
    Private AllTrueWC As Boolean = True
    Private AllFalseWC As Boolean = True
    Private SecondaryWCUsed As Boolean = False
    ''' <summary>
    ''' The last tree is kept in the ESPRIT temp folder and reloaded when the form opens.
    ''' </summary>
    Private tmpTombFile As String = Path.Combine(Connect.AddInApp.espApplication.TempDir, "tmpTomb.xml")
    ''' <summary>
    ''' Fixture check states kept between sessions and matched back by name in PopulateFixtureTree.
    ''' </summary>
    Private tmpTombFixtureFile As String = Path.Combine(Connect.AddInApp.espApplication.TempDir, "tmpTombFixture.xml")
    ''' <summary>
    ''' Filled by CollectUnusedWorkCoordinates before each creation run.
    ''' </summary>
    Private UnusedWC As List(Of String)

    ''' <summary>
    ''' All rebuilds the side nodes. SelectSide rebuilds the parts of the selected side.
    ''' </summary>
    Enum UpdateType
        All
        SelectSide
    End Enum

    '/// <exclude />
    Private Sub TombstoneForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If DesignMode Then
            Return
        End If
        My.Settings.FormTop = Top
        My.Settings.FormLeft = Left
        My.Settings.FormHeight = Height
        My.Settings.FormWidth = Width
        My.Settings.Save()


        ' Saved so PopulateFixtureTree can restore the checks next time.
        TreeViewDataAccess.SaveTreeViewData(FixtureTree, tmpTombFixtureFile)
    End Sub

    '/// <exclude />
    Private Sub TombstoneForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If DesignMode Then
            Return
        End If

        ' Runs before the saved size is applied. It also hides the groups until a side is
        ' selected.
        ResetSettings()

        My.Settings.Reload()

        ' A negative position leaves placement to Windows.
        If (My.Settings.FormTop < 0) Or (My.Settings.FormLeft < 0) Then
            StartPosition = FormStartPosition.WindowsDefaultLocation
        Else
            Top = My.Settings.FormTop
            Left = My.Settings.FormLeft
        End If
        Height = My.Settings.FormHeight
        Width = My.Settings.FormWidth

        If File.Exists(tmpTombFile) Then
            LoadTreeFromXML(tmpTombFile)
        End If

        PopulateFixtureTree()
    End Sub

    '///<summary>Resets the dialog to its default state.</summary>
    Private Sub ResetSettings()
        TombstoneTreeView.Nodes.Clear()

        If String.IsNullOrWhiteSpace(Xshift.Text) Then
            Xshift.Text = "0"
        End If
        If String.IsNullOrWhiteSpace(Yshift.Text) Then
            Yshift.Text = "0"
        End If
        If String.IsNullOrWhiteSpace(ZShift.Text) Then
            ZShift.Text = "0"
        End If
        If String.IsNullOrWhiteSpace(StandardWC.Text) Then
            StandardWC.Text = "0"
        End If
        If String.IsNullOrWhiteSpace(AdditionalWC.Text) Then
            AdditionalWC.Text = "0"
        End If
        If String.IsNullOrWhiteSpace(NumberOfParts.Text) Then
            NumberOfParts.Text = "0"
        End If

        NumberOfPartGroup.Text = "Default Number of Part per side"

        SecondaryWorkCoordinateGroup.Visible = False
        UpdateAllValues.Visible = False
        FixtureGroup.Visible = False
        NumberOfPartGroup.Visible = False
        ShiftValueGroup.Visible = False
        ResetTombstone.Enabled = False
        CreateParts.Enabled = False
        TombstoneTreeView.Visible = False
        UpdateAllValues.Enabled = False

        PopulateFixtureTree()
    End Sub

    ''' <summary>
    ''' For a side, the fields show the values of its first part. For a part without value nodes,
    ''' all fields show 0. For a value node, only X, Y and Z are taken from its part, and the number
    ''' fields keep their text.
    ''' </summary>
    Private Sub TombstoneTreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TombstoneTreeView.AfterSelect
        If DesignMode Then
            Return
        End If

        Dim SelectedNode As TreeNode = TombstoneTreeView.SelectedNode
        ' side selected
        If SelectedNode.Parent Is Nothing Then
            NumberOfPartGroup.Text = TombstoneTreeView.SelectedNode.Text
            If SelectedNode.Tag Is Nothing Then
                NumberOfParts.Text = Nothing
            Else
                NumberOfParts.Text = CType(TombstoneTreeView.SelectedNode.Tag, String)
            End If
            NumberOfPartGroup.Visible = True
            ShiftValueGroup.Visible = True
            SecondaryWorkCoordinateGroup.Visible = True
            UpdateAllValues.Visible = True
            FixtureGroup.Visible = True


            ' A side with no parts leaves the fields unchanged.
            If TombstoneTreeView.SelectedNode.Nodes.Count <> 0 Then
                Xshift.Text = TombstoneTreeView.SelectedNode.Nodes(0).Nodes(0).Text
                Yshift.Text = TombstoneTreeView.SelectedNode.Nodes(0).Nodes(1).Text
                ZShift.Text = TombstoneTreeView.SelectedNode.Nodes(0).Nodes(2).Text
                StandardWC.Text = TombstoneTreeView.SelectedNode.Nodes(0).Nodes(3).Text
                AdditionalWC.Text = TombstoneTreeView.SelectedNode.Nodes(0).Nodes(4).Text

            End If
            ' part selected
        ElseIf SelectedNode.Parent.Parent Is Nothing Then
            If SelectedNode.Nodes.Count = 0 Then
                Xshift.Text = "0"
                Yshift.Text = "0"
                ZShift.Text = "0"
                StandardWC.Text = "0"
                AdditionalWC.Text = "0"
            Else
                Xshift.Text = SelectedNode.Nodes(0).Text
                Yshift.Text = SelectedNode.Nodes(1).Text
                ZShift.Text = SelectedNode.Nodes(2).Text
                StandardWC.Text = SelectedNode.Nodes(3).Text
                AdditionalWC.Text = SelectedNode.Nodes(4).Text
            End If

            NumberOfPartGroup.Visible = False
            ShiftValueGroup.Visible = True
            ' shift value selected
        Else
            Xshift.Text = SelectedNode.Parent.Nodes(0).Text
            Yshift.Text = SelectedNode.Parent.Nodes(1).Text
            ZShift.Text = SelectedNode.Parent.Nodes(2).Text

            NumberOfPartGroup.Visible = False
            ShiftValueGroup.Visible = True

        End If
    End Sub

    Private Sub UpdateShiftValues_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateAllValues.Click
        If DesignMode Then
            Return
        End If
        If TombstoneTreeView.SelectedNode Is Nothing Then
            Return
        End If
        If TombstoneTreeView.SelectedNode.Parent Is Nothing Then 'if it is a side
            UpdateSelectedSide()
        ElseIf TombstoneTreeView.SelectedNode.Parent.Parent Is Nothing Then ' if it is a part
            UpdateSelectedPart(TombstoneTreeView.SelectedNode)
        Else
            ' A value node updates the part that owns it.
            UpdateSelectedPart(TombstoneTreeView.SelectedNode.Parent)
        End If
    End Sub

    Private Sub UpdateSelectedPart(ByRef PartNode As TreeNode)
        If PartNode Is Nothing Then
            Return
        End If

        Try
            ' All five value nodes are recreated, so a part that had none gets them too. Errors
            ' are swallowed and may leave the part partly filled.
            PartNode.Nodes.Clear()
            For index = 0 To 4
                Dim SubNode As TreeNode = New TreeNode("0", 2, 2)
                PartNode.Nodes.Add(SubNode)
            Next
            PartNode.Nodes(0).Text = Xshift.Text
            PartNode.Nodes(1).Text = Yshift.Text
            PartNode.Nodes(2).Text = ZShift.Text
            PartNode.Nodes(3).Text = StandardWC.Text
            PartNode.Nodes(4).Text = AdditionalWC.Text

        Catch ex As System.Exception
        End Try

    End Sub

    Private Sub UpdateSelectedSide()
        If String.IsNullOrWhiteSpace(NumberOfParts.Text) Then
            Return
        End If

        Try
            ' Non-numeric text throws, is caught and returns, so nothing is rebuilt for 0 or bad
            ' input.
            If CType(NumberOfParts.Text, Integer) = 0 Then
                Return
            End If
        Catch exception As System.Exception
            Return
        End Try

        If TombstoneTreeView.SelectedNode Is Nothing Then
            Return
        End If

        ReloadOptions(UpdateType.SelectSide)
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dispose()
        Close()
    End Sub

    ''' <summary>
    ''' Processing is always cleared in Finally, and an error that stops creation is shown.
    ''' </summary>
    Private Sub CreateParts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateParts.Click
        Try
            Connect.AddInApp.espApplication.Processing = True
            CreateTombstoneParts()
        Catch ex As System.Exception
            MessageBox.Show(Me, ex.Message)
        Finally
            Connect.AddInApp.espApplication.Processing = False
        End Try
    End Sub


    Private Sub CreateTombstoneParts()
        Dim CurrentDoc As Esprit.Document = Connect.AddInApp.espApplication.Document
        If CurrentDoc Is Nothing Then
            Return
        End If

        If String.IsNullOrWhiteSpace(anglebetweensides.Text) Then
            Return
        End If
        If String.IsNullOrWhiteSpace(Numberofsides.Text) Then
            Return
        End If

        'erase all tombstones already created in Esprit
        cTombstoneUtilities.UndoTombstoneCreation()

        ' Save the current active layer
        Dim CurrentLayer As Esprit.Layer
        CurrentLayer = CurrentDoc.ActiveLayer

        Dim ExtendedWCNumber As Integer
        Dim ParkedWCNumber As Integer = 0
        Dim PrevWCNumber As Integer = 54
        Dim iSide As Integer
        Dim iPart As Integer

        ExtendedWCNumber = 0
        Dim AdditionalWCValueFromDialogBox As Integer
        Dim StandardWCValueFromDialogBox As Integer

        If CurrentDoc Is Nothing Then
            Return
        End If

        ' Create a layer to put the copied operations in for easy selecting
        Try
            Dim NewLayer As Esprit.Layer
            ' If the layer cannot be added, the copies go to whatever layer is active.
            NewLayer = CurrentDoc.Layers.Add(My.Resources.CopiedOperationsLayerName)
            CurrentDoc.ActiveLayer = NewLayer
            cTombstoneUtilities.MostRecentlyAddedLayers.Add(NewLayer)
        Catch ex As System.Exception
        End Try

        ' A non-numeric angle throws here.
        Dim SideAngle As Double = CDbl(anglebetweensides.Text)

        ' Collect the work coordinates that no operation uses
        CollectUnusedWorkCoordinates()

        Dim WorkCoords As Esprit.WorkCoordinates = CurrentDoc.WorkCoordinates
        If WorkCoords.Count = 0 Then
            CurrentDoc.ActiveLayer = CurrentLayer
            Return
        End If

        Dim WCIndex As Integer

        'Loop to check whether work coordinates are just standard or a mixture or standard and additional
        For WCIndex = 1 To WorkCoords.Count
            ' The result depends only on the tree, so the outer loop repeats identical checks once
            ' per work coordinate.
            For iSide = 0 To TombstoneTreeView.Nodes.Count - 1
                Dim CurrentSideNode As TreeNode = TombstoneTreeView.Nodes(iSide)

                For iPart = 0 To CurrentSideNode.Nodes.Count - 1
                    Dim CurrentPartNode As TreeNode = TombstoneTreeView.Nodes(iSide).Nodes(iPart)
                    ' A blank or non-numeric value node makes this conversion throw.
                    ' CreateParts_Click shows the error.
                    StandardWCValueFromDialogBox = CType(CurrentPartNode.Nodes(3).Text, Integer) 'standardWC
                    AdditionalWCValueFromDialogBox = CType(CurrentPartNode.Nodes(4).Text, Integer) 'additionalWC

                    ' A part is manual when its standard number is 54 to 59 and its additional
                    ' number is 0.
                    ManualWC = (StandardWCValueFromDialogBox >= 54 AndAlso StandardWCValueFromDialogBox <= 59 AndAlso AdditionalWCValueFromDialogBox = 0)
                    ' A part keeps AllTrueWC true if it is manual or its additional number is
                    ' nonzero. Once false, the flag stays false. A part with both numbers 0 clears
                    ' the flag; mixed with such parts it leads to the error message below.
                    If (ManualWC = True) And (AllTrueWC = True) Then 'last condition satisfies if already true
                        AllTrueWC = True
                    Else
                        AllTrueWC = ((StandardWCValueFromDialogBox <> 0 AndAlso AdditionalWCValueFromDialogBox <> 0) OrElse (StandardWCValueFromDialogBox = 0 AndAlso AdditionalWCValueFromDialogBox <> 0)) AndAlso (AllTrueWC = True)
                    End If

                    ' AllFalseWC stays true while every part has both numbers 0, which numbers the
                    ' work coordinates automatically. Both flags start True when the form is built,
                    ' and nothing here sets them back, so a False lasts for the life of the form.
                    AllFalseWC = (StandardWCValueFromDialogBox = 0 AndAlso AdditionalWCValueFromDialogBox = 0) AndAlso (AllFalseWC = True)
                Next
            Next
        Next

        ' loop over all work coordinates
        For WCIndex = 1 To WorkCoords.Count
            ' The upper bound was read once when the loop began, so work coordinates added inside
            ' the loop are not visited.
            Dim CurrentWorkCoordinate As Esprit.WorkCoordinate = WorkCoords(WCIndex)

            ' Work coordinates that no operation uses get no copies.
            If Not UnusedWC.Contains(CurrentWorkCoordinate.Key) Then

                Dim SideIndex As Integer = 1

                'loop to change parts for each side
                For iSide = 0 To TombstoneTreeView.Nodes.Count - 1
                    If iSide = 0 Then
                        SideIndex = 1
                    Else
                        SideIndex = 0
                    End If
                    ' The shifts accumulate along a side and restart at 0 on the next side. Worked
                    ' example: three parts each with X shift 100 sit at 100, 200 and 300.
                    Dim xt As Double = 0.0       ' DIRECTIONAL shift for X axis specific to the WC 
                    Dim yt As Double = 0.0
                    Dim zt As Double = 0.0

                    ' loop over all parts including part 0
                    For iPart = 0 To TombstoneTreeView.Nodes(iSide).Nodes.Count - 1

                        Dim CurrentSideNode As TreeNode = TombstoneTreeView.Nodes(iSide)
                        Dim CurrentPartNode As TreeNode = TombstoneTreeView.Nodes(iSide).Nodes(iPart)

                        Dim Shift0 As Double, Shift1 As Double, Shift2 As Double

                        Double.TryParse(CurrentPartNode.Nodes(0).Text, Shift0)
                        Double.TryParse(CurrentPartNode.Nodes(1).Text, Shift1)
                        Double.TryParse(CurrentPartNode.Nodes(2).Text, Shift2)

                        ' Unparsable shift text adds 0, because TryParse leaves 0.
                        xt = xt + Shift0
                        yt = yt + Shift1
                        zt = zt + Shift2

                        StandardWCValueFromDialogBox = CType(CurrentPartNode.Nodes(3).Text, Integer)
                        AdditionalWCValueFromDialogBox = CType(CurrentPartNode.Nodes(4).Text, Integer)

                        Dim CumulativeAngle As Double
                        ' Worked example: with 4 sides at 90 degrees, the sides are at 0, 90, 180
                        ' and 270.
                        CumulativeAngle = SideAngle * iSide

                        'create work planes
                        Dim CurrentWorkPlane As Esprit.Plane
                        CurrentWorkPlane = CreateWorkPlane(WCIndex, iSide, iPart, CumulativeAngle, xt, yt, zt, CurrentWorkCoordinate)

                        ' Auto numbering climbs from G55 to G59 and then switches to extended
                        ' numbers. PrevWCNumber starts at 54. Once it reaches 59, its value is
                        ' parked in ParkedWCNumber, ExtendedWCNumber goes up by one and
                        ' PrevWCNumber becomes 0. That 0 makes CreateWorkCoordinate write standard
                        ' 0 with additional ExtendedWCNumber. Worked example: 54 gives G55,
                        ' and so on up to 58, which gives G59; then 59 gives P1, 60 gives P2, 61
                        ' gives P3.
                        If PrevWCNumber - 54 > 4 Then
                            ParkedWCNumber = PrevWCNumber
                            ExtendedWCNumber = ExtendedWCNumber + 1
                            PrevWCNumber = 0
                        End If

                        'create work coordinates
                        Dim NewWorkCoordinate As Esprit.WorkCoordinate
                        NewWorkCoordinate = Nothing

                        ' When this test fails, creation stops and the original layer is active
                        ' again.
                        If AllTrueWC Or AllFalseWC Then
                            NewWorkCoordinate = CreateWorkCoordinate(PrevWCNumber, ExtendedWCNumber, CurrentWorkPlane, CurrentWorkCoordinate, WCIndex, iSide, iPart, CumulativeAngle, xt, yt, zt, SideIndex, StandardWCValueFromDialogBox, AdditionalWCValueFromDialogBox)
                        Else
                            MessageBox.Show(Me, "ERROR : WORK COORDINATES NOT SET CORRECTLY!!! PLEASE FOLLOW THE HELP.")
                            ResetSettings()
                            Close()
                            CurrentDoc.ActiveLayer = CurrentLayer
                            Return
                        End If
                        'copy operations
                        If PrevWCNumber = 0 Then
                            ' Puts back the value parked above, so the next part again passes the
                            ' greater-than-58 test and takes the next extended number.
                            PrevWCNumber = ParkedWCNumber
                        End If

                        ' check whether current part has any user defined workcoordinate number.
                        If (StandardWCValueFromDialogBox = 0) AndAlso (AdditionalWCValueFromDialogBox = 0) Then
                            'increment WC numbers.
                            PrevWCNumber = PrevWCNumber + 1
                        End If

                        ' Only parts with both numbers 0 advanced PrevWCNumber above. Parts with
                        ' explicit numbers use up no automatic number.
                        AdditionalWCValueFromDialogBox = 0
                        StandardWCValueFromDialogBox = 0

                        ' Does nothing when the document has no operations.
                        CopyOperationToWorkCoordinate(CurrentWorkCoordinate, NewWorkCoordinate)

                        ' Update the index to the current work coordinate
                        SideIndex = SideIndex + 1

                    Next iPart

                Next iSide

            End If
        Next WCIndex
        'save current tree info in xml file
        TreeViewDataAccess.SaveTreeViewData(TombstoneTreeView, tmpTombFile)
        TreeViewDataAccess.SaveTreeViewData(FixtureTree, tmpTombFixtureFile)
        ' Create the simulation stocks
        CreateTombstoneSimulationStocks()
        ' Reset the current layer back to its original layer
        CurrentDoc.ActiveLayer = CurrentLayer

    End Sub


    ' Collects all unused work coordinates
    Private Sub CollectUnusedWorkCoordinates()

        ' Initialize list of unused work coordinates
        UnusedWC = New List(Of String)

        ' Get current document
        Dim Doc As Esprit.Document = Connect.AddInApp.espApplication.Document
        ' Lists the keys of work coordinates no operation refers to. Matching is by Name, but the
        ' Key is stored, because CreateTombstoneParts tests Key.
        Dim IsUsed As Boolean

        ' Loop over all work coordinates
        Dim WorkCoords As Esprit.WorkCoordinates = Doc.WorkCoordinates
        IsUsed = False
        ' The loop only reads, so the order of visits does not matter.
        For index = WorkCoords.Count To 1 Step -1

            IsUsed = False

            ' Loop over all operations
            For OpIndex = 1 To Doc.Operations.Count

                ' If the work coordinate is used
                If Doc.Operations(OpIndex).WorkCoordinate.Name = WorkCoords(index).Name Then
                    IsUsed = True

                End If

            Next

            ' If the work coordinate is unused
            If IsUsed = False Then

                ' Add unused work coordinate to the list
                UnusedWC.Add(WorkCoords.Item(index).Key)

            End If

        Next

    End Sub


    ''' <summary>
    ''' Copies all twelve components: three axes and the origin.
    ''' </summary>
    Private Function GetESPPLANEfromPlane(ByVal pPlane As Esprit.Plane) As Esprit.ESPPLANE
        Dim pESPPLANE As New Esprit.ESPPLANE
        With pESPPLANE
            .Ux = pPlane.Ux
            .Uy = pPlane.Uy
            .Uz = pPlane.Uz
            .Vx = pPlane.Vx
            .Vy = pPlane.Vy
            .Vz = pPlane.Vz
            .Wx = pPlane.Wx
            .Wy = pPlane.Wy
            .Wz = pPlane.Wz
            .X = pPlane.X
            .Y = pPlane.Y
            .Z = pPlane.Z
        End With
        Return pESPPLANE
    End Function

    Private Function DegreeToRadian(ByVal angle As Double) As Double
        ' Worked example: 90 degrees gives PI / 2.
        DegreeToRadian = (angle / 180) * PI
    End Function

    ''' <summary>
    ''' Builds a plane rotated about the source plane's V axis by CurrentAngle degrees. The origin
    ''' is shifted first and then rotated in the world X/Z plane. V and the Y origin are never
    ''' rotated.
    ''' </summary>
    Private Function CreateWorkPlane(ByVal WCIndex As Integer, ByVal SideIndex As Integer, ByVal PartIndex As Integer, ByVal CurrentAngle As Double, ByVal Xshiftvalue As Double, ByVal Yshiftvalue As Double, ByVal Zshiftvalue As Double, ByVal CurrentWorkCoordinate As Esprit.WorkCoordinate) As Esprit.Plane
        Dim CurrentDoc As Esprit.Document = Connect.AddInApp.espApplication.Document
        ' WCIndex is already 1-based, so the first work coordinate shows as WC#1. Side and part
        ' are 0-based and show from 1.
        Dim Planename As String = SafeFormat(My.Resources.PlaneName, "WC#{0}; copied Side#{1}; part#{2}", WCIndex, SideIndex + 1, PartIndex + 1)
        Dim CurrentAngleCos As Double
        Dim CurrentAngleSin As Double
        Dim NewPlane As Esprit.Plane
        NewPlane = CurrentDoc.Planes.Add(Planename)
        cTombstoneUtilities.MostRecentlyAddedPlanes.Add(NewPlane)


        ' Grab the plane data from the current work plane so we won't have to reference it repeatedly while determining the new coordinates
        Dim AppWC As Esprit.ESPPLANE = CurrentWorkCoordinate.WorkPlane

        CurrentAngleCos = Cos(DegreeToRadian(CurrentAngle))
        CurrentAngleSin = Sin(DegreeToRadian(CurrentAngle))

        With NewPlane
            ' Since we're just doing a rough position here, and we don't have to worry about washers and centers,
            ' then we only need to get the U vector, and figure out the V by crossing the result with the W.
            ' We don't keep X/Y per se, because we're going to rotate and shift the plane by moving the origin.

            .Ux = (AppWC.Ux * CurrentAngleCos) + (AppWC.Wx * CurrentAngleSin)
            ' New U is U cos + W sin and new W is -U sin + W cos. Worked example: at 90 degrees, U
            ' becomes the old W and W becomes the old -U.
            .Uy = (AppWC.Uy * CurrentAngleCos) + (AppWC.Wy * CurrentAngleSin)
            .Uz = (AppWC.Uz * CurrentAngleCos) + (AppWC.Wz * CurrentAngleSin)

            .Vx = AppWC.Vx
            .Vy = AppWC.Vy
            .Vz = AppWC.Vz

            .Wx = (-AppWC.Ux * CurrentAngleSin) + (AppWC.Wx * CurrentAngleCos)
            .Wy = (-AppWC.Uy * CurrentAngleSin) + (AppWC.Wy * CurrentAngleCos)
            .Wz = (-AppWC.Uz * CurrentAngleSin) + (AppWC.Wz * CurrentAngleCos)


            ' Worked example: at 90 degrees with origin (10, 0, 5) and no shift, X = -5 and Z =
            ' 10. For a plane with U along X and W along Z, this turns the same way as the axes
            ' above.
            .X = (AppWC.X + Xshiftvalue) * CurrentAngleCos - (AppWC.Z + Zshiftvalue) * CurrentAngleSin
            .Y = AppWC.Y + Yshiftvalue
            .Z = (AppWC.Z + Zshiftvalue) * CurrentAngleCos + (AppWC.X + Xshiftvalue) * CurrentAngleSin

            .IsView = False
        End With

        ' Return current plane
        CreateWorkPlane = NewPlane

    End Function

    ''' <summary>
    ''' Numbers the new work coordinate from the dialog values or the running counter. The Side/Part
    ''' text uses the part numbering shown in the tree.
    ''' </summary>
    Private Function CreateWorkCoordinate(ByVal Prev_WCNumber As Integer, ByVal Prev_AdditionalWCNumber As Integer, ByVal WP As Esprit.Plane, ByVal FromWC As Esprit.WorkCoordinate, ByVal WCIndex As Integer, ByVal SideIndex As Integer, ByVal PartIndex As Integer, ByVal CurrentAngle As Double, ByVal Xshiftvalue As Double, ByVal Yshiftvalue As Double, ByVal Zshiftvalue As Double, ByVal IncrementForWCNumber As Integer, ByVal StandardNumber As Integer, ByVal AdditionalNumber As Integer) As Esprit.WorkCoordinate

        'DO NOT RENUMBER work coordinate numbers
        Dim PartNumber As Integer = PartIndex + 1
        ' The first side holds one part less, so its parts are labelled from 2. Worked example:
        ' with 4 parts per side, side 1 has three nodes labelled Part #2 to #4.
        If SideIndex = 0 Then
            PartNumber = PartNumber + 1
        End If
        Dim doc As Esprit.Document = Connect.AddInApp.espApplication.Document

        ' Save the active plane
        Dim saveactiveplane As Esprit.Plane = doc.ActivePlane

        ' Make the newly created plane the active plane
        doc.ActivePlane = WP
        ' WorkCoordinates.Add is called while WP is the active plane. The previous plane is
        ' restored only after naming, further down.
        WP.Activate()

        ' Create the new work coordinate
        Dim NewWCName As String = SafeFormat(My.Resources.PlaneName, "WC#{0}; copied Side#{1}; part#{2}", WCIndex, SideIndex + 1, PartIndex + 1)

        Dim NewWorkCoordinate As Esprit.WorkCoordinate
        NewWorkCoordinate = doc.WorkCoordinates.Add(NewWCName)


        With NewWorkCoordinate

            ' Copy work coordinates from already existing wc's
            .XOffset = FromWC.XOffset
            .YOffset = FromWC.YOffset
            .ZOffset = FromWC.ZOffset
            .Color = FromWC.Color

            ' Allow users to define the usage of the work coordinates

            If (StandardNumber >= 54) AndAlso (StandardNumber <= 59) AndAlso (AdditionalNumber = 0) Then
                ' Standard 54 to 59 with additional 0 is used as entered.
                NewWorkCoordinate.NumberStandard = StandardNumber
            Else
            If (StandardNumber = 0) AndAlso (AdditionalNumber = 0) Then
                ' Both 0 means automatic numbering. A nonzero counter gives the next standard
                ' number. A counter of 0 means the extended range was reached, so additional takes
                ' Prev_AdditionalWCNumber.
                If (Prev_WCNumber <> 0) Then
                    NewWorkCoordinate.NumberStandard = Prev_WCNumber + 1
                Else
                    NewWorkCoordinate.NumberStandard = 0
                    NewWorkCoordinate.NumberAdditional = Prev_AdditionalWCNumber
                End If
            Else
                ' Any other combination is written exactly as entered.
                NewWorkCoordinate.NumberStandard = StandardNumber
                NewWorkCoordinate.NumberAdditional = AdditionalNumber
            End If
            End If

            .RotaryClearance = FromWC.RotaryClearance

            ' A source with RotateType 0 gets 1; every other value is copied.
            If (FromWC.RotateType = 0) Then
                .RotateType = 1
            Else
                .RotateType = FromWC.RotateType
            End If

        End With

        ' comment for work coordinates.

        Dim CreateWCComment As String = Nothing

        ' Set comments based on work coordinate number
        If NewWorkCoordinate.NumberStandard = 0 Then
            ' This test reads the number stored on the work coordinate, so it also catches the
            ' automatic extended case before the dialog-value tests below.
            CreateWCComment = "G54.1 P" & CType(NewWorkCoordinate.NumberAdditional, String) & " (Extended) " _
            & "(Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"

        ElseIf (StandardNumber >= 54) AndAlso (StandardNumber <= 59) AndAlso (AdditionalNumber = 682) Then
            CreateWCComment = "G68.2 (Tilted Plane)" & " (Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"

        ElseIf (StandardNumber >= 54) AndAlso (StandardNumber <= 59) AndAlso (AdditionalNumber = 9681) Then
            CreateWCComment = "G65 P9681 (Macro)" & " (Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"

        ElseIf (StandardNumber = 54) AndAlso (AdditionalNumber <> 0) Then
            CreateWCComment = "G54.2 P" & CType(NewWorkCoordinate.NumberAdditional, String) & " (Dynamic)" & " (Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"

        ElseIf (StandardNumber = 0) AndAlso (AdditionalNumber = 0) Then
            ' Both dialog numbers 0 reaches here only when a standard number was assigned
            ' automatically. Worked example: G55 (Side #1 Part #2).
            CreateWCComment = "G" & CType(NewWorkCoordinate.NumberStandard, String) & " (Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"

        ElseIf (StandardNumber >= 54) AndAlso (StandardNumber <= 59) AndAlso (AdditionalNumber = 0) Then
            CreateWCComment = "G" & CType(NewWorkCoordinate.NumberStandard, String) & " (Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"

        ElseIf StandardNumber >= 541000 Then
            'solve everything in cases where there is the G54.1 P system.
            If AdditionalNumber = 9681 Then
                ' Standard numbers from 541000 up carry the G54.1 P value as an offset. Worked
                ' example: 541005 gives P5.
                CreateWCComment = "G54.1 P" & CType(NewWorkCoordinate.NumberStandard - 541000, String) _
                & " // G65 P9681 (Extended-Macro)" & " (Side #" & CType(SideIndex + 1, String) _
                & " Part #" & CType(PartNumber, String) & ")"
            End If
            If AdditionalNumber = 682 Then
                CreateWCComment = "G54.1 P" & CType(NewWorkCoordinate.NumberStandard - 541000, String) _
                & " // G68.2 (Extended-Tilted Plane)" & " (Side #" & CType(SideIndex + 1, String) _
                & " Part #" & CType(PartNumber, String) & ")"
            End If
            ' Additional numbers above 5420, other than 682 and 9681, carry the G54.2 P value as
            ' an offset. Worked example: 5423 gives P3. If standard is 541000 or more and
            ' additional matches none of these, the comment stays Nothing.
            If AdditionalNumber > 5420 AndAlso AdditionalNumber <> 682 AndAlso AdditionalNumber <> 9681 Then
                CreateWCComment = "G54.1 P" & CType(NewWorkCoordinate.NumberStandard - 541000, String) _
                & " // G54.2 P" & CType(NewWorkCoordinate.NumberAdditional - 5420, String) _
                & " (Extended-Dynamic)" & " (Side #" & CType(SideIndex + 1, String) _
                & " Part #" & CType(PartNumber, String) & ")"
            End If

        Else
            CreateWCComment = "***INVALID WORK COORDINATE!!*** (Side #" & CType(SideIndex + 1, String) & " Part #" & CType(PartNumber, String) & ")"
        End If

        ' Both numbers are read back from the work coordinate, so automatic numbers appear in the
        ' name.
        NewWorkCoordinate.Name = SafeFormat(My.Resources.WorkCoordinateName, "Standard {0}; Additional {1}; (Side #{2}; Part #{3})", NewWorkCoordinate.NumberStandard, NewWorkCoordinate.NumberAdditional, SideIndex + 1, PartNumber)
        ' Recorded in cTombstoneUtilities together with the planes and layers created in this run.
        cTombstoneUtilities.MostRecentlyAddedWorkCoordinates.Add(NewWorkCoordinate)

        ' Restore the previously active plane
        doc.ActivePlane = saveactiveplane
        saveactiveplane.Activate()


        ' Return the created work coordinate
        CreateWorkCoordinate = NewWorkCoordinate

    End Function

    ''' <summary>
    ''' Copies the unsuppressed operations of one work coordinate onto another. Operations are
    ''' matched by name.
    ''' </summary>
    Private Sub CopyOperationToWorkCoordinate(ByVal CurrentWorkCoordinate As Esprit.WorkCoordinate, ByVal DestinationWorkCoordinate As Esprit.WorkCoordinate)
        ' Just return if there are no operations

        If Connect.AddInApp.espApplication.Document.Operations.Count = 0 Then
            Return
        End If

        ' Add a new and unique selection set  name 

        Dim WorkSet As Esprit.SelectionSet = AddUniqueSelectionSet("CopyOperationToWorkCoordinate")

        ' Loop inside each operation to find matching work coordinate with same name.

        Dim TotalOpCount As Integer
        Dim currChoice As Esprit.Operation
        Dim opGraphics As Esprit.GraphicObject

        For Each opGraphics In Connect.AddInApp.espApplication.Document.GraphicsCollection

            If opGraphics.GraphicObjectType = EspritConstants.espGraphicObjectType.espOperation Then
                currChoice = CType(opGraphics, Esprit.Operation)
                If (currChoice.WorkCoordinate.Name = CurrentWorkCoordinate.Name) AndAlso (currChoice.Suppress = False) Then
                    WorkSet.Add(opGraphics)

                End If

            End If

        Next opGraphics

        ' The count is taken before copies are added. Entries past it are the copies, so only
        ' those are rebuilt below.
        TotalOpCount = WorkSet.Count


        ' Add selected new work coordinate to the selection set

        WorkSet.AddCopiesToSelectionSet = True


        ' Must reset the work coordinates of the operations in the set to the 
        ' work coordinate just added in order to rebuild (if required) the operations translated data
        ' Condition is added to check if we actually have any operations to copy the work coordinate?

        If WorkSet.Count > 0 Then
            ' Runs only when there is something to copy. Copies are appended because
            ' AddCopiesToSelectionSet is on.
            WorkSet.WorkCoordinate(DestinationWorkCoordinate, 1)
        End If

        ' The rebuild must take place in different loop since START and STOP operation can be suppressed/unsupressed
        ' To rebuild the start stop, we must insure that both the START and STOP have the same work coordinate


        Dim CurrentOperation As Esprit.Operation
        ' Empty when nothing matched, since TotalOpCount then equals the set count. Entries that
        ' fail to load are skipped.
        For OpNumber = TotalOpCount + 1 To WorkSet.Count

            CurrentOperation = Nothing
            Try
                CurrentOperation = WorkSet(OpNumber)
            Catch ex As System.Exception
            End Try
            If CurrentOperation Is Nothing Then
                Continue For
            Else
                If CurrentOperation.Rebuildable() Then
                    CurrentOperation.Rebuild()
                End If
            End If

        Next OpNumber

    End Sub


    ''' <summary>
    ''' Checks that both fields are present and numeric, with at least one side. Decimals and
    ''' negative angles pass.
    ''' </summary>
    Private Function IsOptionsDataValid() As Boolean
        If String.IsNullOrWhiteSpace(Numberofsides.Text) OrElse _
        String.IsNullOrWhiteSpace(anglebetweensides.Text) Then
            Return False
        End If
        ' data must be numeric
        If Not (IsNumeric(Numberofsides.Text) AndAlso IsNumeric(anglebetweensides.Text)) Then
            Return False
        End If
        ' The tree starts at the first side.
        If CType(Numberofsides.Text, Integer) < 1 Then
            Return False
        End If

        Return True
    End Function

    'this subroutine will create all of the subodinate nodes under the top level node
    'Tag of top level node will contain number of side nodes
    'Tag of side level node will contain number of part nodes

    Public Sub ReloadOptions(ByVal OptionType As UpdateType)

        Select Case OptionType

            ' Selecting the first side raises AfterSelect, which shows the side groups. Runs only
            ' after IsOptionsDataValid has checked that there is a side.
            Case UpdateType.All
                ' Adds new side nodes based on the number of sides and modifies them to contain a default number of part nodes
                AddSideNodes()
                ' Set current node on first element of tree
                TombstoneTreeView.SelectedNode = TombstoneTreeView.Nodes(0)
            ' Runs only after UpdateSelectedSide has checked that the count is a nonzero integer.
            Case UpdateType.SelectSide
                ' Adds new part nodes to selected side node
                AddPartNodesToSideNode()
        End Select

        EnableOptions()

    End Sub

    Private Sub EnableOptions()

        ' If number of total sides is greater than 0, then enable all the other items.
        If TombstoneTreeView.Nodes.Count > 0 Then
            UpdateAllValues.Enabled = True
            CreateParts.Enabled = True
            ResetTombstone.Enabled = True

            TombstoneTreeView.ExpandAll()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the side nodes only. Part nodes are added per side through AddPartNodesToSideNode.
    ''' </summary>
    Public Sub AddSideNodes()
        'Label for each side
        Dim ParameterData As String
        'set angle to zero
        Dim AngleCumulative As Double = 0.0
        Dim SideCount As Integer
        Dim BetweenSidesAngle As Double


        IsOptionsDataValid()
        'Update Reset Tombstone button
        ResetTombstone.Enabled = True

        'set values according to text boxes in main screen
        SideCount = CType(Numberofsides.Text, Integer)
        ' IsNumeric accepts decimals, and the Integer conversion rounds to even. Worked example:
        ' "2.5" sides gives 2 and "3.5" gives 4.
        BetweenSidesAngle = CType(anglebetweensides.Text, Double)
        TombstoneTreeView.Nodes.Clear()

        'Labels for each side
        For SideIndex = 1 To SideCount


            ' LoadTreeFromXML reads the angle back from this label, so the text must keep ending
            ' with the angle. Worked example: 4 sides at 90 gives Side 1 Degrees 0 through Side 4
            ' Degrees 270.
            ParameterData = SafeFormat(My.Resources.TreeNodeNameSideAngle, "Side {0} Degrees {1}", SideIndex, AngleCumulative)
            Dim SideNode As TreeNode = New TreeNode(ParameterData, 0, 0)
            TombstoneTreeView.Nodes.Add(SideNode)
            SideNode.Tag = NumberOfParts.Text

            AngleCumulative = AngleCumulative + BetweenSidesAngle


        Next
        ' cumulative angle = incremental angle between sides i.e the angle between sides

        TombstoneTreeView.Visible = True


    End Sub

    ''' <summary>
    ''' Replaces every part node of the selected side, which discards earlier per-part edits. Each
    ''' part gets the current field values.
    ''' </summary>
    Public Sub AddPartNodesToSideNode()

        If TombstoneTreeView.SelectedNode Is Nothing Then
            Exit Sub
        End If

        Dim Number As Integer
        Number = CType(NumberOfParts.Text, Integer)
        Dim SideNode As TreeNode = TombstoneTreeView.SelectedNode
        SideNode.Nodes.Clear()
        ' The side's Tag holds the full count as an Integer here and as a String from
        ' AddSideNodes. Readers convert either form.
        TombstoneTreeView.SelectedNode.Tag = CType(NumberOfParts.Text, Integer)

        'First side holds one part less
        If SideNode.Index = 0 Then
            ' Worked example: 4 parts gives side 1 three part nodes while its Tag stays 4. A count
            ' of 1 gives side 1 no parts.
            Number = CType(NumberOfParts.Text, Integer) - 1
        Else
            Number = CType(NumberOfParts.Text, Integer)
        End If
        'Labels for each part
        Dim ParameterData As String

        For PartIndex = 1 To Number

            ParameterData = SafeFormat(My.Resources.TreeNodeNamePartNumber, "part #{0}", PartIndex)
            Dim PartNode As TreeNode = New TreeNode(ParameterData, 1, 1)
            SideNode.Nodes.Add(PartNode)

            'Add Value Nodes

            'SubNodes for the Shift Values (X,Y,Z) and work coordinate numbers
            For NodeIndex = 0 To 4
                ' The five value nodes are, in order, X, Y and Z shift, standard number and
                ' additional number. Every reader indexes them by this position.
                Dim ValueNode As TreeNode = New TreeNode("0", 2, 2)
                SideNode.Nodes(PartIndex - 1).Nodes.Add(ValueNode)
            Next

            SideNode.Nodes(PartIndex - 1).Nodes(0).Text = Xshift.Text
            SideNode.Nodes(PartIndex - 1).Nodes(1).Text = Yshift.Text
            SideNode.Nodes(PartIndex - 1).Nodes(2).Text = ZShift.Text
            SideNode.Nodes(PartIndex - 1).Nodes(3).Text = StandardWC.Text
            SideNode.Nodes(PartIndex - 1).Nodes(4).Text = AdditionalWC.Text

        Next

    End Sub

    'subroutine creates a new selection set when called.
    'subroutine checks all exisiting selection sets and uses the highest number in that set to give a new unique name
    Public Function AddUniqueSelectionSet(ByVal BaseName As String) As Esprit.SelectionSet
        'counters
        Dim LengthBase As Integer
        Dim LengthSelSetName As Integer
        Dim NumberStartIndex As Integer
        Dim HighestNumberUsed As Integer = 0
        Dim LocalSelectionSet As Esprit.SelectionSet
        Dim TempSelectionSet As Esprit.SelectionSet
        Dim Doc As Esprit.Document = Connect.AddInApp.espApplication.Document

        ' Loop over all selection sets that already exist
        For Each TempSelectionSet In Doc.SelectionSets


            ' A set named exactly BaseName is skipped. A name that starts with BaseName but ends
            ' in non-digits makes the Integer conversion throw.
            LengthSelSetName = Len(TempSelectionSet.Name)
            LengthBase = Len(BaseName)


            ' If the base string is at the start of the selection set name
            If InStr(1, TempSelectionSet.Name, BaseName) = 1 Then
                ' If the length of selection set name is greater...
                If LengthSelSetName > LengthBase Then
                    ' Get the value at the end of the string (should be there since the base name is the start)
                    NumberStartIndex = CType(Mid(TempSelectionSet.Name, LengthBase + 1, LengthSelSetName - LengthBase), Integer)


                    ' Update the highest number
                    If NumberStartIndex > HighestNumberUsed Then
                        ' Worked example: with CopyOperationToWorkCoordinate1 and
                        ' CopyOperationToWorkCoordinate3 present, the highest is 3 and the new set
                        ' gets 4.
                        HighestNumberUsed = NumberStartIndex
                    End If
                End If
            End If
        Next

        ' Add one to the highest number
        BaseName = BaseName & Trim(Str(HighestNumberUsed + 1))

        ' Add the selection set
        LocalSelectionSet = Doc.SelectionSets.Add(BaseName)
        AddUniqueSelectionSet = LocalSelectionSet
    End Function

    Private Sub SaveXMLButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveXMLButton.Click
        If DesignMode Then
            Return
        End If

        Dim SaveXmlFileDialog As New SaveFileDialog

        With SaveXmlFileDialog
            .AddExtension = True
            .FileName = String.Empty
            .Filter = My.Resources.FileDialogXMLFilesFilter & " (*.xml)|*.xml"
            .ShowHelp = False
            .Title = My.Resources.FileSaveDialogTitleSaveXMLFile
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                TreeViewDataAccess.SaveTreeViewData(TombstoneTreeView, .FileName)
            End If
        End With
        SaveXmlFileDialog.Dispose()
    End Sub

    Private Sub OpenXMLButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenXMLButton.Click
        If DesignMode Then
            Return
        End If

        Dim OpenXmlFileDialog As New OpenFileDialog
        With OpenXmlFileDialog
            .CheckFileExists = True
            .Filter = My.Resources.FileDialogXMLFilesFilter & " (*.xml)|*.xml"
            .DefaultExt = ".xml"
            .Multiselect = False
            .ShowHelp = False
            .Title = My.Resources.FileOpenDialogTitleSelectXMLFileToOpen
            If (.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                If (File.Exists(.FileName)) Then
                    LoadTreeFromXML(.FileName)
                End If
            End If
        End With
        OpenXmlFileDialog.Dispose()
        OpenXmlFileDialog = Nothing
    End Sub

    Private Sub LoadFixtureTreeFromXML(ByRef TreeView As TreeView, ByVal FileName As String)
        If File.Exists(FileName) Then
            TreeView.Nodes.Clear()
            TreeViewDataAccess.LoadTreeViewData(TreeView, FileName)
            TreeView.Visible = True
        End If
    End Sub

    Private Sub LoadTreeFromXML(ByVal FileName As String)
        If File.Exists(FileName) Then
            TombstoneTreeView.Nodes.Clear()
            TreeViewDataAccess.LoadTreeViewData(TombstoneTreeView, FileName)
            TombstoneTreeView.Visible = True

            Numberofsides.Text = CType(TombstoneTreeView.Nodes.Count, String)
            If TombstoneTreeView.Nodes.Count > 1 Then
                Dim AngleBetween As String = TombstoneTreeView.Nodes(1).Text
                ' Takes the text after the last "s" in the second side label. Worked example:
                ' "Side 2 Degrees 90" gives " 90". With a single side the angle box keeps its
                ' value.
                Dim LocationOfDegreeNum As Integer = InStrRev(AngleBetween, "s")
                anglebetweensides.Text = Strings.Right(AngleBetween, Len(AngleBetween) - LocationOfDegreeNum)
                For index = 0 To TombstoneTreeView.Nodes.Count - 1
                    ' Tags become the part count AddPartNodesToSideNode stored; the first side
                    ' holds one part node less.
                    TombstoneTreeView.Nodes(index).Tag = TombstoneTreeView.Nodes(index).Nodes.Count + If(index = 0, 1, 0)
                Next
            End If
            ResetTombstone.Enabled = True
            CreateParts.Enabled = True
            EnableOptions()
        End If
    End Sub

    ' undo the tombstone if it exists
    Private Sub UndoToolStripButton_OnClick(ByVal sender As Object, ByVal e As EventArgs) Handles UndoToolStripButton.Click
        If DesignMode Then
            Return
        End If
        cTombstoneUtilities.UndoTombstoneCreation()
        PopulateFixtureTree()
    End Sub

    Private Sub DeleteNodeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        TombstoneTreeView.SelectedNode.Remove()
    End Sub


    Private Sub Numberofsides_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles Numberofsides.Validated
        If DesignMode Then
            Return
        End If
        If (Numberofsides.Text = "1") Then
            anglebetweensides.Text = "0"
            anglebetweensides.Enabled = False
        Else
            anglebetweensides.Enabled = True
            If Not (String.IsNullOrWhiteSpace(Numberofsides.Text)) Then
                ' Val returns 0 for text that does not start with a number, so such text also
                ' returns here.
                If (Val(Numberofsides.Text) = 0) Then
                    Return
                End If
                ' CInt rounds to even. Worked example: 4 sides gives 90, 7 sides gives 51, and 16
                ' sides gives 22.
                Dim AngleSides As Integer = CInt(360 / Val(Numberofsides.Text))
                anglebetweensides.Text = AngleSides.ToString()
            End If
        End If
    End Sub

    Private Sub UpdateDefinition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateDefinition.Click
        If DesignMode Then
            Return
        End If
        ' If not all fields needed for updates are filled then return from function
        If Not IsOptionsDataValid() Then
            Return
        End If

        ReloadOptions(UpdateType.All)
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ContextMenuStrip1.Opening
        If DesignMode Then
            Return
        End If
        Dim CurrentNode As TreeNode = TombstoneTreeView.SelectedNode

        If CurrentNode Is Nothing Then
            Return
        End If

        Try
            If CurrentNode.Parent Is Nothing Then
                ' The last remaining side cannot be deleted.
                If TombstoneTreeView.Nodes.Count = 1 Then
                    e.Cancel = True
                    Return
                Else
                    ContextMenuStrip1.Items(0).Text = My.Resources.ContextMenuDeleteSelectedSide
                    Return
                End If
            Else ' If CurrentNode.Parent - Not Nothing
                If CurrentNode.Parent.Parent Is Nothing Then
                    ContextMenuStrip1.Items(0).Text = My.Resources.ContextMenuDeleteSelectedPart
                    Return
                End If
            End If
            ' Value nodes get no menu.
            e.Cancel = True
        Catch ex As Exception
        End Try

    End Sub

    Private Sub DeleteSelection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteSelection.Click
        If DesignMode Then
            Return
        End If
        Dim CurrentNode As TreeNode = TombstoneTreeView.SelectedNode

        If CurrentNode Is Nothing Then
            Return
        End If

        Try
            If CurrentNode.Parent Is Nothing Then 'if first level
                CurrentNode.Remove()
            ElseIf CurrentNode.Parent.Parent Is Nothing Then 'if second level
                ' Tag is the side's part count and can be a String or an Integer; CInt accepts
                ' both.
                CurrentNode.Parent.Tag = CInt(CurrentNode.Parent.Tag) - 1
                CurrentNode.Remove()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ResetTombstone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetTombstone.Click
        If DesignMode Then
            Return
        End If
        ResetSettings()
    End Sub

    ''' <summary>
    ''' The first node with the given name decides the result. An absent name gives False.
    ''' </summary>
    Private Function IsFixtureEnabled(ByVal Name As String) As Boolean
        For FixtureIndex = 0 To FixtureTree.Nodes.Count - 1
            If (FixtureTree.Nodes(FixtureIndex).Text = Name) Then
                If (FixtureTree.Nodes(FixtureIndex).Checked = True) Then
                    Return (True)
                Else
                    Return (False)
                End If
            End If
        Next
        Return (False)
    End Function

    ''' <summary>
    ''' Lists only unsuppressed STL stock fixture solids. A solid that fails to load is skipped.
    ''' </summary>
    Private Sub PopulateFixtureTree()

        Dim simulation As Esprit.Simulation = Connect.AddInApp.espApplication.Document.Simulation
        Dim OldFixtureTree As New TreeView
        If File.Exists(tmpTombFixtureFile) Then
            LoadFixtureTreeFromXML(OldFixtureTree, tmpTombFixtureFile)
        End If

        FixtureTree.Nodes.Clear()
        Dim SimulationSolid As Esprit.SimulationSolid
        Dim FixtureNode As TreeNode
        For index = 1 To simulation.Count
            Try
                SimulationSolid = simulation(index)
                If (Not SimulationSolid.Suppress) AndAlso (SimulationSolid.Type = EspritConstants.espSimSolidType.espSimSolidSTLStockFixture) Then
                    FixtureNode = New TreeNode(SimulationSolid.Name, 3, 3)
                    FixtureNode.Checked = False
                    ' The first saved node with the same name decides the check state. New
                    ' fixtures start unchecked.
                    For OldIndex = 0 To OldFixtureTree.Nodes.Count - 1
                        If (OldFixtureTree.Nodes(OldIndex).Text = FixtureNode.Text) Then
                            FixtureNode.Checked = OldFixtureTree.Nodes(OldIndex).Checked
                            Exit For
                        End If
                    Next
                    FixtureTree.Nodes.Add(FixtureNode)
                End If
            Catch ex As System.Exception
            End Try
        Next

    End Sub

    Private Sub CheckAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckAllToolStripMenuItem.Click
        If DesignMode Then
            Return
        End If
        For Each StockNode As TreeNode In FixtureTree.Nodes
            StockNode.Checked = True
        Next
    End Sub

    Private Sub UncheckAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UncheckAllToolStripMenuItem.Click
        If DesignMode Then
            Return
        End If
        For Each StockNode As TreeNode In FixtureTree.Nodes
            StockNode.Checked = False
        Next
    End Sub

End Class
