Imports MathUtil = MS.VB.Utils.MathUtilities.CommonMath
Imports EspGeobase = EspritGeometryBase
Imports EspFeature = EspritFeatures 'needed to distin gradient feature <--> feature of geometry
Imports System.Math
Imports EspGeoRoutines = EspritGeometryRoutines
Imports EspritSolids

Imports MS.VB.Utils.MathUtilities
Imports MS.VB.Utils.MathUtilities.CommonMath

''' <summary>
''' This module consists of geometry utilities
''' </summary>
Public Module GeometryUtilities

    ''' <summary>
    ''' Changes direction of an Esprit ComFeature Object by reversing it
    ''' </summary>
    ''' <param name="ComFeature">esprit ComFeature</param>
    ''' <param name="Direction">Direction of ComFeature</param>
    ''' <remarks></remarks>
    Public Sub ChangeComFeatureDirection(ByRef ComFeature As EspFeature.ComFeature, _
                                         ByVal Direction As EspritConstants.espClockDirection)
        ' Reverse returns a new feature, which replaces the caller's reference through ByRef.
        ' Nothing changes when the direction already matches.
        Dim FeatureTool As New EspFeature.FeatureUtility
        Try
            If Not FeatureTool.Direction(ComFeature) = Direction Then
                ComFeature = FeatureTool.Reverse(ComFeature)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    '''  Gets the extremity points of a geometry bounded object
    ''' </summary>
    ''' <param name="GeoBounded">geometry bounded object</param>
    ''' <returns>array consists of start and end point of GeoBounded</returns>
    ''' <remarks></remarks>
    Public Sub GetExtremityPoints(ByVal GeoBounded As EspritGeometryBase.ComGeoBounded, _
                                    ByRef aPoint() As EspritGeometryBase.IComPoint)

        Try
            ' Any earlier contents are discarded. Index 0 holds the start point and index 1 the
            ' end point.
            ReDim aPoint(1)
            aPoint(0) = GeoBounded.ExtremityPoint(EspGeobase.geoExtremityType.geoExtremityAt1)
            aPoint(1) = GeoBounded.ExtremityPoint(EspGeobase.geoExtremityType.geoExtremityAt2)
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Splits an Esprit ComFeatureElement found by its index from a ComFeature Object
    ''' </summary>
    ''' <param name="ComFeature">esprit ComFeature object</param>
    ''' <param name="Element">Esprit ComFeatureElement object</param>
    ''' <param name="ElementIndex">Index of element in the ComFeature collection</param>
    ''' <param name="aPoint">array of points which split the comfeature</param>
    ''' <remarks></remarks>
    Public Sub SplitElement(ByRef ComFeature As EspritFeatures.ComFeature, _
                            ByVal Element As EspritFeatures.ComFeatureElement, _
                            ByRef ElementIndex As Integer, _
                            ByRef aPoint() As EspritGeometryBase.IComPoint)

        Dim aElement() As EspFeature.ComFeatureElement
        Dim aGeo() As EspGeobase.ComGeoBase
        Dim aRefPoint() As EspGeobase.IComPoint
        Dim Untrimmed As EspFeature.ComFeatureElement = Nothing
        Dim geoUtility As New EspGeoRoutines.GeoUtility
        Dim i As Integer
        Dim k As Integer

        Try
            ' aPoint holds k+1 ordered points, and each consecutive pair bounds one piece, so 3
            ' points give 2 pieces. The points are used in array order.
            k = UBound(aPoint)
            ReDim aElement(k)
            ReDim aGeo(k)
            ReDim aRefPoint(k)

            For i = 0 To k - 1        ' do for every new created element
                If i = 0 Then
                    ' The first piece reuses the element already at ElementIndex. The other pieces
                    ' are clones inserted right after it, so the pieces keep their order along the
                    ' chain.
                    aElement(0) = ComFeature.Item(ElementIndex)
                    ' The first piece is trimmed below, so later pieces come from a copy taken
                    ' before that.
                    Untrimmed = aElement(0).Clone
                Else
                    aElement(i) = Untrimmed.Clone
                    ComFeature.Insert(ElementIndex + i, aElement(i))
                End If


                aGeo(i) = aElement(i).ElementObject
                ' The reference point lies between the two cut points, which tells Keep which part
                ' of the geometry to retain.
                GetReferencePointForTrimming(aGeo(i), aPoint(i), aPoint(i + 1), aRefPoint(i))

                aElement(i).ElementObject = geoUtility.Keep(aGeo(i), aRefPoint(i), _
                                        aPoint(i), aPoint(i), _
                                        aPoint(i + 1), aPoint(i + 1))

            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub GetReferencePointForTrimming(ByVal GeoBase As EspritGeometryBase.ComGeoBase, _
                          ByVal StartPoint As EspritGeometryBase.IComPoint, _
                          ByVal EndPoint As EspritGeometryBase.IComPoint, _
                          ByRef Point As EspritGeometryBase.IComPoint)
        Try
            ' Takes the point halfway along the length between the two points. For example,
            ' lengths 2 and 6 give the point at length 4. Only arcs and segments are handled; for
            ' other types Point keeps whatever value it had.
            Select Case GeoBase.Type
                Case EspGeobase.geoElementType.geoArc
                    Dim Arc As EspritGeometry.ComArc = GeoBase.Clone
                    Point = Arc.PointAlong((Arc.LengthAlong(StartPoint) + Arc.LengthAlong(EndPoint)) / 2.0#)
                Case EspGeobase.geoElementType.geoSegment
                    Dim Segment As EspritGeometry.ComSegment = GeoBase.Clone
                    Point = Segment.PointAlong((Segment.LengthAlong(StartPoint) + Segment.LengthAlong(EndPoint)) / 2.0#)
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Determines whether the point is lying on a ComFeature
    ''' </summary>
    ''' <param name="ComFeature">selected comfeature</param>
    ''' <param name="Point">point to be examined</param>
    ''' <returns>true if the point is lying on the comfeature otherwise false</returns>
    ''' <remarks>this function is interesting particularly when using espUnboundedToBounded geotemp</remarks>
    Public Function IsPointOnComFeature(ByRef ComFeature As EspFeature.ComFeature, _
                                        ByRef Point As EspGeobase.IComPoint) As Boolean

        Dim aElement() As EspFeature.ComFeatureElement = Nothing
        Dim aGeo() As EspGeobase.ComGeoBounded = Nothing
        Dim ResultPoint As EspGeobase.IComPoint = Nothing

        Try
            '   Get all elelments
            Dim i, k As Integer
            ' An empty feature gives a zero-length array and returns False.
            k = ComFeature.Count - 1
            ReDim aElement(k)
            ReDim aGeo(k)

            For i = 0 To k
                '   Get element objects
                aElement(i) = ComFeature.Item(i + 1)
                aGeo(i) = aElement(i).ElementObject

                '   Test if point is on the element
                aGeo(i).IsPointOn(Point, 0.0001, 0.0001, ResultPoint)

                ' Return true if the point is one of the elements
                If Not ResultPoint Is Nothing Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Throw
        End Try

        Return False

    End Function
    ''' <summary>
    ''' Copies a of ComFeatureElements from one comFeature to another on the given indices
    ''' </summary>
    ''' <param name="FromComFeature">comfeature  which is copied</param>
    ''' <param name="ToComFeature">comfeature to which one copies elements of other comfeature</param>
    ''' <param name="StartIndex">start index of the elements</param>
    ''' <param name="EndIndex">end index of the elements</param>
    ''' <remarks></remarks>
    Public Sub CopyComFeatureElements(ByRef FromComFeature As EspFeature.ComFeature, _
                                        ByRef ToComFeature As EspFeature.ComFeature, _
                                        ByVal StartIndex As Integer, ByVal EndIndex As Integer)

        Dim aElement() As EspFeature.ComFeatureElement
        Dim aNewElement() As EspFeature.ComFeatureElement
        Dim i As Integer
        Dim n As Integer

        Try
            ' Get the number of elements
            n = EndIndex - StartIndex
            ' Define arrays
            ReDim aElement(n)
            ReDim aNewElement(n)
            '   Copy all chosen elements to the temporary comfeature
            For i = 0 To n
                aElement(i) = FromComFeature.Item(StartIndex + i)
                aNewElement(i) = aElement(i).Clone
                If Not aNewElement(i) Is Nothing Then ToComFeature.Add(aNewElement(i))
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Copies a comFeature
    ''' </summary>
    ''' <param name="FromComFeature">comfeature which is copied</param>
    ''' <param name="ToComFeature">copied comfeature</param>
    ''' <param name="StartIndex">start index of the elements</param>
    ''' <param name="EndIndex">end index of the elements</param>
    ''' <remarks></remarks>
    Public Sub CopyComFeature(ByRef FromComFeature As EspFeature.ComFeature, _
                                ByRef ToComFeature As EspFeature.ComFeature, _
                                ByVal StartIndex As Integer, ByVal EndIndex As Integer)
        Try
            ' Make copy to have same properties
            '   Create temporary feature object
            Dim TempComFeature As EspFeature.ComFeature
            ' Cloning and then emptying keeps the source feature's properties without its
            ' elements.
            TempComFeature = FromComFeature.Clone
            TempComFeature.RemoveAll()

            ' if feature end < 1 use StartIndex End ComFeature.Count
            If EndIndex < 1 Then
                CopyComFeatureElements(FromComFeature, TempComFeature, StartIndex, FromComFeature.Count)
                If FromComFeature.IsClosed Then
                    CopyComFeatureElements(FromComFeature, TempComFeature, 1, StartIndex - 1)
                End If
                ' if StartIndex <= EndIndex copy elements between
            ElseIf StartIndex <= EndIndex Then
                CopyComFeatureElements(FromComFeature, TempComFeature, StartIndex, EndIndex)
                ' if StartIndex > EndIndex copy elements StartIndex -> Feature count and 1 -> EndIndex
            ElseIf StartIndex > EndIndex Then
                ' The range wraps past the last element, only for closed features. With 5
                ' elements, StartIndex 4 and EndIndex 2, the order is 4,5,1,2. An open feature
                ' gets only 4,5.
                CopyComFeatureElements(FromComFeature, TempComFeature, StartIndex, FromComFeature.Count)
                If FromComFeature.IsClosed Then
                    CopyComFeatureElements(FromComFeature, TempComFeature, 1, EndIndex)
                End If
            End If

            ' copy finally the new elements to the destination comfeature
            ToComFeature = TempComFeature.Clone()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Determines whether a ComFeatureElement lies on a comFeature
    ''' </summary>
    ''' <param name="ComFeature">ComFeature</param>
    ''' <param name="Element">ComFeatureElement to be examined</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsElementOnComFeature(ByRef ComFeature As EspritFeatures.ComFeature, _
                                            ByRef Element As EspritFeatures.ComFeatureElement) As Boolean
        Dim GeoBounded As EspritGeometryBase.ComGeoBounded
        Dim EndPoint1, MiddlePoint, EndPoint2 As EspritGeometryBase.IComPoint

        Try
            Dim Result = False
            ' Only the two ends and the middle snap point are tested. An element that matches the
            ' feature at those three points counts as lying on it, even if it leaves the feature
            ' between them.
            GeoBounded = Element.ElementObject
            EndPoint1 = GeoBounded.ExtremityPoint(EspGeobase.geoExtremityType.geoExtremityAt1)
            MiddlePoint = GeoBounded.SnapPoint(EspGeobase.geoSnapType.geoSnapTypeMiddle)
            EndPoint2 = GeoBounded.ExtremityPoint(EspGeobase.geoExtremityType.geoExtremityAt2)

            If IsPointOnComFeature(ComFeature, EndPoint1) AndAlso _
                IsPointOnComFeature(ComFeature, MiddlePoint) AndAlso _
                IsPointOnComFeature(ComFeature, EndPoint2) Then

                Result = True
            End If

            Return Result
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Gets index of the element by extremity point from a comfeature
    ''' </summary>
    ''' <param name="ComFeature">the comfeature</param>
    ''' <param name="Point">extremity point which is used to be found</param>
    ''' <param name="ExtremityType">values of EspGeobase.geoExtremityType.geoExtremityAt1 or EspGeobase.geoExtremityType.geoExtremityAt2</param>
    ''' <returns>index of element</returns>
    ''' <remarks></remarks>
    Public Function GetElementIndexByPoint(ByVal ComFeature As EspFeature.ComFeature, _
                                            ByRef Point As EspGeobase.IComPoint, _
                                            ByVal ExtremityType As EspGeobase.geoExtremityType) As Integer

        Dim aElement() As EspFeature.ComFeatureElement
        Dim aGeo() As EspGeobase.ComGeoBounded
        Dim aPoint() As EspGeobase.IComPoint
        Dim i As Integer
        Dim ElementIndex = -1
        Dim n As Integer

        Try
            ' Returns the 1-based index of the first element whose chosen end matches Point, or -1
            ' when none matches.
            n = ComFeature.Count - 1
            ReDim aElement(n)
            ReDim aGeo(n)
            ReDim aPoint(n)
            For i = 0 To n
                ' get elements an corresponding geos
                aElement(i) = ComFeature.Item(i + 1)
                aGeo(i) = aElement(i).ElementObject
                aPoint(i) = aGeo(i).ExtremityPoint(ExtremityType)
                ' compare extremity points with the given one
                If aPoint(i).IsSame(Point) Then
                    ElementIndex = i + 1
                    Exit For
                End If
            Next
            Return ElementIndex
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Gets an Element Vector
    ''' </summary>
    ''' <param name="GeoBounded">GeoBounded Geometry</param>
    ''' <param name="aVector">Element Vector</param>
    ''' <remarks></remarks>
    Public Sub GetElementVector(ByRef GeoBounded As EspritGeometryBase.ComGeoBounded, _
                                ByRef aVector() As Double)


        Try
            Dim StartPoint As EspritGeometryBase.IComPoint
            Dim EndPoint As EspritGeometryBase.IComPoint

            ' The vector is the chord from start to end, not a tangent. An arc from (1,0,0) to
            ' (0,1,0) gives (-1,1,0), and an element whose ends coincide gives a zero vector.
            StartPoint = GeoBounded.ExtremityPoint(EspritGeometryBase.geoExtremityType.geoExtremityAt1)
            EndPoint = GeoBounded.ExtremityPoint(EspritGeometryBase.geoExtremityType.geoExtremityAt2)

            Call GetElementVector(StartPoint, EndPoint, aVector)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Gets a vector for 2 points
    ''' </summary>
    ''' <param name="StartPoint">startpoint for the vector</param>
    ''' <param name="EndPoint">endpoint for the vector</param>
    ''' <param name="aVector">resulting vector</param>
    ''' <remarks></remarks>
    Public Sub GetElementVector(ByRef StartPoint As EspritGeometryBase.IComPoint, _
                                ByRef EndPoint As EspritGeometryBase.IComPoint, _
                                ByRef aVector() As Double)
        Try
            ' aVector is not resized, so it must already have at least three slots.
            aVector(0) = EndPoint.X - StartPoint.X
            aVector(1) = EndPoint.Y - StartPoint.Y
            aVector(2) = EndPoint.Z - StartPoint.Z
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Gets the transform matrix
    ''' </summary>
    ''' <param name="Plane">The related ESPRIT plane</param>
    ''' <param name="Matrix">Transform matrix</param>
    ''' <remarks></remarks>
    Public Sub GetTransformMatrix(ByRef Plane As Esprit.Plane, ByRef Matrix(,) As Double)
        With Plane
            ' Matrix must already be at least 4x4. Columns 0 to 2 hold the U, V and W axes, and
            ' row 3 holds minus the dot product of the origin with each axis. A row vector [x y z
            ' 1] times Matrix therefore gives (p - origin) projected on each axis. For example,
            ' with origin (10,0,0) and U (1,0,0), point (12,3,0) gives u = 2. The result is a
            ' rigid transform only when U, V and W are unit length and mutually perpendicular.
            Matrix(0, 0) = .Ux
            Matrix(1, 0) = .Uy
            Matrix(2, 0) = .Uz
            Matrix(3, 0) = (-(.X * .Ux + .Y * .Uy + .Z * .Uz))

            Matrix(0, 1) = .Vx
            Matrix(1, 1) = .Vy
            Matrix(2, 1) = .Vz
            Matrix(3, 1) = (-(.X * .Vx + .Y * .Vy + .Z * .Vz))

            Matrix(0, 2) = .Wx
            Matrix(1, 2) = .Wy
            Matrix(2, 2) = .Wz
            Matrix(3, 2) = (-(.X * .Wx + .Y * .Wy + .Z * .Wz))

            Matrix(0, 3) = 0.0
            Matrix(1, 3) = 0.0
            Matrix(2, 3) = 0.0
            Matrix(3, 3) = 1.0
        End With
    End Sub
    ''' <summary>
    ''' Get the solid entity type
    ''' </summary>
    ''' <param name="Item">Object item which should be tested</param>
    ''' <returns>SolidEntity type; 0 if object is not of type solid entity</returns>
    ''' <remarks></remarks>
    Public Function GetSolidEntityType(ByRef Item As Object) As SolidEntityType
        ' For an enum, Nothing is 0, so an object that is not a SolidEntity, or Nothing itself,
        ' yields 0.
        Dim ReturnValue As SolidEntityType = Nothing
        Dim Entity As SolidEntity = TryCast(Item, SolidEntity)
        If Not Entity Is Nothing Then
            ReturnValue = Entity.Type
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Get all comfeature points
    ''' </summary>
    ''' <param name="ComFeature">The related ESPRIT comfeature</param>
    ''' <param name="aPoint">Array of comfeature points</param>
    ''' <remarks></remarks>
    Public Sub GetAllComFeaturePoints(ByRef ComFeature As EspritFeatures.ComFeature, _
            ByRef aPoint() As EspritGeometryBase.IComPoint)

        Dim aElement() As EspritFeatures.ComFeatureElement = Nothing
        Dim aGeo() As EspritGeometryBase.ComGeoBounded = Nothing
        Dim Last As Integer
        Dim i As Integer

        Try
            '   Get last element
            Last = ComFeature.Count - 1

            '   Define arrays
            ReDim aElement(Last)
            ReDim aGeo(Last)
            ReDim aPoint(Last + 1)

            For i = 0 To Last
                ' Get element and geo object
                aElement(i) = ComFeature.Item(i + 1)
                aGeo(i) = CType(aElement(i).ElementObject, EspritGeometryBase.ComGeoBounded)
                If i = 0 Then aPoint(0) = aGeo(i).ExtremityPoint(EspritGeometryBase.geoExtremityType.geoExtremityAt1)
                aPoint(i + 1) = aGeo(i).ExtremityPoint(EspritGeometryBase.geoExtremityType.geoExtremityAt2)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Evaluates the distance of two points
    ''' </summary>
    ''' <param name="Point1">first point</param>
    ''' <param name="Point2">second point</param>
    ''' <returns>distance of two points</returns>
    ''' <remarks></remarks>
    Public Function Distance2Points(Point1 As Esprit.Point, Point2 As Esprit.Point) As Double
        ' Straight-line distance. For example, (0,0,0) and (3,4,0) are 5 apart.
        Dim X As Double = Point2.X - Point1.X
        Dim Y As Double = Point2.Y - Point1.Y
        Dim Z As Double = Point2.Z - Point1.Z
        Return Sqrt(X * X + Y * Y + Z * Z)
    End Function


End Module
