' Finds, creates and positions planes in an ESPRIT document. Planes are matched by name, or by
' comparing origins and U, V and W vectors component by component within the module tolerance of
' 0.000001; the Find overloads do this through IsEqual and the other functions through
' OverTolerance. GetXYZPlane ties the pieces together: it builds the world frame with
' GetXYZPlaneStructure and searches with TryGetWorkPlane, then PlaneExists. Only if both fail does
' it add a plane named XYZ and position it with SetOriginAndVectors. Add and the Find overloads
' return their plane through a ByRef argument, and a Find that matches nothing leaves that
' argument as the caller passed it.
Imports espConst = EspritConstants
Imports espGeometry = EspritGeometry
Imports espGeometryBase = EspritGeometryBase
Imports espFeatures = EspritFeatures
Imports MS.VB.Utils.MathUtilities.CommonMath

Public Module PlaneUtilities
    Public Const XYZPlaneName As String = "XYZ"
    ''' <summary>
    ''' A difference equal to this tolerance still counts as a match, because OverTolerance tests
    ''' for strictly greater.
    ''' </summary>
    Private Const defaultSystemToleranceValue As Double = 0.000001

#Region "Plane Primitive"
    ''' <summary>
    ''' A non-blank Name goes straight to Planes.Add, so any failure there reaches the caller. A
    ''' blank or Nothing name switches to generated numbered names.
    ''' </summary>
    Public Sub Add(ByRef espDoc As Esprit.Document, _
                   Name As String, _
                   ByRef Plane As Esprit.Plane)
        Try
            Dim i As Integer
            Dim esprit_Planes As Esprit.Planes

            esprit_Planes = espDoc.Planes

            If Not String.IsNullOrWhiteSpace(Name) Then
                Plane = esprit_Planes.Add(Name)
            Else
                ' The counter is incremented before use, so the first name tried is "11
                ' Plane". A name already in use tries the next number; any other failure is
                ' passed on.
                i = 10
                Do
                    Try
                        i = i + 1
                        Plane = esprit_Planes.Add(i.ToString & " Plane")
                    Catch ex As Exception
                        ' The loop retries only when the failed name really belongs to an existing
                        ' plane; any other error leaves through Throw.
                        If Not (From used As Esprit.Plane In esprit_Planes Where used.Name = i.ToString & " Plane").Any() Then Throw
                        ' Clearing Plane keeps the Loop Until condition false, so the next number
                        ' is tried.
                        Plane = Nothing
                    End Try
                Loop Until Plane IsNot Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first work plane, in collection order, whose W vector matches Wx, Wy and Wz
    ''' within tolerance. Origin, U and V are not compared, and planes that are not work planes are
    ''' skipped.
    ''' </summary>
    Public Sub Find(ByRef espDoc As Esprit.Document, _
                              Wx As Double, _
                              Wy As Double, _
                              Wz As Double, _
                              ByRef Plane As Esprit.Plane)
        Dim esprit_Planes As Esprit.Planes
        Dim esprit_Plane() As Esprit.Plane
        Dim lastPlaneIndex As Integer
        Dim planeNumber As Integer

        Try
            esprit_Planes = espDoc.Planes

            ' The Planes collection is 1-based while the local array is 0-based, hence the +1.
            ' With no planes, lastPlaneIndex is -1 and the loop does not run.
            lastPlaneIndex = esprit_Planes.Count - 1
            ReDim esprit_Plane(lastPlaneIndex)
            For planeNumber = 0 To lastPlaneIndex
                esprit_Plane(planeNumber) = esprit_Planes.Item(planeNumber + 1)
                If esprit_Plane(planeNumber).IsWork Then
                    If IsEqual(esprit_Plane(planeNumber).Wx, Wx, defaultSystemToleranceValue) Then
                        If IsEqual(esprit_Plane(planeNumber).Wy, Wy, defaultSystemToleranceValue) Then
                            If IsEqual(esprit_Plane(planeNumber).Wz, Wz, defaultSystemToleranceValue) Then
                                Plane = esprit_Planes.Item(planeNumber + 1)
                                Exit For
                            End If
                        End If
                    End If
                End If                   
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Matches on the U and V vectors only; origin and W are ignored. By default only work planes
    ''' qualify; passing IsWork False drops that filter, and IsView True also requires a view plane.
    ''' Each test can only clear bPlaneFound, so a plane must pass all of them, and the first plane
    ''' that does wins.
    ''' </summary>
    Public Sub Find(ByRef espDoc As Esprit.Document, _
                               Ux As Double, Uy As Double, Uz As Double, _
                               Vx As Double, Vy As Double, Vz As Double, _
                               ByRef Plane As Esprit.Plane, _
                               Optional IsWork As Boolean = True, _
                               Optional IsView As Boolean = False)
        Dim esprit_Planes As Esprit.Planes
        Dim esprit_Plane() As Esprit.Plane
        Dim lastPlaneIndex As Integer
        Dim planeNumber As Integer
        Dim bPlaneFound As Boolean
        Try
            esprit_Planes = espDoc.Planes

            lastPlaneIndex = esprit_Planes.Count - 1
            ReDim esprit_Plane(lastPlaneIndex)
            For planeNumber = 0 To lastPlaneIndex
                bPlaneFound = True
                esprit_Plane(planeNumber) = esprit_Planes.Item(planeNumber + 1)
                If Not IsEqual(esprit_Plane(planeNumber).Ux, Ux, defaultSystemToleranceValue) Then bPlaneFound = False
                If Not IsEqual(esprit_Plane(planeNumber).Uy, Uy, defaultSystemToleranceValue) Then bPlaneFound = False
                If Not IsEqual(esprit_Plane(planeNumber).Uz, Uz, defaultSystemToleranceValue) Then bPlaneFound = False
                If Not IsEqual(esprit_Plane(planeNumber).Vx, Vx, defaultSystemToleranceValue) Then bPlaneFound = False
                If Not IsEqual(esprit_Plane(planeNumber).Vy, Vy, defaultSystemToleranceValue) Then bPlaneFound = False
                If Not IsEqual(esprit_Plane(planeNumber).Vz, Vz, defaultSystemToleranceValue) Then bPlaneFound = False
                If IsWork AndAlso Not esprit_Plane(planeNumber).IsWork Then bPlaneFound = False
                If IsView AndAlso Not esprit_Plane(planeNumber).IsView Then bPlaneFound = False
                If bPlaneFound Then
                    Plane = esprit_Planes.Item(planeNumber + 1)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the = operator on names, unlike PlaneExists, which explicitly ignores case. No match
    ''' leaves Plane as passed in.
    ''' </summary>
    Public Sub Find(ByRef espDoc As Esprit.Document, _
                              name As String, _
                              ByRef Plane As Esprit.Plane)
        Dim esprit_Planes As Esprit.Planes
        Dim esprit_Plane() As Esprit.Plane
        Dim lastPlaneIndex As Integer
        Dim planeNumber As Integer

        Try
            esprit_Planes = espDoc.Planes

            lastPlaneIndex = esprit_Planes.Count - 1
            ReDim esprit_Plane(lastPlaneIndex)
            For planeNumber = 0 To lastPlaneIndex
                esprit_Plane(planeNumber) = esprit_Planes.Item(planeNumber + 1)
                If esprit_Plane(planeNumber).Name = name Then
                    Plane = esprit_Planes.Item(planeNumber + 1)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Activate(ByRef espDoc As Esprit.Document, name As String)
        Dim Plane As Esprit.Plane = Nothing
        Try
            Find(espDoc, name, Plane)
            ' If no plane has that name, Plane is still Nothing here, so this call raises a
            ' NullReferenceException, which the Catch rethrows.
            Plane.Activate()
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Collects every plane with IsWork set, in collection order; IsView is not examined. The array
    ''' grows by one element per match, so Planes.Count - 1 equals lastPlaneIndex after each resize.
    ''' With no work planes the array is never touched and comes back as the caller passed it.
    ''' </summary>
    Public Sub GetAllActivePlane(ByRef espDoc As Esprit.Document, _
                           ByRef Planes() As Esprit.Plane)

        Dim esprit_Plane As Esprit.Plane
        Dim lastPlaneIndex As Integer = -1
        Dim planeNumber As Integer

        For planeNumber = 1 To espDoc.Planes.Count
            esprit_Plane = espDoc.Planes.Item(planeNumber)
            If esprit_Plane.IsWork Then
                lastPlaneIndex = lastPlaneIndex + 1
                ReDim Preserve Planes(lastPlaneIndex)
                Planes(Planes.Count - 1) = esprit_Plane
            End If
        Next
    End Sub

    ''' <summary>
    ''' Values are stored as given, in the order origin, then U, V and W; nothing normalises the
    ''' vectors or checks that they are perpendicular.
    ''' </summary>
    Public Function GetPlaneStructure(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, _
                                      ByVal Ux As Double, ByVal Uy As Double, ByVal Uz As Double, _
                                      ByVal Vx As Double, ByVal Vy As Double, ByVal Vz As Double, _
                                      ByVal Wx As Double, ByVal Wy As Double, ByVal Wz As Double) As Esprit.ESPPLANE
        Dim Plane As Esprit.ESPPLANE

        Plane.X = X
        Plane.Y = Y
        Plane.Z = Z

        Plane.Ux = Ux
        Plane.Uy = Uy
        Plane.Uz = Uz

        Plane.Vx = Vx
        Plane.Vy = Vy
        Plane.Vz = Vz

        Plane.Wx = Wx
        Plane.Wy = Wy
        Plane.Wz = Wz
        GetPlaneStructure = Plane
    End Function

    Public Function GetXYZPlaneStructure() As Esprit.ESPPLANE
        ' World frame: origin at zero, U along X, V along Y and W along Z.
        GetXYZPlaneStructure = GetPlaneStructure(0, 0, 0, _
                                                 1, 0, 0, _
                                                 0, 1, 0, _
                                                 0, 0, 1)
    End Function

    Public Function GetXYZPlane(document As Esprit.Document) As Esprit.Plane
        Dim xyzPlane As Esprit.Plane = Nothing
        Dim xyzStructure = GetXYZPlaneStructure()
        ' Any work plane with the world frame's geometry is taken first, whatever its name. Next
        ' comes a plane named XYZ, matched without regard to case, which is returned as found even
        ' if its geometry differs. A new XYZ plane is added and set to the world frame only when
        ' neither exists.
        If Not TryGetWorkPlane(document, xyzStructure, xyzPlane) Then
            If Not PlaneExists(document, XYZPlaneName, xyzPlane) Then
                xyzPlane = document.Planes.Add(XYZPlaneName)
                SetOriginAndVectors(xyzPlane, xyzStructure)
            End If
        End If
        Return xyzPlane
    End Function

    ''' <summary>
    ''' Return true if the origins and vectors match the origins and vectors passed in  
    ''' </summary>
    Public Function OriginsAndVectorsMatch(plane As Esprit.Plane, planeStructure As Esprit.ESPPLANE) As Boolean
        With plane
            ' Each of the twelve differences is tested in turn, and the first one over tolerance
            ' ends the chain. For example, X = 0.0000005 against a structure X of 0 gives a
            ' difference of 0.0000005, which is not over 0.000001, so testing moves on to Y.
            If OverTolerance(.X - planeStructure.X) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Y - planeStructure.Y) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Z - planeStructure.Z) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Ux - planeStructure.Ux) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Uy - planeStructure.Uy) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Uz - planeStructure.Uz) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Vx - planeStructure.Vx) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Vy - planeStructure.Vy) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Vz - planeStructure.Vz) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Wx - planeStructure.Wx) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Wy - planeStructure.Wy) Then
                OriginsAndVectorsMatch = False
            ElseIf OverTolerance(.Wz - planeStructure.Wz) Then
                OriginsAndVectorsMatch = False
            Else
                OriginsAndVectorsMatch = True
            End If
        End With
    End Function

    Public Function OverTolerance(value As Double) As Boolean
        ' For example, a difference of -0.000001 gives False, since Math.Abs drops the sign, while
        ' 0.0000011 gives True.
        Return Math.Abs(value) > defaultSystemToleranceValue
    End Function

    Public Function PlaneExists(document As Esprit.Document, _
                                name As String, _
                                Optional ByRef returnPlane As Esprit.Plane = Nothing) As Boolean
        Dim returnValue As Boolean = False
        returnPlane = Nothing
        Try
            ' A failed lookup is swallowed by the empty Catch, leaving returnPlane as Nothing.
            ' When the ordinal case-insensitive name check below fails, the result is False, but
            ' returnPlane still refers to the plane the lookup returned.
            returnPlane = document.Planes(name)
        Catch ex As Exception

        End Try
        If returnPlane Is Nothing OrElse Not returnPlane.Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then
            returnValue = False
        Else
            returnValue = True
        End If
        PlaneExists = returnValue
    End Function

    Public Function SetOriginAndVectors(plane As Esprit.Plane, originAndVectors As Esprit.ESPPLANE) As Esprit.Plane
        ' Unpacks the structure into the twelve-value overload, so both overloads write the plane
        ' the same way.
        SetOriginAndVectors = SetOriginAndVectors(plane, _
                                  originAndVectors.X, originAndVectors.Y, originAndVectors.Z, _
                                  originAndVectors.Ux, originAndVectors.Uy, originAndVectors.Uz, _
                                  originAndVectors.Vx, originAndVectors.Vy, originAndVectors.Vz, _
                                  originAndVectors.Wx, originAndVectors.Wy, originAndVectors.Wz)
    End Function


    Public Function SetOriginAndVectors(plane As Esprit.Plane, _
                                        X As Double, Y As Double, Z As Double, _
                                        ux As Double, uy As Double, uz As Double, _
                                        vx As Double, vy As Double, vz As Double, _
                                        Wx As Double, Wy As Double, Wz As Double) As Esprit.Plane

        ' The values are written directly onto the plane, and the same object is returned, so a
        ' caller may chain the call or ignore the result, as GetXYZPlane does.
        With plane
            .X = X
            .Y = Y
            .Z = Z

            .Ux = ux
            .Uy = uy
            .Uz = uz

            .Vx = vx
            .Vy = vy
            .Vz = vz

            .Wx = Wx
            .Wy = Wy
            .Wz = Wz
        End With
        Return plane
    End Function

    Public Function TryGetWorkPlane(document As Esprit.Document, matchingOriginAndVectors As Esprit.ESPPLANE, _
                                    Optional ByRef returnPlane As Esprit.Plane = Nothing) As Boolean
        For Each plane As Esprit.Plane In document.Planes
            ' returnPlane is assigned before each test, so after a match it already holds that
            ' plane, and after a loop with no match it is reset to Nothing below.
            returnPlane = plane
            If plane.IsWork AndAlso _
               OriginsAndVectorsMatch(plane, matchingOriginAndVectors) Then
                Return True
            End If
        Next
        returnPlane = Nothing
        Return False
    End Function

#End Region

End Module
