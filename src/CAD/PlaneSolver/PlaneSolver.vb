Imports GARTERO.Shared.CAD.RoomResolver
Imports GARTERO.Shared.CAD.RoomResolver.Model
Imports GARTERO.Shared.Drawing
Imports GARTERO.Roofing

Namespace CAD.PlaneSolver
Public Class PlaneSolver

    ''' <summary>
    ''' Shared by every call. SolveRoof resets it on entry and SolveRoofFace resets it after each
    ''' face, so concurrent calls would share its state.
    ''' </summary>
    Private Shared _resolver As Resolver

    '1) Create a Face3D from each of the Roof lines
    '2) For each face, calculate any intersections with other faces into a list of Line which contain the beginning and end of each intersection
    '3) Run the RR with the shape and also all of the intersection lines.
    '4) once the RR has been run, process any rooms that were found, current algorithm will find a small room in a middle of an intersection, which will need to be discarded.
    '5) Set this face as SolvedFace
    '6) Loop back to step 2

    Private Shared Function SolveRoofFace(roofLines As IEnumerable(Of IRoofLine), faceToSolve As Face3DForSolver, allFaces As List(Of Face3DForSolver), resolveAllGrid As List(Of Point2D)) As [Shared].Drawing.Face3D

        Dim result As [Shared].Drawing.Face3D = Nothing

        Dim linesForResolver As New List(Of Line)()
        faceToSolve.GetPoly()
        Dim baseLine As ILine = faceToSolve.BaseLine

        'get all of the external lines from the actual roof so Resolver doesn't create duplicate lines
        Dim lineSet As New LineSet(Nothing)

        For Each roofLine In roofLines
            ' The outline is added as Outside edges and intersections as Inside, so the resolver
            ' does not create duplicate outline lines.
            lineSet.Add(0, New Line(roofLine.Start, roofLine.End), ExternalSideEnum.Outside, ValidSidesEnum.Both)
        Next

        'get all of the intersections with the other faces
        For Each face In allFaces
            If face Is faceToSolve Then
                Continue For
            End If

            'check if existing faces are coplanar to this face and if so get the coincident line
            Dim intersection As List(Of Point3D) = faceToSolve.GetPlaneIntersection(face.Plane)

            If intersection.Count > 1 Then
                For i As Integer = 1 To intersection.Count - 1
                    Dim startPoint As Point3D = intersection(i - 1)
                    Dim endPoint As Point3D = intersection(i)

                    If face.SolvedFace IsNot Nothing Then
                        ' Against an already solved face, only the parts of the intersection
                        ' within its outline are kept. linesForResolver is reused as the output
                        ' buffer, so it is cleared after each segment.
                        TrimLines.TrimLine(face.SolvedFace.GetPoly, startPoint.ToPoint2D, endPoint.ToPoint2D, TrimLines.TrimModeEnum.Inside, linesForResolver, 1.0E-05)
                        For Each trimmedLine In linesForResolver
                            lineSet.Add(0, trimmedLine, ExternalSideEnum.Inside, ValidSidesEnum.Both)
                        Next
                        linesForResolver.Clear()
                    Else

                        lineSet.Add(0, New Line(startPoint.ToPoint2D, endPoint.ToPoint2D), ExternalSideEnum.Inside, ValidSidesEnum.Both)
                    End If
                Next
            End If
        Next

        _resolver.SetLineSet(lineSet, True)
        lineSet.OutputLines()
        _resolver.Start(resolveAllGrid)

        If _resolver.Rooms.Count > 0 Then
            For Each room In _resolver.Rooms

                Dim plane3Dlines As New List(Of Point3D)
                Dim roomPts As IEnumerable(Of Point2D) = room.GetPts
                ' Starts at the base line length and subtracts each room edge's overlap with it.
                ' Only rooms whose edges cover the base line to within 0.001 are used. For
                ' example, base 10 with overlaps 6 and 4 leaves 0 and is kept; an overlap of only
                ' 6 leaves 4 and is skipped.
                Dim totalDistanceOtherThanBaseLine As Double = baseLine.Length
                For Each l In room.Lines
                    Dim distOfOL = Functions.GetLengthOverlappingForCoincidentLines(l.Start, l.End, baseLine.Start, baseLine.End, 0.001)
                    totalDistanceOtherThanBaseLine -= distOfOL
                Next
                If totalDistanceOtherThanBaseLine > 0.001 Then
                    Continue For
                End If


                For Each pt In roomPts

                    ' The room point is lifted at Z 0 and projected onto each plane, so heights
                    ' compare at the same plan position.
                    Dim p3d As New Point3D(pt, 0.0)

                    Dim planePt As Vec3 = faceToSolve.Plane.ProjectPointToSurface(p3d)

                    Dim ptInOtherFace As Boolean = False
                    For Each face In allFaces
                        If face Is faceToSolve Then
                            Continue For
                        End If

                        If face.SolvedFace IsNot Nothing Then
                            If Not face.SolvedFace.GetPoly.IsPointInside(pt) Then
                                Continue For
                            End If
                        ElseIf face.IntersectionFromBaseLinePoly IsNot Nothing Then
                            If Not face.IntersectionFromBaseLinePoly.IsPointInside(pt) Then
                                Continue For
                            End If
                        Else
                            If Not face.GetPoly.IsPointInside(pt) Then
                                Continue For
                            End If
                        End If

                        Dim otherFacePt As Vec3 = face.Plane.ProjectPointToSurface(p3d)
                        ' The room is kept only where this plane lies lowest. A point is rejected
                        ' if another face covering it has a plane height of 0 or more and this
                        ' plane is over 0.001 higher there. One rejected point discards the whole
                        ' room.
                        If otherFacePt.Z >= 0 AndAlso planePt.Z > (otherFacePt.Z + 0.001) Then
                            ptInOtherFace = True
                            plane3Dlines.Clear()
                            Exit For
                        End If

                    Next
                    If ptInOtherFace Then
                        Exit For
                    End If

                    plane3Dlines.Add(planePt.ToPoint3D)

                Next

                ' At least three points are needed for a face. The first room that qualifies
                ' becomes this face's SolvedFace and ends the search.
                If plane3Dlines.Count > 2 Then
                    Dim newSolvedFace As [Shared].Drawing.Face3D = New [Shared].Drawing.Face3D(plane3Dlines)
                    faceToSolve.SolvedFace = newSolvedFace
                    result = newSolvedFace
                    Exit For
                End If

            Next
        End If

        _resolver.Reset()

        Return result
    End Function

    Public Shared Function SolveRoof(roofLines As IEnumerable(Of IRoofLine), ex As [Shared].Drawing.Extents, defaultRoofPitch As Double, resolveGridSpacing As Double, Optional scale As Double? = Nothing) As List(Of [Shared].Drawing.Face3D)

        Dim roofFaces As New List(Of Face3DForSolver)
        Dim result As New List(Of [Shared].Drawing.Face3D)

        If _resolver Is Nothing Then
            _resolver = New Resolver
            _resolver.MinimumRoomArea = 1.0
            _resolver.MinimumDistinctExternalReferencesRequired = 0
        Else
            _resolver.Reset()
        End If

        If scale.HasValue Then
            If scale.Value > 0.0 Then
                ' Tolerances scale inversely with scale. For example, scale 2 gives 1.0, 2.5, 10,
                ' 0.05 and 0.05. A missing or non-positive scale leaves the resolver's current
                ' tolerances unchanged.
                _resolver.Tolerance1 = (2.0 / scale.Value)
                _resolver.Tolerance2 = (5.0 / scale.Value)
                _resolver.LineGapTolerance = (20.0 / scale.Value)
                _resolver.ExternalFootprintTolerance = (0.1 / scale.Value)
                _resolver.RoomCompletionTolerance = (0.1 / scale.Value)
            End If
        End If

        'create Face3D objects from the 3 points based on the line given and the roofPitch
        Dim dist As Double = Math.Max(ex.Width, ex.Height)

        For Each roofLine In roofLines

            ' Only Eaves lines get a plane, but every roof line still goes into the outline and
            ' the seed points.
            If roofLine.RoofLineType <> RoofLineTypeEnum.Eaves Then
                Continue For
            End If

            Dim normal As Vec2 = roofLine.GetNormal2
            Dim v1 As Vec2 = normal.ToSetMagnitude(dist)
            Dim v2 As Vec2 = roofLine.GetVector
            Dim v3 As Vec2 = v2.ToSetMagnitude(dist)
            Dim v4 As Vec2 = v3.ToInvert
            Dim v5 As Vec2 = v4.ToSetMagnitude(dist)

            ' Each plane is a rectangle that extends dist past both ends of the roof line and dist
            ' inward along its normal. This makes it large enough to cover the whole outline.
            Dim p1a As Point2D = roofLine.End.ToTranslate(v3)
            Dim p2a As Point2D = roofLine.Start.ToTranslate(v5)
            Dim p1b As Point2D = p2a.ToTranslate(v1)
            Dim p2b As Point2D = p1a.ToTranslate(v1)

            ' Pitch is in degrees, with the default used when none is set. Rise at the far edge is
            ' tan(pitch) times dist; for example, 45° with dist 10 gives a rise of 10.
            Dim roofRisePlaneRise As Double = Math.Tan(roofLine.Pitch.GetValueOrDefault(defaultRoofPitch) * [Shared].Mathematics.Functions.DegsToRad) * dist

            Dim roofPoints = New List(Of Point3D)({New Point3D(p1a, 0.0),
                                                   New Point3D(p2a, 0.0),
                                                    New Point3D(p1b, roofRisePlaneRise),
                                                    New Point3D(p2b, roofRisePlaneRise)}.ToList)

            roofFaces.Add(New Face3DForSolver(roofPoints, roofLine))

        Next

        'now need to do a pass that gets all faces and sets the other faces
        For Each face In roofFaces
            For Each otherFace In roofFaces
                If otherFace Is face Then Continue For
                Dim intersection As List(Of Point3D) = face.GetPlaneIntersection(otherFace.Plane)
                If intersection.Count > 1 Then
                    For i As Integer = 1 To intersection.Count - 1
                        Dim pointOne As Point3D = intersection(i - 1)
                        Dim pointTwo As Point3D = intersection(i)

                        Dim start2D As Point2D = pointOne.ToPoint2D
                        Dim end2D As Point2D = pointTwo.ToPoint2D

                        Dim newLine As New [Shared].Drawing.Line(start2D, end2D)
                        face.IntersectionLines.Add(newLine)

                        ' Marks intersections touching either end of the base line within 0.0001.
                        ' A later match overwrites an earlier one.
                        If start2D.ApproxEqual(face.BaseLine.Start, 0.0001) Then
                            face.IntersectionFromBaseLineStart = newLine
                        ElseIf end2D.ApproxEqual(face.BaseLine.Start, 0.0001) Then
                            face.IntersectionFromBaseLineStart = newLine
                        ElseIf start2D.ApproxEqual(face.BaseLine.End, 0.0001) Then
                            face.IntersectionFromBaseLineEnd = newLine
                        ElseIf end2D.ApproxEqual(face.BaseLine.End, 0.0001) Then
                            face.IntersectionFromBaseLineEnd = newLine
                        End If

                    Next
                End If
            Next
            'at this point all of the intersections have been found so now we need to create a poly from the BaseLine from Intersection lines
            If face.IntersectionFromBaseLineStart IsNot Nothing AndAlso face.IntersectionFromBaseLineEnd IsNot Nothing Then
                Dim start As Point2D = face.BaseLine.Start
                Dim nextP As Point2D = If(face.IntersectionFromBaseLineStart.Start.ApproxEqual(face.BaseLine.Start, 0.0001), face.IntersectionFromBaseLineStart.End, face.IntersectionFromBaseLineStart.Start)
                Dim nextPZ As Point2D = If(face.IntersectionFromBaseLineEnd.Start.ApproxEqual(face.BaseLine.End, 0.0001), face.IntersectionFromBaseLineEnd.End, face.IntersectionFromBaseLineEnd.Start)
                Dim endP As Point2D = face.BaseLine.End

                ' Quad from the base line out to the far ends of both end intersections. It is
                ' used as this face's coverage when the face has no SolvedFace yet.
                face.IntersectionFromBaseLinePoly = New Poly({start, nextP, nextPZ, endP})

            End If
        Next

        _resolver.ResolveAllSpacing = resolveGridSpacing
        Dim gridSpacingPerFace As Double = 600

        'get a grid for each face that is a third of the grid spacing plus 1mm in all directions depending on which face it is in its local space.

        Dim resolveAllGrid As New List(Of Point2D)

        For Each roofLine In roofLines

            Dim angle As Vec2 = roofLine.GetNormal2
            angle.SetMagnitude(1.0)
            ' Seeds sit 1, 2 and 5 units inward along each line's normal from its midpoint, each
            ' nudged 0.001 in a different diagonal.
            resolveAllGrid.Add(roofLine.MidPoint.ToTranslate(angle).ToTranslateXY(0.001, 0.001))
            angle.SetMagnitude(2.0)
            resolveAllGrid.Add(roofLine.MidPoint.ToTranslate(angle).ToTranslateXY(-0.001, 0.001))
            angle.SetMagnitude(5.0)
            resolveAllGrid.Add(roofLine.MidPoint.ToTranslate(angle).ToTranslateXY(0.001, -0.001))
        Next

        'In order to speed up the solving, only solve one face if the plane intersections change after solving the face.
        Dim numSolvedSinceLastPass As Integer = 0

        Do
            numSolvedSinceLastPass = 0

            For Each roofFace In roofFaces.OrderBy(Function(x) x.BaseLine.Length)
                If roofFace.SolvedFace IsNot Nothing Then
                    Continue For
                End If

                Dim solvedRoofFace As [Shared].Drawing.Face3D = SolveRoofFace(roofLines, roofFace, roofFaces, resolveAllGrid)

                If solvedRoofFace IsNot Nothing Then

                    'make sure that the solvedRoofFace isnt already present as an identical face
                    Dim alreadyPresent As Boolean = False
                    For Each solvedface In result
                        If solvedface.GetPoly.DoesOutlineMatch(solvedRoofFace.GetPoly) Then
                            alreadyPresent = True
                            Exit For
                        End If
                    Next
                    If alreadyPresent = False Then
                        result.Add(solvedRoofFace)
                    End If
                    numSolvedSinceLastPass += 1
                    ' Stops after one face because setting SolvedFace changes the intersections
                    ' that other faces trim against. The next pass starts again from the shortest
                    ' base line.
                    Exit For

                End If
            Next
        Loop Until numSolvedSinceLastPass = 0

        Return result
    End Function


End Class
End Namespace
