Imports MS.VB.Utils.MathUtilities
Imports MS.VB.Utils.MathUtilities.CommonMath
Imports EspritProp = EspritProperties
Imports EspritConst = EspritConstants
''' <summary>
''' This module consists of Feature Ptop utilities
''' </summary>
''' <remarks></remarks>
Public Module FeaturePTopUtilities
    ''' <summary>
    ''' Adds a point to the FeaturePtops collection
    ''' </summary>
    ''' <param name="espDoc">current ESPRIT document</param>
    ''' <param name="point">point to be added to the FeaturePtops collection</param>
    ''' <remarks></remarks>
    Public Sub Add(ByRef espDoc As Esprit.Document, ByRef point As Esprit.Point)

        ' The created FeaturePtop is not passed back, so a caller that needs it must find it in
        ' espDoc.FeaturePtops.
        Dim espFeaturePtop As Esprit.FeaturePtop
        espFeaturePtop = espDoc.FeaturePtops.Add(point)

    End Sub
    ''' <summary>
    ''' Adds a point to the FeaturePtops collection
    ''' </summary>
    ''' <param name="espDoc">current ESPRIT document</param>
    ''' <param name="ComPoint">point to be added to the FeaturePtops collection</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal espDoc As Esprit.Document, ByVal ComPoint As EspritGeometry.ComPoint)

        Dim espFeaturePtop As Esprit.FeaturePtop
        Dim espPoint As Esprit.Point

        ' FeaturePtops.Add takes a document Point, so the ComPoint coordinates are turned into one
        ' first.
        espPoint = espDoc.GetPoint(ComPoint.X, ComPoint.Y, ComPoint.Z)
        espFeaturePtop = espDoc.FeaturePtops.Add(espPoint)
    End Sub
    ''' <summary>
    ''' Sets the FeaturePtop's default color
    ''' </summary>
    ''' <param name="espApp"></param>
    ''' <param name="PTop"></param>
    ''' <remarks></remarks>
    Public Sub SetDefaultColor(ByRef espApp As Esprit.Application, ByRef PTop As Esprit.FeaturePtop)

        Try
            ' Uses the color configured for FeaturePtops, so a ptop made here matches one drawn
            ' interactively.
            PTop.Color = espApp.Configuration.ConfigurationFeaturePtops.Color
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Determines whether the Ptop is lying on a plane
    ''' </summary>
    ''' <param name="PTop">slected ptop</param>
    ''' <returns>true if Ptop is flat otherwise false</returns>
    ''' <remarks></remarks>
    Public Function IsPlane(ByRef PTop As Esprit.FeaturePtop) As Boolean

        Dim i As Integer
        IsPlane = False

        Dim TempPoint As Esprit.Point

        ' Temp variables
        Dim PointToCenter(2) As Double
        Dim NormalVector(2) As Double
        Dim Value As Double
        Dim FirstValue As Double
        Dim IsFlat As Boolean
        Dim Plane As Esprit.Plane

        Value = 0.0
        FirstValue = 0.0
        IsFlat = False

        Try

            ' Each point's distance from the plane origin along the W axis is compared with the
            ' first point's distance. Equal distances mean the points lie on a plane parallel to
            ' this one, not necessarily on it. For example, with origin (0,0,0) and W (0,0,1),
            ' points (1,2,5) and (3,4,5) both give 5, so the ptop is flat.
            Plane = PTop.Plane

            '   Check all points if they are lying on the same plane
            For i = 1 To PTop.Count
                TempPoint = PTop.Item(i)

                '   Fill variables
                PointToCenter(0) = TempPoint.X - Plane.X
                PointToCenter(1) = TempPoint.Y - Plane.Y
                PointToCenter(2) = TempPoint.Z - Plane.Z

                NormalVector(0) = Plane.Wx
                NormalVector(1) = Plane.Wy
                NormalVector(2) = Plane.Wz

                '   Dot product
                Value = GetDotProduct(PointToCenter, NormalVector)

                '   Save and compare first value (tolerance included)
                If i = 1 Then FirstValue = Value
                ' Comparing with the first value instead of the previous one stops small
                ' differences within tolerance from adding up along the points.
                If Not IsEqual(FirstValue, Value) Then Exit For

                '   Return true if all values are equal (equal cause flat)
                If i = PTop.Count Then IsFlat = True
            Next i

            Return IsFlat
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Determines whether the Ptop is lying on a circle
    ''' </summary>
    ''' <param name="PTop"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsWrap(ByRef PTop As Esprit.FeaturePtop) As Boolean

        Dim i As Integer
        Dim Point As Esprit.Point
        Dim VectorLength As Double
        Dim Vector(2) As Double
        Dim FirstVectorLength As Double
        Dim IsCircular As Boolean

        VectorLength = 0.0
        FirstVectorLength = 0.0
        IsCircular = False

        Try
            ' This tests distance from the world origin, not from the ptop's own center. For
            ' example, (3,4,0) and (0,0,5) both have length 5, so they count as equal. An empty
            ' ptop returns False.
            For i = 1 To PTop.Count
                Point = PTop.Item(i)

                Vector(0) = Point.X
                Vector(1) = Point.Y
                Vector(2) = Point.Z

                VectorLength = GetVectorLength(Vector)

                If i = 1 Then FirstVectorLength = VectorLength

                If Not IsEqual(FirstVectorLength, VectorLength) Then
                    Exit For
                End If

                If i = PTop.Count Then
                    IsCircular = True
                End If
            Next i

            Return IsCircular
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Copy a Ptop
    ''' </summary>
    ''' <param name="espDoc">current ESPRIT document</param>
    ''' <param name="orgPTop">Ptop, which should be copied</param>
    ''' <param name="X">translate value in x direction</param>
    ''' <param name="Y">translate value in y direction</param>
    ''' <param name="Z">translate value in z direction</param>
    ''' <param name="CopiedPTop">The copied Ptop</param>
    ''' <remarks></remarks>
    Public Sub Copy(ByRef espDoc As Esprit.Document, ByVal orgPTop As Esprit.FeaturePtop, _
                         ByVal X As Double, ByVal Y As Double, ByVal Z As Double, _
                         ByRef CopiedPTop As Esprit.FeaturePtop)
        Dim i As Integer
        Dim Result As String
        Dim selSet As Esprit.SelectionSet
        Dim selSets As Esprit.SelectionSets
        Dim espPtop As Esprit.FeaturePtop

        Try
            '***************************************************************
            ' get the last Ptop from the copied selection set
            '***************************************************************
            CopiedPTop = Nothing
            ' The temporary set is named with the current time so it does not reuse an existing
            ' set name.
            selSets = espDoc.SelectionSets
            selSet = selSets.Add("temp_" & Now.ToString("yyyyMMddHHmmss"))

            ' With copies added to the set, the translated copy joins the set next to the
            ' original, and the loop below can pick it out.
            selSet.AddCopiesToSelectionSet = True
            ' Clears the set so that only the original and its copy are searched.
            selSet.RemoveAll()

            selSet.Add(orgPTop)
            selSet.Translate(X, Y, Z, 1)

            ' Searches from the end for the first item whose key differs from the original's,
            ' which is taken as the copy.
            For i = selSet.Count To 1 Step -1
                espPtop = selSet.Item(i)
                Result = espPtop.Key

                If Result <> orgPTop.Key Then
                    CopiedPTop = selSet.Item(i)
                    ' The time suffix keeps the copy's name apart from the original's.
                    CopiedPTop.Name = CopiedPTop.Name & "_" & Now.ToString("yyyyMMddHHmmss")
                    Exit For
                End If
            Next

            ' Any error is swallowed. CopiedPTop stays Nothing unless a copy was found, so callers
            ' must test it.
            selSet.RemoveAll()
            selSets.Remove(selSet.Name)
        Catch

        End Try
    End Sub
    Public Function GetIndexByPoint(ByRef Ptop As Esprit.FeaturePtop, ByRef point As Esprit.Point) As Integer

        '============================================================================================
        '   Get fixed Point by Point (coordination) 
        '============================================================================================
        '   ByVal PTOP
        '   ByVal Point         => the point to find in the Ptop collection
        '   Return value        => index of the point in Ptop collection
        '============================================================================================
        Dim TempPoint As Esprit.Point
        Dim i As Integer
        ' Returns the 1-based index of the first point whose coordinates all match within
        ' tolerance, or -1 when none match.
        Dim Index As Integer = -1

        For i = 1 To Ptop.Count
            TempPoint = Ptop.Item(i)
            If IsEqual(TempPoint.X, point.X) AndAlso _
                IsEqual(TempPoint.Y, point.Y) AndAlso _
                IsEqual(TempPoint.Z, point.Z) Then

                Index = i
                Exit For
            End If
        Next

        Return Index
    End Function
    Public Function FindCustomProperty(Ptop As Esprit.FeaturePtop, Name As String, Optional Folder As String = Nothing) As Boolean
        Dim props As EspritProp.CustomProperties = Ptop.CustomProperties
        Dim folderProps As EspritProp.CustomProperties = Nothing
        Dim CustomProperty As EspritProp.CustomProperty = Nothing

        ' A blank or whitespace folder means the property is looked up at the top level.
        If String.IsNullOrWhiteSpace(Folder) Then
            Try
                ' A missing name or folder is caught and reported as not found instead of raising
                ' an error.
                CustomProperty = props(Name)
            Catch ex As Exception

            End Try
        Else
            Try
                folderProps = props(Folder)
                CustomProperty = folderProps(Name)
            Catch ex As Exception

            End Try
        End If

        Return Not (CustomProperty Is Nothing)
    End Function
    Public Function GetCustomProperty(Ptop As Esprit.FeaturePtop, Name As String, Optional Folder As String = Nothing) As String
        Dim props As EspritProp.CustomProperties = Ptop.CustomProperties
        Dim folderProps As EspritProp.CustomProperties = Nothing
        Dim CustomProperty As EspritProp.CustomProperty = Nothing

        If String.IsNullOrWhiteSpace(Folder) Then
            Try
                CustomProperty = props(Name)
            Catch ex As Exception

            End Try
        Else
            Try
                folderProps = props(Folder)
                CustomProperty = folderProps(Name)
            Catch ex As Exception

            End Try
        End If

        ' A missing property and a property with an empty value both return String.Empty.
        Return If(CustomProperty Is Nothing, String.Empty, CStr(CustomProperty.Value))
    End Function
    Public Sub SetCustomProperty(Ptop As Esprit.FeaturePtop, Name As String, Value As String, Optional Folder As String = Nothing)
        Dim props As EspritProp.CustomProperties = Ptop.CustomProperties
        Dim folderProps As EspritProp.CustomProperties = Nothing
        Dim CustomProperty As EspritProp.CustomProperty = Nothing

        If Not String.IsNullOrWhiteSpace(Folder) Then
            Try
                ' A missing folder is caught here and created below, so the property always ends
                ' up inside the named folder.
                folderProps = props(Folder)
            Catch ex As Exception

            End Try
            If folderProps Is Nothing Then
                folderProps = props.Add(Folder, Folder, EspritConst.espPropertyType.espFolder)
            End If
            props = folderProps
        End If

        Try
            CustomProperty = props(Name)
        Catch ex As Exception

        End Try
        If CustomProperty Is Nothing Then
            ' New properties are created as string type. An existing property keeps its type and
            ' only gets the new value.
            CustomProperty = props.Add(Name, Name, EspritConst.espPropertyType.espString)
        End If
        CustomProperty.Value = Value
    End Sub
End Module
