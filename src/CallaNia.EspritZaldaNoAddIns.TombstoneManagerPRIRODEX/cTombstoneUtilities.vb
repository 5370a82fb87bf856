' Undoes the last tombstone creation by removing, in turn, the layers, planes and work coordinates
' kept in shared lists. Each item is removed from the active document by name, and failures are
' ignored. The lists are then replaced with empty ones, so a repeated undo removes nothing. A list
' still Nothing is skipped.
Imports Esprit
Public Class cTombstoneUtilities
    Friend Shared MostRecentlyAddedLayers As System.Collections.Generic.List(Of Esprit.Layer)
    Friend Shared MostRecentlyAddedPlanes As System.Collections.Generic.List(Of Esprit.Plane)
    Friend Shared MostRecentlyAddedWorkCoordinates As System.Collections.Generic.List(Of Esprit.WorkCoordinate)

    Private Shared Sub ClearCollections()
        ' Empty lists rather than Nothing, so a later undo passes the checks but loops over
        ' nothing.
        MostRecentlyAddedLayers = New System.Collections.Generic.List(Of Esprit.Layer)
        MostRecentlyAddedPlanes = New System.Collections.Generic.List(Of Esprit.Plane)
        MostRecentlyAddedWorkCoordinates = New System.Collections.Generic.List(Of Esprit.WorkCoordinate)

    End Sub


    ''' <summary>Try to delete whatever has been added by previous tombstone generation.</summary>
    ''' <remarks></remarks>
    Friend Shared Sub UndoTombstoneCreation()
        'first delete the layers and/or planes and/or workcoordinatesystems
        If MostRecentlyAddedLayers IsNot Nothing Then
            ' This needs Connect.AddInApp and an open document; the Undo command is enabled only
            ' while a document is open.
            Dim mLayers As Esprit.Layers = Connect.AddInApp.espApplication.Document.Layers

            Dim eLayer As Esprit.Layer
            For Each eLayer In MostRecentlyAddedLayers
                Try
                    ' An item the user already deleted makes this throw; it is passed over, and
                    ' the loop goes on.
                    mLayers.Remove(eLayer.Name)
                Catch ex As Exception
                    'layer may have been deleted by user
                End Try
            Next
        End If

        If MostRecentlyAddedPlanes IsNot Nothing Then
            Dim mPlanes As Esprit.Planes = Connect.AddInApp.espApplication.Document.Planes

            Dim ePlane As Esprit.Plane
            For Each ePlane In MostRecentlyAddedPlanes
                Try
                    mPlanes.Remove(ePlane.Name)
                Catch ex As Exception
                    'plane may have been deleted by user
                End Try
            Next
        End If

        If MostRecentlyAddedWorkCoordinates IsNot Nothing Then
            Dim mWorkCoordinates As Esprit.WorkCoordinates = Connect.AddInApp.espApplication.Document.WorkCoordinates

            Dim eWorkCoordinate As Esprit.WorkCoordinate
            For Each eWorkCoordinate In MostRecentlyAddedWorkCoordinates
                Try
                    mWorkCoordinates.Remove(eWorkCoordinate.Name)
                Catch ex As Exception
                    'work coordinate may have been deleted by user
                End Try
            Next
        End If

        ' This runs even when removals failed, so items that could not be removed are forgotten,
        ' not retried.
        ClearCollections()
    End Sub

End Class
