' Lays out joists for a floor polygon as lists of Joist objects, each a strip bounded by two
' parallel edge lines. CreateAnyShapeJoistLines is the entry point. For a rectangular poly it
' derives an orientation and sweep direction from the chosen segment and hands off to
' CreateRectJoistLines, which steps joists across the poly's extents arithmetically. Otherwise it
' sweeps a long copy of a start segment across the poly both ways, trimming each copy to the
' inside with TrimLine. Both methods clear and refill the caller's ByRef list, and Suspended and
' BeamBlock floors differ in where the first joist sits and how the last one is placed.
Imports GARTERO.Shared.Drawing
Imports GARTERO.Shared.Drawing.TrimLines


Namespace CAD.Joists

  Public Class JoistHelper

    ''' <summary>
    ''' Cap on generated joists. Past it, the any-shape Suspended sweeps empty the list and stop,
    ''' while the rectangular layout only stops adding Middle joists.
    ''' </summary>
    Public Const MAX_JOIST_LINES = 9999

#Region "Calc New Style JoistLines"

    ''' <summary>
    ''' Creates the JoistLines for a Suspended Floor or a BeamBlock Floor.
    ''' These lines are pre-trimmed so the lines contained in them are within the Poly.
    ''' </summary>
    ''' <param name="floorType">FloorSpecTypeEnum</param>
    ''' <param name="poly">Poly</param>
    ''' <param name="joistCentres">Double</param>
    ''' <param name="joistThickness">Double</param>
    ''' <param name="joistSegment">Integer</param>
    ''' <param name="joistLines">List(Of Joist)</param>
    Public Shared Sub CreateAnyShapeJoistLines(floorType As FloorSpecTypeEnum, poly As Poly, joistCentres As Double, joistThickness As Double, joistSegment As Integer, ByRef joistLines As List(Of Joist), Optional allowDiagonalStartLine As Boolean = False)

      ' Exit if params are not valid.
      If joistLines Is Nothing Then joistLines = New List(Of Joist)
      ' The list is cleared before any validation, so a null poly leaves the caller with an empty
      ' list rather than stale joists.
      joistLines.Clear()
      If poly Is Nothing Then Exit Sub

      ' Rectangular polys skip trimming: the segment's normal picks the joist orientation and
      ' sweep direction, and the layout is computed from the poly's extents.
      If poly.IsRectangular Then
        ' A rectangular polygon.
        If joistSegment >= poly.SegmentCount Then joistSegment = 0
        ' An out-of-range segment index falls back to segment 0 rather than throwing.
        Dim rectLine1 = poly.Lines(joistSegment)
        Dim usrOrientation As JoistOrientationEnum
        Dim usrHorizDirection As JoistHorizontalDirectionEnum
        Dim usrVertDirection As JoistVerticalDirectionEnum
        Dim normal1 As Vec2 = rectLine1.GetNormal1
        ' A horizontal normal means the segment itself is vertical, so joists run vertically and
        ' are stacked across the width; otherwise they run horizontally and are stacked up or
        ' down.
        If normal1.IsHorizontal Then
          usrOrientation = JoistOrientationEnum.Vertical
          ' Winding order flips which side the normal faces, so the same normal gives opposite
          ' sweep directions for clockwise and counter-clockwise polys.
          If poly.IsClockwise Then
            normal1 = rectLine1.GetNormal1
            If normal1.IsRight Then
              usrVertDirection = JoistVerticalDirectionEnum.RightToLeft
            Else
              usrVertDirection = JoistVerticalDirectionEnum.LeftToRight
            End If
          Else
            normal1 = rectLine1.GetNormal1
            If normal1.IsRight Then
              usrVertDirection = JoistVerticalDirectionEnum.LeftToRight
            Else
              usrVertDirection = JoistVerticalDirectionEnum.RightToLeft
            End If
          End If
        Else
          usrOrientation = JoistOrientationEnum.Horizontal
          If poly.IsClockwise Then
            normal1 = rectLine1.GetNormal1
            If normal1.IsDown Then
              usrHorizDirection = JoistHorizontalDirectionEnum.BottomToTop
            Else
              usrHorizDirection = JoistHorizontalDirectionEnum.TopToBottom
            End If
          Else
            normal1 = rectLine1.GetNormal1
            If normal1.IsDown Then
              usrHorizDirection = JoistHorizontalDirectionEnum.TopToBottom
            Else
              usrHorizDirection = JoistHorizontalDirectionEnum.BottomToTop
            End If
          End If
        End If
        ' The rectangular path ignores allowDiagonalStartLine.
        CreateRectJoistLines(floorType, poly, joistCentres, joistThickness,
                             usrOrientation, usrHorizDirection, usrVertDirection,
                             joistLines)
        Exit Sub

      End If

      ' ASI, a multi sided polygon OR a rectangular poly that has been rotated a Not-Strict 90 degrees (almost 90 degrees).

      Dim segCount = poly.SegmentCount
      ' segCount also serves as a countdown for the search below; reaching zero means no usable
      ' start segment was found.
      If joistSegment >= segCount Then joistSegment = 0

      Dim line1 As New Line(poly.Lines(joistSegment).Start, poly.Lines(joistSegment).End)

      ' Unless diagonals are allowed, walks forward from the requested segment, wrapping at the
      ' end, until it finds an edge horizontal or vertical within 0.0001; each rejected edge
      ' decrements segCount, so each segment is tried at most once.
      If allowDiagonalStartLine = False Then

        'Handling unsolvable face with no horizontal or vertical lines
        While (Not line1.IsHorizontal(0.0001) AndAlso Not line1.IsVertical(0.0001)) AndAlso segCount > 0
          joistSegment += 1
          If joistSegment >= poly.SegmentCount Then joistSegment = 0
          line1 = New Line(poly.Lines(joistSegment).Start, poly.Lines(joistSegment).End)
          segCount -= 1
        End While
      End If

      ' Reached when no segment qualified; the list stays empty.
      If segCount = 0 Then Exit Sub

      Dim normalL1 As Vec2
      ' The normal is picked per winding so that normalL1 and its inverse normalL2 give the two
      ' sweep directions, one on each side of the start edge.
      If poly.IsClockwise Then
        normalL1 = line1.GetNormal2
      Else
        normalL1 = line1.GetNormal1
      End If
      Dim normalL2 = normalL1.ToInvert

      Dim mag = joistThickness / 2
      Dim centreMag = joistCentres - joistThickness
      Dim eb = poly.GetExtents
      normalL1.ToSetMagnitude(joistCentres)
      ' Each sweep step advances by line1Translate1 plus line1Translate2, which sums to
      ' joistCentres: centres 400 and thickness 50 give 350 + 50.
      Dim line1Translate1 = normalL1.ToSetMagnitude(centreMag)
      Dim line1Translate2 = normalL1.ToSetMagnitude(joistThickness)
      Dim line2Translate1 = normalL2.ToSetMagnitude(centreMag)
      Dim line2Translate2 = normalL2.ToSetMagnitude(joistThickness)
      Dim max = Math.Max(eb.Width, eb.Height)

      ' The start line is extended by the larger extent at each end so every translated copy spans
      ' the whole poly before it is trimmed.
      Dim translateNeg = line1.GetVector.ToInvert.ToSetMagnitude(max)
      Dim translatePos = line1.GetVector.ToSetMagnitude(max)

      line1.Start = line1.Start.ToTranslate(translateNeg)
      line1.End = line1.End.ToTranslate(translatePos)

      Dim tl As New List(Of Line)
      Dim tlJoist As New List(Of Line)

      If floorType = FloorSpecTypeEnum.Suspended Then

        Dim tj As Line = line1
        Dim isClear As Boolean = False
        Dim jt As JoistTypeEnum = JoistTypeEnum.Start

        'Create the joist lines.
        Do
          ' Beyond the cap the partial layout is discarded entirely.
          If joistLines.Count > MAX_JOIST_LINES Then joistLines.Clear() : Exit Do
          ' TrimLine fills tl with the inside pieces of the sweep line; a concave poly can give
          ' several, and each yields its own joists.
          TrimLine(poly, tj.Start, tj.End, TrimModeEnum.Inside, tl, 0.00001)
          If tl.Count > 0 Then

            For Each t In tl

              ' The far edge is found by offsetting the piece by the thickness and trimming again,
              ' so joists near angled boundaries are cut to what fits; the near edge is that
              ' result shifted back, keeping both edges the same length.
              Dim tJoistEnd = t.ToTranslate(line1Translate2)
              TrimLine(poly, tJoistEnd.Start, tJoistEnd.End, TrimModeEnum.Inside, tlJoist, 0.00001)
              For Each tjJoist In tlJoist
                joistLines.Add(New Joist(jt, tjJoist.ToTranslate(line2Translate2), tjJoist))
                isClear = True
              Next
              tlJoist.Clear()
            Next
          End If
          tl.Clear()
          ' isClear records whether this row produced any joist; the sweep stops at the first
          ' empty row. Only the first row is typed Start.
          tj = tj.ToTranslate(line1Translate1 + line1Translate2)
          If isClear = False Then
            Exit Do
          Else
            isClear = False
            jt = JoistTypeEnum.Middle
          End If
        Loop

        ' The second sweep starts one gap (centres minus thickness) on the other side of the start
        ' line and runs away from it, keeping the joist type left by the first sweep.
        tj = line1.ToTranslate(line2Translate1)
        Do
          If joistLines.Count > MAX_JOIST_LINES Then joistLines.Clear() : Exit Do
          TrimLine(poly, tj.Start, tj.End, TrimModeEnum.Inside, tl, 0.00001)
          If tl.Count > 0 Then
            For Each t In tl
              Dim tJoistStart = t.ToTranslate(line2Translate2)
              TrimLine(poly, tJoistStart.Start, tJoistStart.End, TrimModeEnum.Inside, tlJoist, 0.00001)
              For Each tjJoist In tlJoist
                joistLines.Add(New Joist(jt, tjJoist.ToTranslate(line1Translate2), tjJoist))
                isClear = True
              Next
              tlJoist.Clear()
            Next
          End If
          tl.Clear()
          tj = tj.ToTranslate(line2Translate1 + line2Translate2)
          If isClear = False Then
            Exit Do
          Else
            isClear = False
          End If
        Loop

        'Create the END lines. At the end of all the joists.
        For pIndex = 0 To poly.Lines.Count - 1
          ' Each other edge parallel to the start segment becomes an End joist one thickness deep,
          ' offset using the same winding rule as the start line.
          If pIndex <> joistSegment Then

            Dim line2 As New Line(poly.Lines(pIndex).Start, poly.Lines(pIndex).End)
            If line1.IsParallel(line2, 0.001) Then
              If poly.IsClockwise Then
                normalL1 = line2.GetNormal2
              Else
                normalL1 = line2.GetNormal1
              End If
              line1Translate2 = normalL1.ToSetMagnitude(joistThickness)

              Dim endJoist As New Joist(JoistTypeEnum.End, line2, line2.ToTranslate(line1Translate2))
              ' Each existing joist overlapping the new End joist is pushed so its centre line
              ' sits one thickness from the End joist's starting centre point, measured
              ' perpendicular to that joist's centre line.
              For bIndex = 0 To joistLines.Count - 1
                  Dim otherJoist = joistLines(bIndex)
                  If line1.IsParallel(line2, 0.001) AndAlso endJoist.Poly.DoesPolyIntersect(otherJoist.Poly, 0.0001) Then
                    Dim iPnt = Functions.PerpPointOnLine(otherJoist.JoistCentrePointStart, otherJoist.JoistCentrePointEnd, endJoist.JoistCentrePointStart)
                    Dim iPntDist = iPnt.Distance(endJoist.JoistCentrePointStart)
                    If iPntDist > 0 Then
                      Dim newV = endJoist.JoistCentrePointStart.GetVectorTo(iPnt)
                      ' For example, a gap of 20 with thickness 50 moves the joist a further 30
                      ' along the same perpendicular.
                      newV = newV.ToSetMagnitude(joistThickness - iPntDist)
                      otherJoist.Move(newV)
                      ' If the moved joist is longer, the End joist is replaced by a copy of it
                      ' shifted back one thickness, so the End joist takes the longer span.
                      If otherJoist.Line1.Length > endJoist.Line1.Length Then
                        endJoist = otherJoist.Copy(JoistTypeEnum.End, line1Translate2.ToInvert)
                      End If
                    Else
                      ' A zero gap means the centre lines coincide; the End joist is dropped and
                      ' no further joists are checked against it.
                      endJoist = Nothing 'Delete this endJoist.
                      Exit For
                    End If
                  End If

              Next
              If endJoist IsNot Nothing Then
                joistLines.Add(endJoist)
              End If

            End If
          End If

        Next

        Exit Sub

      ElseIf floorType = FloorSpecTypeEnum.BeamBlock Then

        ' BeamBlock's first sweep starts one gap in from the start line, so no joist is laid on
        ' the start edge itself.
        Dim tj As Line = line1.ToTranslate(line1Translate1)
        Dim isClear As Boolean = False
        Dim jt As JoistTypeEnum = JoistTypeEnum.Start
        Do
          TrimLine(poly, tj.Start, tj.End, TrimModeEnum.Inside, tl, 0.00001)
          If tl.Count > 0 Then
            For Each t In tl
              Dim tj2 = t.ToTranslate(line1Translate2)
              TrimLine(poly, tj2.Start, tj2.End, TrimModeEnum.Inside, tlJoist, 0.00001)
              For Each tj2Joist In tlJoist
                joistLines.Add(New Joist(jt, tj2Joist.ToTranslate(line2Translate2), tj2Joist))
                isClear = True
              Next
              tlJoist.Clear()
            Next
          End If
          tl.Clear()
          tj = tj.ToTranslate(line1Translate1 + line1Translate2)
          If isClear = False Then
            Exit Do
          Else
            isClear = False
            jt = JoistTypeEnum.Middle
          End If
        Loop

        ' The reverse sweep starts at the start line itself and steps by joistCentres the other
        ' way; every joist it makes is typed Start.
        tj = line1
        Do
          TrimLine(poly, tj.Start, tj.End, TrimModeEnum.Inside, tl, 0.00001)
          If tl.Count > 0 Then
            For Each t In tl
              Dim tj1 = t.ToTranslate(line2Translate2)
              TrimLine(poly, tj1.Start, tj1.End, TrimModeEnum.Inside, tlJoist, 0.00001)
              For Each tj1Joist In tlJoist
                joistLines.Add(New Joist(JoistTypeEnum.Start, tj1Joist.ToTranslate(line1Translate2), tj1Joist))
                isClear = True
              Next
              tlJoist.Clear()
            Next
          End If
          tl.Clear()
          tj = tj.ToTranslate(line2Translate1 + line2Translate2)
          If isClear = False Then
            Exit Do
          Else
            isClear = False
          End If
        Loop

      End If

    End Sub

    Public Shared Sub CreateRectJoistLines(floorType As FloorSpecTypeEnum, poly As Poly, joistCentres As Double, joistThickness As Double, joistOrientation As JoistOrientationEnum, joistHorizontalDirection As JoistHorizontalDirectionEnum, joistVerticalDirection As JoistVerticalDirectionEnum, ByRef joistLines As List(Of Joist))

      ' Exit if params are not valid.
      If joistLines Is Nothing Then joistLines = New List(Of Joist)
      joistLines.Clear()
      ' Invalid type or non-positive sizes leave an empty list. The poly is used only for its
      ' extents.
      If floorType = FloorSpecTypeEnum.None OrElse joistCentres <= 0 OrElse joistThickness <= 0 Then Exit Sub

      ' Set some local working parameters.
      Dim ext = poly.GetExtents

      Dim joistLineHalfThickness As Double = joistThickness / 2
      Dim joistLineCentresLessThickness As Double = joistCentres - joistThickness
      Dim eitherSideVec2 As Vec2
      Dim eitherSideMag As Double
      Dim joistLength As Double
      Dim tStart As Point2D, tEnd As Point2D

      ' joistLength is the span the joists are stacked across, and eitherSideMag is half the
      ' extent along each joist, so lines drawn both ways from a mid-edge point reach both sides.
      If joistOrientation = JoistOrientationEnum.Horizontal Then

        eitherSideMag = ext.Width / 2
        joistLength = ext.Height
        If joistHorizontalDirection = JoistHorizontalDirectionEnum.BottomToTop Then
          eitherSideVec2 = Vec2.Up
          tStart = ext.BottomMid
          tEnd = ext.TopMid
        Else
          eitherSideVec2 = Vec2.Down
          tStart = ext.TopMid
          tEnd = ext.BottomMid
        End If
      Else
        'Vertical (Vert) Orientation
        eitherSideMag = ext.Height / 2
        joistLength = ext.Width
        If joistVerticalDirection = JoistVerticalDirectionEnum.LeftToRight Then
          eitherSideVec2 = Vec2.Right
          tStart = ext.LeftMid
          tEnd = ext.RightMid
        Else
          eitherSideVec2 = Vec2.Left
          tStart = ext.RightMid
          tEnd = ext.LeftMid
        End If
      End If

      ' A span no wider than one joist gets no joists.
      If joistLength <= joistThickness Then Exit Sub

      Dim ePerpVec2 = eitherSideVec2.ToInvert

      'Two parallel perpenicular vectors. 1st is the depth of the floor.
      Dim perp1 = ePerpVec2.GetNormal1
      ' perp1 and perp2 point opposite ways along the joist, each half the extent long, so t1 to
      ' t2 crosses the full width or height.
      Dim perp2 = ePerpVec2.GetNormal2
      perp1.SetMagnitude(eitherSideMag)
      perp2.SetMagnitude(eitherSideMag)

      ' Each joist advances the measure point by thickTranslate then centreTranslate, totalling
      ' joistCentres.
      Dim thickTranslate As Vec2 = eitherSideVec2.ToSetMagnitude(joistThickness)
      Dim centreTranslate As Vec2 = eitherSideVec2.ToSetMagnitude(joistCentres - joistThickness)
      Dim centreMeasurePoint As Point2D = tStart
      Dim endMeasurePoint As Point2D = tEnd


      Dim t1 As Point2D, t2 As Point2D, t3 As Point2D, t4 As Point2D
      'Now start using the 2 vectors to create the lines perpendicularly from the CentreMeasurementPoints.


      If floorType = FloorSpecTypeEnum.Suspended Then
        'Create the first Near Joist (Front Joist).
        t1 = centreMeasurePoint.ToTranslate(perp1)
        t2 = centreMeasurePoint.ToTranslate(perp2)
        centreMeasurePoint.Translate(thickTranslate)
        t3 = centreMeasurePoint.ToTranslate(perp1)
        t4 = centreMeasurePoint.ToTranslate(perp2)
        ' After the Start joist on the near edge, the measure point sits joistCentres from that
        ' edge, where the first Middle joist begins.
        centreMeasurePoint.Translate(centreTranslate)
        joistLines.Add(New Joist(JoistTypeEnum.Start, New Line(t1, t2), New Line(t3, t4)))

        ' joistLength now counts the span still free of joists; the End joist below is built from
        ' the far edge back by one thickness.
        joistLength -= joistThickness

        'Create the first Far Joist.
        If joistLength > joistThickness Then
          t1 = endMeasurePoint.ToTranslate(perp1)
          t2 = endMeasurePoint.ToTranslate(perp2)
          'Translate away from the far edge
          endMeasurePoint.Translate(thickTranslate.ToInvert)
          t3 = endMeasurePoint.ToTranslate(perp1)
          t4 = endMeasurePoint.ToTranslate(perp2)
          joistLines.Add(New Joist(JoistTypeEnum.End, New Line(t3, t4), New Line(t1, t2)))
          joistLength -= joistThickness
        End If


      Else

        'Translate the centre measuring point over to the first joist.
        centreMeasurePoint.Translate(centreTranslate)

        t1 = centreMeasurePoint.ToTranslate(perp1)
        t2 = centreMeasurePoint.ToTranslate(perp2)
        t3 = centreMeasurePoint.ToTranslate(perp1)
        t4 = centreMeasurePoint.ToTranslate(perp2)

      End If

      ' Middle joists are added while more than one spacing remains. Suspended example: span 2000,
      ' centres 400, thickness 50 leaves 1900 after both edge joists, giving Middle joists at 400,
      ' 800, 1200 and 1600 with 300 left.
      Do While joistLength > joistLineCentresLessThickness + joistThickness

        If joistLines.Count > MAX_JOIST_LINES Then Exit Do

        t1 = centreMeasurePoint.ToTranslate(perp1)
        t2 = centreMeasurePoint.ToTranslate(perp2)
        centreMeasurePoint.Translate(thickTranslate)
        t3 = centreMeasurePoint.ToTranslate(perp1)
        t4 = centreMeasurePoint.ToTranslate(perp2)
        centreMeasurePoint.Translate(centreTranslate)
        joistLines.Add(New Joist(JoistTypeEnum.Middle, New Line(t1, t2), New Line(t3, t4)))

        joistLength -= joistLineCentresLessThickness
        joistLength -= joistThickness
        ' Rounding to three decimals keeps accumulated floating error from admitting or dropping a
        ' joist at the loop comparison.
        joistLength = Math.Round(joistLength, 3)

      Loop

      ' A leftover larger than one gap gets an extra End joist against the far edge, inset by one
      ' unit, with Line2 on the outer side. In the Suspended example 300 is not above 350, so none
      ' is added.
      If joistLength > joistLineCentresLessThickness Then
        endMeasurePoint.Translate(thickTranslate.ToInvert.ToSetMagnitude(1))
        t1 = endMeasurePoint.ToTranslate(perp1)
        t2 = endMeasurePoint.ToTranslate(perp2)
        'Move the end measure point to allow for the joist on the edge.
        endMeasurePoint.Translate(thickTranslate.ToInvert)
        t3 = endMeasurePoint.ToTranslate(perp1)
        t4 = endMeasurePoint.ToTranslate(perp2)
        joistLines.Add(New Joist(JoistTypeEnum.End, New Line(t3, t4), New Line(t1, t2)))
      End If

      If floorType = FloorSpecTypeEnum.BeamBlock AndAlso joistLines.Count > 1 Then
        ' BeamBlock only: the last joist is re-placed relative to the one before it. A leftover
        ' that just produced an End joist counts as zero here.
        If joistLength > joistLineCentresLessThickness Then joistLength = 0

        Dim joist1 = joistLines.Last
        Dim joist2 = joistLines(joistLines.Count - 2)
        ' Example: span 2000, centres 400, thickness 50 gives Middle joists at 350, 750, 1150 and
        ' 1550 and an End joist with Line2 at 1999; tdist is (399 + 0) / 2 = 199.5, so the last
        ' joist becomes the 1550 one shifted 224.5, with edges at 1774.5 and 1824.5.
        Dim tdist = (joist1.Line2.Start.Distance(joist2.Line2.Start) + joistLength) / 2
        eitherSideVec2.SetMagnitude(tdist + joistLineHalfThickness)

        ' Fields are set directly rather than through Move, so every derived member (centre
        ' points, centre line, Poly) is rebuilt here to stay consistent with the new edges.
        joist1.JoistCentrePointStart = joist2.JoistCentrePointStart.ToTranslate(eitherSideVec2)
        joist1.JoistCentrePointEnd = joist2.JoistCentrePointEnd.ToTranslate(eitherSideVec2)
        joist1.CentreLine = New Line(joist1.JoistCentrePointStart, joist1.JoistCentrePointEnd)
        joist1.Line1 = joist2.Line1.ToTranslate(eitherSideVec2)
        joist1.Line2 = joist2.Line2.ToTranslate(eitherSideVec2)
        joist1.Poly = New Poly({joist1.Line1.Start, joist1.Line1.End, joist1.Line2.End, joist1.Line2.Start})
      End If

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' A joist is the strip between two parallel edges; its centre points, centre line and outline
  ''' Poly are derived from Line1 and Line2 and must be rebuilt whenever either changes.
  ''' </summary>
  Public Class Joist

    Public Property JoistType As JoistTypeEnum
    Public Property Line1 As Line
    Public Property Line2 As Line
    Public Property CentreLine As Line
    Public Property JoistCentrePointStart As Point2D
    Public Property JoistCentrePointEnd As Point2D
    Public Property Poly As Poly

    Public Sub New(joistType As JoistTypeEnum, line1 As Line, line2 As Line)
      Me.JoistType = joistType
      Me.Line1 = line1
      Me.Line2 = line2
      Me.JoistCentrePointStart = (line1.Start + line2.Start) / 2
      Me.JoistCentrePointEnd = (line1.End + line2.End) / 2
      Me.CentreLine = New Line(Me.JoistCentrePointStart, Me.JoistCentrePointEnd)
      ' Corners run Line1 start, Line1 end, Line2 end, Line2 start, which traces the outline
      ' without crossing when both lines run the same way.
      Me.Poly = New Poly({line1.Start, line1.End, line2.End, line2.Start})
    End Sub

    ''' <summary>
    ''' Translates both edges and recomputes every derived member, matching what the constructor
    ''' builds.
    ''' </summary>
    Public Sub Move(v As Vec2)
      Me.Line1 = Me.Line1.ToTranslate(v)
      Me.Line2 = Me.Line2.ToTranslate(v)
      Me.JoistCentrePointStart = (Me.Line1.Start + Me.Line2.Start) / 2
      Me.JoistCentrePointEnd = (Me.Line1.End + Me.Line2.End) / 2
      Me.CentreLine = New Line(Me.JoistCentrePointStart, Me.JoistCentrePointEnd)
      Me.Poly = New Poly({Me.Line1.Start, Me.Line1.End, Me.Line2.End, Me.Line2.Start})

    End Sub

    ''' <summary>
    ''' Copies build new Line objects from the endpoints, so the copy does not share Line instances
    ''' with this joist.
    ''' </summary>
    Public Function Copy() As Joist
      Return New Joist(Me.JoistType, New Line(Me.Line1.Start, Me.Line1.End), New Line(Me.Line2.Start, Me.Line2.End))
    End Function

    Public Function Copy(joistType As JoistTypeEnum) As Joist
      Return New Joist(joistType, New Line(Me.Line1.Start, Me.Line1.End), New Line(Me.Line2.Start, Me.Line2.End))
    End Function

    ''' <summary>
    ''' Used to turn an overlapping joist into an End joist: copies this joist shifted by v, under
    ''' the given type.
    ''' </summary>
    Public Function Copy(joistType As JoistTypeEnum, v As Vec2) As Joist

      Dim newLine1 = Me.Line1.ToTranslate(v)
      Dim newLine2 = Me.Line2.ToTranslate(v)
      Return New Joist(joistType, New Line(newLine1.Start, newLine1.End), New Line(newLine2.Start, newLine2.End))

    End Function

  End Class

End Namespace
