Partial Public Class TombstoneForm

    ''' <summary>
    ''' Places a copy of every checked fixture solid on each plane of the last creation run, so the
    ''' simulation shows the fixtures at the tombstone's sides and parts.
    ''' </summary>
    Private Sub CreateTombstoneSimulationStocks()
        Dim simulation As Esprit.Simulation = Connect.AddInApp.espApplication.Document.Simulation
        ' The copies are added behind the solids read here, so they are not copied again.
        Dim solidCount As Integer = simulation.Count
        For index = 1 To solidCount
            Dim fixture As Esprit.SimulationSolid = simulation(index)
            If (Not fixture.Suppress) AndAlso (fixture.Type = EspritConstants.espSimSolidType.espSimSolidSTLStockFixture) AndAlso IsFixtureEnabled(fixture.Name) Then
                For Each plane As Esprit.Plane In cTombstoneUtilities.MostRecentlyAddedPlanes
                    simulation.Add(fixture, GetESPPLANEfromPlane(plane)).Name = fixture.Name & " (" & plane.Name & ")"
                Next
            End If
        Next
    End Sub

End Class
