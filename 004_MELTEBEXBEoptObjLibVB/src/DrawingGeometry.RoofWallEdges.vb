' Works out how roof edges relate to walls in plan, for the roof drawing code in DrawingGeometry.
' Segment tests (LinesOverlap, PointsOnSameSide) recognise only identical segments or collinear
' vertical or horizontal ones. On top of them, wall edges whose base sits at the height of a level
' roof edge are collected and cut out of that edge to leave its exposed pieces, and roof edges are
' checked against FloorForRoof outlines. A second path walks each roof polygon edge, finds
' interior walls along it, measures the run of parallel walls joined end to end, and records the
' edge with a cutoff direction. It keeps the polygon's shifted vertices only when exactly one such
' edge survives. Edge arrays are 1-based with index 0 unused, so an upper bound of 0 means empty,
' and the helpers read the shared Surfaces, NumSurfaces and spaces.
Option Strict Off
Option Explicit On

Imports System.Math
Imports MELTEBEX.BEopt.BEoptCommon.Geometry
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
    Inherits MELTEBEX.BEopt.BEoptCommon.DBProjectObject

    ''' <summary>
    ''' Starts from the whole roof edge as one piece and cuts each overlapping wall edge out of it,
    ''' so the result holds the parts not covered by any wall edge. Every branch ends in Exit For,
    ''' so each wall edge trims, splits or drops at most one piece. The result keeps slot 0 unused;
    ''' an upper bound of 0 means the wall edges cover the whole roof edge.
    ''' </summary>
    Private Function RoofSurfaceGetExposedEdges(ByRef EdgeV1 As Vertex, ByRef EdgeV2 As Vertex) As EdgeType()
        '---------------------------------------------------------------------------------
        'RoofSurfaceGetExposedEdges

        'This routine checks of a roof edge overlaps a wall edge which is on the outter
        'polygon of the roof.  If so, then it returns the portions of the roof edge which
        'are exposed.

        'Created 2/11/97
        '---------------------------------------------------------------------------------

        Dim TempRoofWallEdges() As EdgeType
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim WallEdges() As EdgeType

        ' Slot 0 stays unused so the loops run from 1 and an upper bound of 0 means no pieces are
        ' left.
        ReDim TempRoofWallEdges(1)
        TempRoofWallEdges(1) = New EdgeType
        ' Pieces are held as roof points while the MathRoutines tests take Vertex values, hence
        ' the RoofPointToVertex conversion on every comparison below.
        TempRoofWallEdges(1).Vertex(0) = DrawingRendering.VertexToRoofPoint(EdgeV1)
        TempRoofWallEdges(1).Vertex(1) = DrawingRendering.VertexToRoofPoint(EdgeV2)

        ' The wall edges come back in the same 1-based layout; for a sloped roof edge none are
        ' returned, the outer loop does nothing and the whole edge stays exposed.
        WallEdges = RoofEdgeGetOverlappingWallEdges(EdgeV1, EdgeV2)
        For i = 1 To UBound(WallEdges)
            ' A For bound is evaluated once when the loop starts, and the Exit For after every
            ' change keeps removals and appends from upsetting the indices still being walked. A
            ' wall edge that matches no branch leaves the piece alone and the next piece is tried.
            For j = 1 To UBound(TempRoofWallEdges)
                Dim FirstCondition As Boolean
                Dim SecondCondition As Boolean
                ' These two flags ask whether the wall edge's start and end lie inside the current
                ' piece, using MATH_PointBetween rather than the Inclusive form that the branches
                ' below use for piece ends.
                FirstCondition = MathRoutines.MATH_PointBetween(DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0)), DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1)))
                SecondCondition = MathRoutines.MATH_PointBetween(DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1)), DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0)), DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1)))
                If MathRoutines.MATH_EdgesEqual(TempRoofWallEdges(j), WallEdges(i), False) Then
                    'One of the roof edges is equal to the wall 
                    'edge.
                    For k = j To UBound(TempRoofWallEdges) - 1
                        TempRoofWallEdges(k) = TempRoofWallEdges(k + 1)

                    Next  'the wall edge is equal to the roof edge.

                    ' After later pieces are shifted down one slot, shrinking drops the duplicated
                    ' top slot; with one piece left the shift loop runs zero times and only slot 0
                    ' remains.
                    ReDim Preserve TempRoofWallEdges(UBound(TempRoofWallEdges) - 1)
                    Exit For
                ElseIf FirstCondition And Not SecondCondition Then
                    'replace the roof edge that overlaps the wall with
                    'the portion that does not overlap.
                    If MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1))) Then
                        ' Only the wall's start is inside the piece, so the wall runs past one
                        ' piece end; whichever piece end lies on the wall is moved to the wall's
                        ' start, leaving the uncovered stretch.
                        TempRoofWallEdges(j).Vertex(0) = WallEdges(i).Vertex(0)
                    ElseIf MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1))) Then
                        ' Example: piece (0,0)-(10,0) and wall (6,0)-(12,0); the piece end 10 lies
                        ' on the wall, so the piece becomes (0,0)-(6,0).
                        TempRoofWallEdges(j).Vertex(1) = WallEdges(i).Vertex(0)
                    End If
                    Exit For
                ElseIf SecondCondition And Not FirstCondition Then

                    If MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1))) Then
                        ' Mirror of the branch above: only the wall's end is inside the piece, so
                        ' whichever piece end lies on the wall is moved to the wall's end.
                        TempRoofWallEdges(j).Vertex(0) = WallEdges(i).Vertex(1)
                    ElseIf MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1))) Then
                        TempRoofWallEdges(j).Vertex(1) = WallEdges(i).Vertex(1)
                    End If
                    Exit For
                ElseIf FirstCondition And SecondCondition Then
                    'The wall edge fits within the roof edge.  So split 
                    'the roof edge into two parts.
                    Dim SplitPoint As Vertex
                    ' This asks whether the wall's first point lies between its second point and
                    ' the piece start, that is, whether the wall's first point is the end nearer
                    ' the piece start. Example: piece (0,0)-(10,0) and wall (3,0)-(6,0) give
                    ' pieces (0,0)-(3,0) and (6,0)-(10,0).
                    If MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1)), DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0))) Then
                        ' The old piece end is saved before being overwritten, then becomes the
                        ' end of the new piece appended at the top of the array.
                        SplitPoint = DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1))
                        TempRoofWallEdges(j).Vertex(1) = WallEdges(i).Vertex(0)
                        ReDim Preserve TempRoofWallEdges(UBound(TempRoofWallEdges) + 1)
                        TempRoofWallEdges(UBound(TempRoofWallEdges)) = New EdgeType
                        TempRoofWallEdges(UBound(TempRoofWallEdges)).Vertex(0) = WallEdges(i).Vertex(1)
                        TempRoofWallEdges(UBound(TempRoofWallEdges)).Vertex(1) = DrawingRendering.VertexToRoofPoint(SplitPoint)
                    ElseIf MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1)), DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1))) Then
                        ' Here the wall's first point is nearer the piece end: the piece keeps its
                        ' end and starts at that point, and the new piece runs from the wall's
                        ' second point back to the saved piece start. Example: piece (0,0)-(10,0)
                        ' and wall (6,0)-(3,0) give (6,0)-(10,0) and (3,0)-(0,0), the latter
                        ' stored in reverse.
                        SplitPoint = DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0))
                        TempRoofWallEdges(j).Vertex(0) = WallEdges(i).Vertex(0)
                        ReDim Preserve TempRoofWallEdges(UBound(TempRoofWallEdges) + 1)
                        TempRoofWallEdges(UBound(TempRoofWallEdges)) = New EdgeType
                        TempRoofWallEdges(UBound(TempRoofWallEdges)).Vertex(0) = WallEdges(i).Vertex(1)
                        TempRoofWallEdges(UBound(TempRoofWallEdges)).Vertex(1) = DrawingRendering.VertexToRoofPoint(SplitPoint)
                    End If
                    Exit For
                ElseIf MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1))) And MathRoutines.MATH_PointBetweenInclusive(DrawingRendering.RoofPointToVertex(TempRoofWallEdges(j).Vertex(1)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(0)), DrawingRendering.RoofPointToVertex(WallEdges(i).Vertex(1))) Then
                    'The wall edge covers the whole roof edge piece.
                    For k = j To UBound(TempRoofWallEdges) - 1
                        ' Reached only when neither wall end is strictly inside the piece yet both
                        ' piece ends lie on the wall; removal works as in the equal-edge case.
                        TempRoofWallEdges(k) = TempRoofWallEdges(k + 1)
                    Next
                    ReDim Preserve TempRoofWallEdges(UBound(TempRoofWallEdges) - 1)
                    Exit For
                End If
            Next j
        Next i


        ' The result takes the working array's upper bound, slot 0 included, so callers use the
        ' same 1-based layout.
        ReDim RoofSurfaceGetExposedEdges(UBound(TempRoofWallEdges))
        Utility.EdgeTypeArrayDeepCopy(TempRoofWallEdges, RoofSurfaceGetExposedEdges)

    End Function

    ''' <summary>
    ''' Collects, as roof points, the edges of surfaces of type 0 that lie at the roof edge's height
    ''' and overlap it in plan. Only a level roof edge qualifies. Only surface edges whose two ends
    ''' both sit at that surface's lowest z are tested, and heights are compared after rounding to 3
    ''' decimals. Returns a 1-based array whose upper bound is 0 when nothing overlaps.
    ''' </summary>
    Private Function RoofEdgeGetOverlappingWallEdges(ByRef EdgeV1 As Vertex, ByRef EdgeV2 As Vertex) As EdgeType()
        '---------------------------------------------------------------------------------
        'RoofEdgeGetOverlappingWallEdges

        'This routine checks of a roof edge overlaps a wall edge which is on the outter
        'polygon of the roof.

        'Created 2/11/97
        '---------------------------------------------------------------------------------

        ReDim RoofEdgeGetOverlappingWallEdges(0)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim WallEdgeZcoord As Double
        Dim TempWallEdges() As EdgeType

        ReDim TempWallEdges(0)

        ' Heights that differ only past the third decimal count as equal; a sloped roof edge exits
        ' here with just the placeholder slot.
        If Round(EdgeV1.z, 3) <> Round(EdgeV2.z, 3) Then Exit Function

        For j = 0 To NumSurfaces - 1
            If Surfaces(j).SurfaceType = 0 Then
                ' Only surfaces whose lowest point matches the roof edge height are searched
                ' further.
                WallEdgeZcoord = GetSurfaceLowestZcoord(Surfaces(j).Vertices)
                If Round(WallEdgeZcoord, 3) = Round(EdgeV1.z, 3) Then


                    For i = 0 To Surfaces(j).NumVertices - 1
                        ' k wraps to 0 for the last vertex so the closing edge is tested too; with
                        ' 4 vertices, i = 3 pairs with k = 0.
                        k = (i + 1) Mod Surfaces(j).NumVertices

                        If Round(Surfaces(j).Vertices(i).z, 3) = Round(WallEdgeZcoord, 3) And Round(Surfaces(j).Vertices(k).z, 3) = Round(WallEdgeZcoord, 3) Then

                            ' LinesOverlap accepts only identical segments or collinear vertical
                            ' or horizontal ones, so a slanted wall edge is collected only when it
                            ' matches the roof edge exactly.
                            If LinesOverlap(Surfaces(j).Vertices(i), Surfaces(j).Vertices(k), EdgeV1, EdgeV2) Then

                                ReDim Preserve TempWallEdges(UBound(TempWallEdges) + 1)
                                TempWallEdges(UBound(TempWallEdges)) = New EdgeType
                                TempWallEdges(UBound(TempWallEdges)).Vertex(0) = DrawingRendering.VertexToRoofPoint(Surfaces(j).Vertices(i))
                                TempWallEdges(UBound(TempWallEdges)).Vertex(1) = DrawingRendering.VertexToRoofPoint(Surfaces(j).Vertices(k))
                            End If
                        End If

                    Next 'a wall edge. (k) coordinate = lowest (z)
                End If
            End If
        Next

        ReDim RoofEdgeGetOverlappingWallEdges(UBound(TempWallEdges))
        Utility.EdgeTypeArrayDeepCopy(TempWallEdges, RoofEdgeGetOverlappingWallEdges)

    End Function

    ''' <summary>
    ''' True when RoofEdgeGetOverlappingWallEdges returns anything past the unused slot 0; a sloped
    ''' roof edge always gives False.
    ''' </summary>
    Private Function RoofEdgeOverlapsWallEdge(ByRef EdgeV1 As Vertex, ByRef EdgeV2 As Vertex) As Boolean
        '---------------------------------------------------------------------------------
        'RoofEdgeOverlapsWallEdge

        'This routine checks of a roof edge overlaps a wall edge which is on the outter
        'polygon of the roof.

        'Created 2/11/97
        '---------------------------------------------------------------------------------

        Dim RoofEdgeOverlapsWall As Boolean
        Dim WallEdges() As EdgeType

        RoofEdgeOverlapsWall = False
        WallEdges = RoofEdgeGetOverlappingWallEdges(EdgeV1, EdgeV2)
        If UBound(WallEdges) > 0 Then
            RoofEdgeOverlapsWall = True
        End If

        RoofEdgeOverlapsWallEdge = RoofEdgeOverlapsWall

    End Function
    ''' <summary>
    ''' Tests the roof edge against each FloorForRoof surface on the given level and returns True at
    ''' the first whose outer polygon holds it, as judged by EdgeIsOnOutterPolygon; no such surface,
    ''' or no match, gives False.
    ''' </summary>
    Private Function RoofEdgeOnOutterPolygon(ByRef EdgeV1 As Vertex, ByRef EdgeV2 As Vertex, ByVal Level As Integer) As Boolean
        '---------------------------------------------------------------------------------
        'RoofEdgeOnOutterPolygon

        'This routine checks if a roof edge lies on the roofs outter polygon.

        'Created 2/11/97
        '---------------------------------------------------------------------------------

        Dim i As Integer
        Dim RoofEdge3dt As EdgeType
        Dim RoofEdgeOnEdge As Boolean

        RoofEdgeOnEdge = False
        RoofEdge3dt = New EdgeType


        For i = 0 To NumSurfaces - 1


            If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorForRoof AndAlso Surfaces(i).SurfaceLevel = Level Then

                RoofEdgeOnEdge = False

                RoofEdge3dt.Vertex(0) = DrawingRendering.VertexToRoofPoint(EdgeV1)
                RoofEdge3dt.Vertex(1) = DrawingRendering.VertexToRoofPoint(EdgeV2)
                ' Both ends take the floor's first vertex z so only the plan position of the roof
                ' edge decides the test; x and y are rebuilt from EdgeV1 and EdgeV2 on every pass,
                ' so one surface's z never carries over to the next.
                RoofEdge3dt.Vertex(0).Z = Surfaces(i).Vertices(0).z
                RoofEdge3dt.Vertex(1).Z = Surfaces(i).Vertices(0).z
                If EdgeIsOnOutterPolygon(RoofEdge3dt, Surfaces(i)) Then
                    'a roof surface
                    RoofEdgeOnEdge = True
                    Exit For
                End If

            End If
        Next

        RoofEdgeOnOutterPolygon = RoofEdgeOnEdge

    End Function

    ''' <summary>
    ''' Reports overlap only for segments that are identical in either direction or lie on one
    ''' shared vertical or horizontal line; any other pair, crossing slanted lines included, gives
    ''' False. Segments that only touch end to end, or are collinear but apart, do not count.
    ''' </summary>
    Private Function LinesOverlap(ByRef Line1Vertex1 As Vertex, ByRef Line1Vertex2 As Vertex, ByRef Line2Vertex1 As Vertex, ByRef Line2Vertex2 As Vertex) As Boolean
        '---------------------------------------------------------------------------------
        'LinesOverlap

        'This routine checks if line 1 overlaps line 2.

        'Created 2/7/97
        '---------------------------------------------------------------------------------

        Dim LinesOverlapFlag As Boolean

        LinesOverlapFlag = False


        If (MathRoutines.MATH_PointsEqual(Line1Vertex1, Line2Vertex1, True) And MathRoutines.MATH_PointsEqual(Line1Vertex2, Line2Vertex2, True)) Or _
        (MathRoutines.MATH_PointsEqual(Line1Vertex1, Line2Vertex2, True) And MathRoutines.MATH_PointsEqual(Line1Vertex2, Line2Vertex1, True)) Then
            LinesOverlapFlag = True
        Else
            ' All four points must share an x (vertical) or a y (horizontal) exactly; unlike the
            ' endpoint checks, there is no tolerance here.
            If (Line1Vertex1.x = Line1Vertex2.x And Line1Vertex1.x = Line2Vertex1.x And Line1Vertex1.x = Line2Vertex2.x) Or _
            (Line1Vertex1.y = Line1Vertex2.y And Line1Vertex1.y = Line2Vertex1.y And Line1Vertex1.y = Line2Vertex2.y) Then

                ' With a shared endpoint the segments overlap only if their other ends lie on the
                ' same side of it. Example: (0,0)-(5,0) and (5,0)-(8,0) share (5,0), but 0 and 8
                ' lie on opposite sides, so they only touch.
                If MathRoutines.MATH_PointsEqual(Line1Vertex1, Line2Vertex1, True) Then
                    If PointsOnSameSide(Line1Vertex1, Line1Vertex2, Line2Vertex2) Then
                        LinesOverlapFlag = True
                    End If
                ElseIf MathRoutines.MATH_PointsEqual(Line1Vertex1, Line2Vertex2, True) Then
                    If PointsOnSameSide(Line1Vertex1, Line1Vertex2, Line2Vertex1) Then
                        LinesOverlapFlag = True
                    End If
                ElseIf MathRoutines.MATH_PointsEqual(Line1Vertex2, Line2Vertex1, True) Then
                    If PointsOnSameSide(Line1Vertex2, Line1Vertex1, Line2Vertex2) Then
                        LinesOverlapFlag = True
                    End If
                ElseIf MathRoutines.MATH_PointsEqual(Line1Vertex2, Line2Vertex2, True) Then
                    If PointsOnSameSide(Line1Vertex2, Line1Vertex1, Line2Vertex1) Then
                        LinesOverlapFlag = True
                    End If
                Else
                    ' With no shared endpoint they overlap when any endpoint lies strictly inside
                    ' the other segment, which also covers one segment lying wholly within the
                    ' other; (0,0)-(10,0) and (3,0)-(6,0) match on the third test.
                    If MathRoutines.MATH_PointBetween(Line1Vertex1, Line2Vertex1, Line2Vertex2) Then
                        LinesOverlapFlag = True
                    ElseIf MathRoutines.MATH_PointBetween(Line1Vertex2, Line2Vertex1, Line2Vertex2) Then
                        LinesOverlapFlag = True
                    ElseIf MathRoutines.MATH_PointBetween(Line2Vertex1, Line1Vertex1, Line1Vertex2) Then
                        LinesOverlapFlag = True
                    ElseIf MathRoutines.MATH_PointBetween(Line2Vertex2, Line1Vertex1, Line1Vertex2) Then
                        LinesOverlapFlag = True
                    End If
                End If
            End If
        End If

        LinesOverlap = LinesOverlapFlag
    End Function

    ''' <summary>
    ''' Works only on vertical or horizontal triples: with a shared x it compares y, and with a
    ''' shared y it compares x. Comparisons are strict, so a point equal to StartPoint, or a
    ''' non-aligned triple, gives False. Example: start (5,0) with (7,0) and (8,0) gives True, while
    ''' (0,0) and (8,0) give False.
    ''' </summary>
    Private Function PointsOnSameSide(ByRef StartPoint As Vertex, ByRef Point1 As Vertex, ByRef Point2 As Vertex) As Boolean
        '---------------------------------------------------------------------------------
        'PointsOnSameSide

        'This routine checks if the two points are both on the same side of the Start
        'Point.

        'Created 3/2/97
        '---------------------------------------------------------------------------------


        PointsOnSameSide = False

        If StartPoint.x = Point1.x And StartPoint.x = Point2.x Then

            If Point1.y > StartPoint.y And Point2.y > StartPoint.y Then
                PointsOnSameSide = True
            ElseIf Point1.y < StartPoint.y And Point2.y < StartPoint.y Then
                PointsOnSameSide = True
            End If

        ElseIf StartPoint.y = Point1.y And StartPoint.y = Point2.y Then

            If Point1.x > StartPoint.x And Point2.x > StartPoint.x Then
                PointsOnSameSide = True
            ElseIf Point1.x < StartPoint.x And Point2.x < StartPoint.x Then
                PointsOnSameSide = True
            End If

        End If

    End Function
    ''' <summary>
    ''' Sums the plan length of wall WallNum and of each wall that continues it end to end: same
    ''' level, exterior space not Outside, parallel azimuth, and sharing an endpoint with a current
    ''' end of the run. Only the edge from vertex 0 to vertex 1 of each wall is measured. Vertex1
    ''' and Vertex2 seed the two run ends, and working copies move as walls are added.
    ''' </summary>
    Private Function GetLengthOfAdjacentWalls(ByVal WallNum As Integer, ByRef Vertex1 As Vertex, ByRef Vertex2 As Vertex) As Single
        '---------------------------------------------------------------------------------
        'GetLengthOfAdjacentWalls

        'This routine returns the length of a wall and all walls that are adjacent to it.
        '---------------------------------------------------------------------------------

        Dim i As Integer
        Dim WallEdgeUsed() As Boolean
        Dim WallFound As Boolean
        Dim LenOfAdjWall As Single

        Dim newVertex1 As Vertex
        Dim newVertex2 As Vertex

        ' One flag per surface number so each wall joins the run at most once; WallNum is flagged
        ' first so it is not counted twice.
        ReDim WallEdgeUsed(NumSurfaces)

        WallEdgeUsed(WallNum) = True
        With Surfaces(WallNum)
            LenOfAdjWall = MathRoutines.MATH_GetLengthOfLine(.Vertices(0).x, .Vertices(0).y, .Vertices(1).x, .Vertices(1).y)
        End With

        newVertex1 = Vertex1
        newVertex2 = Vertex2

        Do

            WallFound = False

            For i = 0 To NumSurfaces - 1

                If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                    If Surfaces(i).SurfaceLevel = Surfaces(WallNum).SurfaceLevel Then

                        If spaces(Surfaces(i).SpaceExterior).SpaceType <> Space.SpaceTypeEnum.Outside Then
                            If Not WallEdgeUsed(i) Then

                                ' Mod 180 treats walls facing opposite ways as parallel, so 90 and
                                ' 270 both give 90; a parallel wall sharing an endpoint with the
                                ' run lies on its line.
                                If Surfaces(i).SurfaceAzimuth Mod 180 = Surfaces(WallNum).SurfaceAzimuth Mod 180 Then

                                    With Surfaces(i)

                                        ' Whichever run end the wall touches moves to the wall's
                                        ' other vertex, so the run grows by one wall; only the
                                        ' first matching end is used.
                                        If MathRoutines.MATH_PointsEqual(.Vertices(0), newVertex1, False) Then
                                            newVertex1 = .Vertices(1)
                                            WallFound = True
                                        ElseIf MathRoutines.MATH_PointsEqual(.Vertices(1), newVertex1, False) Then
                                            newVertex1 = .Vertices(0)
                                            WallFound = True
                                        ElseIf MathRoutines.MATH_PointsEqual(.Vertices(0), newVertex2, False) Then
                                            newVertex2 = .Vertices(1)
                                            WallFound = True
                                        ElseIf MathRoutines.MATH_PointsEqual(.Vertices(1), newVertex2, False) Then
                                            newVertex2 = .Vertices(0)
                                            WallFound = True
                                        End If

                                        If WallFound Then
                                            WallEdgeUsed(i) = True
                                            LenOfAdjWall = CSng(LenOfAdjWall + MathRoutines.MATH_GetLengthOfLine(.Vertices(0).x, .Vertices(0).y, .Vertices(1).x, .Vertices(1).y))
                                        End If

                                    End With

                                End If
                            End If
                        End If
                    End If
                End If
                ' After each addition the scan restarts from surface 0, since the moved ends may
                ' now touch a wall already passed; a full pass without a match ends the loop.
                ' Example: walls (0,0)-(10,0) and (10,0)-(15,0) give 10 + 5 = 15.
                If WallFound Then Exit For
            Next
        Loop While WallFound

        GetLengthOfAdjacentWalls = LenOfAdjWall

    End Function

    ''' <summary>
    ''' For the roof polygon edge from Vertex1 to Vertex2, finds walls on the level with neither
    ''' side Outside that overlap it, measures their joined run, and records the edge through
    ''' AddAdajcentWallToArray. The matching entries of newVertices are moved 500 units along x
    ''' and/or y, away from the vertex before Vertex1, while the tests read RoofPoly.Vertices.
    ''' </summary>
    Private Sub RoofPolyAdjacentToWall(ByRef RoofPoly As Surface, ByRef LevelNum As Short, ByRef Vertex1 As Integer, ByRef Vertex2 As Integer, ByRef AdjacentWallEdges() As EdgeType, ByRef AdjacentWallCutoffX() As Short, ByRef AdjacentWallCutoffY() As Short, ByRef AdjacentWallEdgeLen() As Single, ByRef newVertices() As Vertex)
        '---------------------------------------------------------------------------------
        'RoofPolyAdjacentToWall

        'This routine checks if the roof polygon has two adjacent wall vertices which
        'are adjacent to a wall.

        '---------------------------------------------------------------------------------

        Dim i As Integer
        Dim VertexAdjToVertex1 As Integer
        Dim LenOfWallAdjToRoof As Single
        Dim AdjWallCutoffX As Short
        Dim AdjWallCutoffY As Short

        For i = 0 To NumSurfaces - 1
            If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall And Not spaces(Surfaces(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.Outside And Not spaces(Surfaces(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside Then
                If Surfaces(i).SurfaceLevel = LevelNum Then
                    If LinesOverlap(Surfaces(i).Vertices(0), Surfaces(i).Vertices(1), RoofPoly.Vertices(Vertex1), RoofPoly.Vertices(Vertex2)) Then

                        LenOfWallAdjToRoof = GetLengthOfAdjacentWalls(i, Surfaces(i).Vertices(0), Surfaces(i).Vertices(1))

                        ' Index of the vertex before Vertex1, wrapping: with Vertex1 = 0 and 4
                        ' vertices it is (0 - 1 + 4) Mod 4 = 3.
                        VertexAdjToVertex1 = (Vertex1 - 1 + RoofPoly.NumVertices) Mod RoofPoly.NumVertices

                        ' The cutoff sign follows the move: +1 when the previous vertex has the
                        ' smaller x and both vertices move toward larger x, -1 for the reverse; an
                        ' equal x leaves x unchanged and records nothing on that axis.
                        If RoofPoly.Vertices(VertexAdjToVertex1).x < RoofPoly.Vertices(Vertex1).x Then
                            newVertices(Vertex1).x = newVertices(Vertex1).x + 500
                            newVertices(Vertex2).x = newVertices(Vertex2).x + 500
                            AdjWallCutoffX = 1
                            AdjWallCutoffY = 0
                            AddAdajcentWallToArray(RoofPoly, Vertex1, Vertex2, AdjWallCutoffX, AdjWallCutoffY, LenOfWallAdjToRoof, AdjacentWallEdges, AdjacentWallCutoffX, AdjacentWallCutoffY, AdjacentWallEdgeLen)
                        ElseIf RoofPoly.Vertices(VertexAdjToVertex1).x > RoofPoly.Vertices(Vertex1).x Then
                            newVertices(Vertex1).x = newVertices(Vertex1).x - 500
                            newVertices(Vertex2).x = newVertices(Vertex2).x - 500
                            AdjWallCutoffX = -1
                            AdjWallCutoffY = 0
                            AddAdajcentWallToArray(RoofPoly, Vertex1, Vertex2, AdjWallCutoffX, AdjWallCutoffY, LenOfWallAdjToRoof, AdjacentWallEdges, AdjacentWallCutoffX, AdjacentWallCutoffY, AdjacentWallEdgeLen)
                        End If

                        ' The y test runs independently of the x test, so a previous vertex that
                        ' differs in both x and y moves the edge on both axes and records two
                        ' entries, one per axis.
                        If RoofPoly.Vertices(VertexAdjToVertex1).y < RoofPoly.Vertices(Vertex1).y Then
                            newVertices(Vertex1).y = newVertices(Vertex1).y + 500
                            newVertices(Vertex2).y = newVertices(Vertex2).y + 500
                            AdjWallCutoffX = 0
                            AdjWallCutoffY = 1
                            AddAdajcentWallToArray(RoofPoly, Vertex1, Vertex2, AdjWallCutoffX, AdjWallCutoffY, LenOfWallAdjToRoof, AdjacentWallEdges, AdjacentWallCutoffX, AdjacentWallCutoffY, AdjacentWallEdgeLen)
                        ElseIf RoofPoly.Vertices(VertexAdjToVertex1).y > RoofPoly.Vertices(Vertex1).y Then
                            newVertices(Vertex1).y = newVertices(Vertex1).y - 500
                            newVertices(Vertex2).y = newVertices(Vertex2).y - 500
                            AdjWallCutoffX = 0
                            AdjWallCutoffY = -1
                            AddAdajcentWallToArray(RoofPoly, Vertex1, Vertex2, AdjWallCutoffX, AdjWallCutoffY, LenOfWallAdjToRoof, AdjacentWallEdges, AdjacentWallCutoffX, AdjacentWallCutoffY, AdjacentWallEdgeLen)
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs RoofPolyAdjacentToWall over every polygon edge, gathering adjacent wall edges, cutoff
    ''' directions, run lengths and shifted vertex positions. RoofPoly takes the shifted vertices
    ''' only when exactly one adjacent edge was recorded and its length does not exceed the wall run
    ''' along it; otherwise the three output arrays are reset to the placeholder slot. Those arrays
    ''' must be allocated and parallel on entry, since entries are appended with ReDim Preserve.
    ''' </summary>
    Private Sub RenderObject_RoofPolyModifyForAdjacentWalls(ByRef RoofPoly As Surface, ByRef LevelNum As Short, ByRef AdjacentWallEdges() As EdgeType, ByRef AdjacentWallCutoffX() As Short, ByRef AdjacentWallCutoffY() As Short)
        '---------------------------------------------------------------------------------
        'RenderObject_RoofPolyModifyForAdjacentWalls

        'This routine adjusts the roof poly to account for walls adjacent to the roof

        'Created 2/20/97
        '---------------------------------------------------------------------------------

        Dim i As Integer
        Dim k As Integer
        Dim newVertices() As Vertex

        'stores the perimeter-length of adjacent-walls so that it can be compared with perimeter of roof polgon.
        'If length of adjacent-walls is less then that of roof polygon then this perimter is used to draw
        'roof-faces.
        Dim AdjWallPerimeter() As Single
        ' Starts with the placeholder slot 0, like the edge arrays, so appended run lengths share
        ' indices with the appended edges.
        ReDim AdjWallPerimeter(0)

        ' Moves are written into newVertices while RoofPolyAdjacentToWall keeps reading
        ' RoofPoly.Vertices for its overlap and direction tests across all edges.
        ReDim newVertices(UBound(RoofPoly.Vertices))
        Array.Copy(RoofPoly.Vertices, newVertices, RoofPoly.Vertices.Length)

        For i = 0 To RoofPoly.NumVertices - 1
            ' k wraps to 0 so the closing edge from the last vertex back to the first is also
            ' checked.
            k = (i + 1) Mod RoofPoly.NumVertices
            RoofPolyAdjacentToWall(RoofPoly, LevelNum, i, k, AdjacentWallEdges, AdjacentWallCutoffX, AdjacentWallCutoffY, AdjWallPerimeter, newVertices)
        Next 'a polyedge
        'walls found!
        If UBound(AdjacentWallEdges) = 1 Then
            ' Example: a recorded edge 8 long with a wall run of 12 passes (8 <= 12) and the
            ' shifted vertices are kept; a run of 6 fails and everything is reset.
            If (CSng(MathRoutines.MATH_GetLengthOfLine(AdjacentWallEdges(1).Vertex(0).X, AdjacentWallEdges(1).Vertex(0).Y, AdjacentWallEdges(1).Vertex(1).X, AdjacentWallEdges(1).Vertex(1).Y)) <= AdjWallPerimeter(1)) Then
                Array.Copy(newVertices, RoofPoly.Vertices, newVertices.Length)
                Exit Sub
            End If
        End If

        ' Reached with zero, several or a too-long adjacent edge: the arrays return to the
        ' placeholder so callers see no adjacent walls, and newVertices is not copied into
        ' RoofPoly.
        ReDim AdjacentWallEdges(0)
        ReDim AdjacentWallCutoffX(0)
        ReDim AdjacentWallCutoffY(0)

    End Sub

    ''' <summary>
    ''' Records a roof edge with its cutoff direction and wall run length, or widens an existing
    ''' entry with the same nonzero cutoff on the same vertical line (x cutoff) or horizontal line
    ''' (y cutoff). All four arrays grow together so one index names the same entry in each, and
    ''' index 0 is skipped.
    ''' </summary>
    Private Sub AddAdajcentWallToArray(ByRef RoofPoly As Surface, ByVal VertexNum1 As Integer, ByVal VertexNum2 As Integer, ByRef WallCutoffX As Short, ByRef WallCutoffY As Short, ByRef WallLen As Single, ByRef AdjacentWallEdges() As EdgeType, ByRef AdjacentWallCutoffX() As Short, ByRef AdjacentWallCutoffY() As Short, ByRef AdjacentWallEdgeLen() As Single)
        '---------------------------------------------------------------------------------
        'AddAdajcentWallToArray

        'Adds a wall to the adjacent wall array. It checks if the adjacent wall is already
        'in the array.

        '---------------------------------------------------------------------------------

        Dim i As Integer
        Dim EdgePoint As Integer

        For i = 1 To UBound(AdjacentWallEdges)
            If AdjacentWallCutoffX(i) = WallCutoffX And WallCutoffX <> 0 Then

                If RoofPoly.Vertices(VertexNum1).x = RoofPoly.Vertices(VertexNum2).x And RoofPoly.Vertices(VertexNum1).x = AdjacentWallEdges(i).Vertex(0).X And RoofPoly.Vertices(VertexNum1).x = AdjacentWallEdges(i).Vertex(1).X Then
                    'wall is already in adjacent edge array. Just change the Y values
                    'so that they encompass both.
                    Dim MergedMinY As Single = CSng(Min(Min(Min(AdjacentWallEdges(i).Vertex(0).Y, AdjacentWallEdges(i).Vertex(1).Y), RoofPoly.Vertices(VertexNum1).y), RoofPoly.Vertices(VertexNum2).y))
                    AdjacentWallEdges(i).Vertex(1).Y = CSng(Max(Max(Max(AdjacentWallEdges(i).Vertex(0).Y, AdjacentWallEdges(i).Vertex(1).Y), RoofPoly.Vertices(VertexNum1).y), RoofPoly.Vertices(VertexNum2).y))
                    AdjacentWallEdges(i).Vertex(0).Y = MergedMinY
                    Exit Sub
                End If


            ElseIf AdjacentWallCutoffY(i) = WallCutoffY And WallCutoffY <> 0 Then

                If RoofPoly.Vertices(VertexNum1).y = RoofPoly.Vertices(VertexNum2).y And RoofPoly.Vertices(VertexNum1).y = AdjacentWallEdges(i).Vertex(0).Y And RoofPoly.Vertices(VertexNum1).y = AdjacentWallEdges(i).Vertex(1).Y Then
                    'wall is already in adjacent edge array.  Just change the X values
                    'so that they encompass both.
                    Dim MergedMinX As Single = CSng(Min(Min(Min(AdjacentWallEdges(i).Vertex(0).X, AdjacentWallEdges(i).Vertex(1).X), RoofPoly.Vertices(VertexNum1).x), RoofPoly.Vertices(VertexNum2).x))
                    AdjacentWallEdges(i).Vertex(1).X = CSng(Max(Max(Max(AdjacentWallEdges(i).Vertex(0).X, AdjacentWallEdges(i).Vertex(1).X), RoofPoly.Vertices(VertexNum1).x), RoofPoly.Vertices(VertexNum2).x))
                    AdjacentWallEdges(i).Vertex(0).X = MergedMinX
                    Exit Sub
                End If

            End If
        Next
        ' No entry to merge with, so a new one is appended above the current top index of all four
        ' arrays.
        EdgePoint = UBound(AdjacentWallEdges) + 1
        ReDim Preserve AdjacentWallEdges(EdgePoint)
        AdjacentWallEdges(EdgePoint) = New EdgeType
        ReDim Preserve AdjacentWallEdgeLen(EdgePoint)
        ReDim Preserve AdjacentWallCutoffX(EdgePoint)
        ReDim Preserve AdjacentWallCutoffY(EdgePoint)
        ' Ends come from the unshifted RoofPoly vertices, not from newVertices.
        AdjacentWallEdges(EdgePoint).Vertex(0) = DrawingRendering.VertexToRoofPoint(RoofPoly.Vertices(VertexNum1))
        AdjacentWallEdges(EdgePoint).Vertex(1) = DrawingRendering.VertexToRoofPoint(RoofPoly.Vertices(VertexNum2))
        AdjacentWallEdgeLen(EdgePoint) = WallLen
        AdjacentWallCutoffX(EdgePoint) = WallCutoffX
        AdjacentWallCutoffY(EdgePoint) = WallCutoffY

    End Sub

End Class
