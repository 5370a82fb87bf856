Imports MathUtil = MS.VB.Utils.MathUtilities.CommonMath

''' <summary>
''' This module consists of Group utilities
''' </summary>
''' <remarks></remarks>
Public Module GroupUtilities
    ''' <summary>
    ''' Adds a Geometric object (Ptop, ComFeature etc.) to the Group collection and refresh the document window
    ''' </summary>
    ''' <param name="Document">Current ESPRIT document</param>
    ''' <param name="GraphicObject">Object we want to add to the View</param>
    ''' <param name="IsReset">Directs if the old objects will be deleted or not</param>
    ''' <remarks></remarks>
    Public Sub Add(Document As Esprit.Document, GraphicObject As Object, _
                   IsReset As Boolean)

        Try
            Dim GroupObj As Esprit.IGroup = Document.Group
            ' Without IsReset, the object is added to what is already highlighted.
            If IsReset Then GroupObj.Clear()
            GroupObj.Add(GraphicObject)
            ' The refresh makes the changed group visible at once.
            Document.Refresh()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Clears the Group object and refresh the document window
    ''' </summary>
    ''' <param name="Document">Current ESPRIT document</param>
    ''' <remarks></remarks>
    Public Sub Clear(ByRef Document As Esprit.Document)
        Try
            Dim GroupObj As Esprit.IGroup = Document.Group
            ' Empties the highlighted group and refreshes so the view no longer shows it.
            GroupObj.Clear()
            Document.Refresh()
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Module
