' Reshapes the roof surfaces of a drawing into gables and trims them against walls. A pass runs
' ridge solvers that fill queues of paired vertex moves, fixed points, inserted points, and
' surfaces to add or delete. It then applies those queues in a fixed order: add surfaces, delete
' surfaces (renumbering the indices held in the other queues), insert vertices, move vertices,
' then clean up every touched surface. Each queue keeps slot 0 as a placeholder and is read from
' index 1, so an upper bound of 0 means empty. A moved surface whose vertices all share one x or
' one y becomes a vertical gable wall. Separate routines build roof surfaces from edges, merge
' overlapping disconnected pieces, and clip roofs at adjacent walls.
Partial Public Class DrawingGeometry
    Inherits BEoptCommon.DBProjectObject

#Region "Variables and Properties"

#Region "Roof related variables"

    ''' <summary>
    ''' Appends one column to the move queue and stores two paired moves in it: row 0 gets
    ''' FromPoint1 to ToPoint1, and row 1 gets FromPoint2 to ToPoint2. Both moves carry the same
    ''' surface filter, and the default of -1 lets the move reach every surface that shares the
    ''' vertex.
    ''' </summary>
    Private Sub RenderObject_RoofAddPointsToMoveQueue(ByRef MovePointsQueue(,) As MovePointQueueType, ByRef FromPoint1 As BEoptCommon.Tessellation.Vertex, ByRef ToPoint1 As BEoptCommon.Tessellation.Vertex, ByRef FromPoint2 As BEoptCommon.Tessellation.Vertex, ByRef ToPoint2 As BEoptCommon.Tessellation.Vertex, Optional ByRef ApplyOnlyToSurfaceNum As Short = -1)
        ' ReDim Preserve can only resize the last dimension, so the queue stores each move pair as
        ' a column and keeps the two moves in rows. Starting from the placeholder column, the
        ' first call makes the upper bound 1.
        ReDim Preserve MovePointsQueue(1, UBound(MovePointsQueue, 2) + 1)
        ' The edge object is created only when the new slot has none, so an edge that is already
        ' there is reused and overwritten.
        If MovePointsQueue(0, UBound(MovePointsQueue, 2)).Qedge Is Nothing Then MovePointsQueue(0, UBound(MovePointsQueue, 2)).Qedge = New EdgeType
        With MovePointsQueue(0, UBound(MovePointsQueue, 2)).Qedge
            .Item(0) = DrawingRendering.VertexToRoofPoint(FromPoint1)
            .Item(1) = DrawingRendering.VertexToRoofPoint(ToPoint1)
        End With
        If MovePointsQueue(1, UBound(MovePointsQueue, 2)).Qedge Is Nothing Then MovePointsQueue(1, UBound(MovePointsQueue, 2)).Qedge = New EdgeType
        With MovePointsQueue(1, UBound(MovePointsQueue, 2)).Qedge
            .Item(0) = DrawingRendering.VertexToRoofPoint(FromPoint2)
            .Item(1) = DrawingRendering.VertexToRoofPoint(ToPoint2)
        End With
        ' The filter is compared against surface indices later, which is why
        ' RenderObject_RoofDelSurfaces shifts it down whenever a lower-numbered surface is
        ' removed.
        MovePointsQueue(0, UBound(MovePointsQueue, 2)).QsurfaceNum = ApplyOnlyToSurfaceNum
        MovePointsQueue(1, UBound(MovePointsQueue, 2)).QsurfaceNum = ApplyOnlyToSurfaceNum
    End Sub
    ''' <summary>
    ''' Grows the fixed-point list by two and writes the points into the last two slots; from the
    ''' initial upper bound of 0, they land at 1 and 2, leaving 0 unused.
    ''' </summary>
    Private Sub RenderObject_RoofAddPointsToFixedQueue(ByRef FixedPointsQueue() As BEoptCommon.Tessellation.Vertex, ByRef Point1 As BEoptCommon.Tessellation.Vertex, ByRef Point2 As BEoptCommon.Tessellation.Vertex)
        ReDim Preserve FixedPointsQueue(UBound(FixedPointsQueue) + 2)
        FixedPointsQueue(UBound(FixedPointsQueue) - 1) = Point1
        FixedPointsQueue(UBound(FixedPointsQueue)) = Point2
    End Sub
    ''' <summary>
    ''' Inserts each queued point into every surface that borders the queued edge, placing it
    ''' between that edge's two vertices. The first index returned for each edge end is taken as
    ''' that end's vertex position. Example: ends at 2 and 3 shift vertices 3 and up by one, and the
    ''' point goes in at 3. The closing edge is a special case: with ends 0 and 4 in a 5-vertex
    ''' surface, the point goes in at 5, which is after the last vertex. Each changed surface has
    ''' its area recomputed and is queued for cleanup.
    ''' </summary>
    Private Sub RenderObject_RoofAddVertices(ByRef AddPointsQueue() As AddPointQueueType, ByRef SurfacesToCleanUp() As Short)

        Dim CurrAddPoint As Integer
        Dim EndLine2 As Integer
        Dim Surfaces() As Short
        Dim SurfaceLine1(), SurfaceLine2() As Short
        Dim x As Integer
        ' This usually equals LargerEndNum, except for the wrap-around edge between the last
        ' vertex and vertex 0.
        Dim WhereToInsertPoint As Integer
        Dim LargerEndNum As Short
        Dim WallEndPoints(1) As Short

10:     For CurrAddPoint = 1 To UBound(AddPointsQueue)
20:         With AddPointsQueue(CurrAddPoint)

30:             Surfaces = GetSurfacesAdjacentToEdge(DrawingRendering.RoofPointToVertex(.Qedge.Item(0)), DrawingRendering.RoofPointToVertex(.Qedge.Item(1)), -1, Me.Surfaces)

40:             For x = 1 To UBound(Surfaces)

50:                 SurfaceLine1 = GetEndPointsOfLineVertexIsOn(Me.Surfaces(Surfaces(x)).Vertices, DrawingRendering.RoofPointToVertex(.Qedge.Item(0)))
60:                 Debug.Assert(UBound(SurfaceLine1) = 1)
70:                 SurfaceLine2 = GetEndPointsOfLineVertexIsOn(Me.Surfaces(Surfaces(x)).Vertices, DrawingRendering.RoofPointToVertex(.Qedge.Item(1)))
80:                 Debug.Assert(UBound(SurfaceLine2) = 1)

90:                 WallEndPoints(0) = SurfaceLine1(0)
100:                WallEndPoints(1) = SurfaceLine2(0)
110:                LargerEndNum = Math.Max(WallEndPoints(0), WallEndPoints(1))
120:                If Math.Min(WallEndPoints(0), WallEndPoints(1)) = 0 AndAlso LargerEndNum = Me.Surfaces(Surfaces(x)).NumVertices - 1 Then
130:                    WhereToInsertPoint = LargerEndNum + 1
140:                Else
150:                    WhereToInsertPoint = LargerEndNum
                    End If

160:                Me.Surfaces(Surfaces(x)).NumVertices += 1
170:                ReDim Preserve Me.Surfaces(Surfaces(x)).Vertices(Me.Surfaces(Surfaces(x)).NumVertices - 1)
180:                For EndLine2 = Me.Surfaces(Surfaces(x)).NumVertices - 1 To LargerEndNum + 1 Step -1
190:                    Me.Surfaces(Surfaces(x)).Vertices(EndLine2) = Me.Surfaces(Surfaces(x)).Vertices(EndLine2 - 1)
200:                Next
210:                Me.Surfaces(Surfaces(x)).Vertices(WhereToInsertPoint) = .Qpoint
220:                UpdateSurfaceArea(Me.Surfaces(Surfaces(x)))

230:                RenderObject_RoofAddSurfaceNumToCleanUp(Surfaces(x), SurfacesToCleanUp)

240:            Next

            End With
250:    Next

    End Sub
    ''' <summary>
    ''' Removes each queued surface by index. Removing a surface shifts every later index down by
    ''' one, so StartingRoofNum, the cleanup list and the move filters are lowered when they sit
    ''' above the removed index. A filter of -1 is never greater than an index, so unfiltered moves
    ''' stay unfiltered.
    ''' </summary>
    Private Sub RenderObject_RoofDelSurfaces(ByRef DelSurfacesQueue() As Integer, ByRef StartingRoofNum As Integer, ByRef SurfacesToCleanUp() As Short, ByRef MovePointsQueue(,) As MovePointQueueType)
        Dim x, y As Integer

10:     For x = 1 To UBound(DelSurfacesQueue)

            ' Adjust StartingRoofNum as necessary
20:         If StartingRoofNum > DelSurfacesQueue(x) Then StartingRoofNum -= 1

            ' Remove the surface from the array
30:         RemoveSurface(DelSurfacesQueue(x))

            ' Adjust SurfacesToCleanUp as necessary
40:         For y = 1 To UBound(SurfacesToCleanUp)
50:             If SurfacesToCleanUp(y) > DelSurfacesQueue(x) Then SurfacesToCleanUp(y) -= 1S
            Next

            ' Adjust MovePointsQueue as necessary
60:         For y = 1 To UBound(MovePointsQueue, 2)
70:             If MovePointsQueue(0, y).QsurfaceNum > DelSurfacesQueue(x) Then MovePointsQueue(0, y).QsurfaceNum -= 1S
80:             If MovePointsQueue(1, y).QsurfaceNum > DelSurfacesQueue(x) Then MovePointsQueue(1, y).QsurfaceNum -= 1S
            Next

        Next

    End Sub
    ''' <summary>
    ''' Appends a deep clone of each queued surface, so the queue's own objects are never placed in
    ''' the live list. The new index is the count before it is incremented, and that index is
    ''' recorded for cleanup first.
    ''' </summary>
    Private Sub RenderObject_RoofAddSurfaces(ByRef AddSurfacesQueue() As AddSurfaceQueueType, ByRef SurfacesToCleanUp() As Short)
        Dim x As Integer
130:    For x = 1 To UBound(AddSurfacesQueue)
140:        Surfaces.Resize(Me.NumSurfaces + 1, True)
150:        Surfaces(Me.NumSurfaces) = AddSurfacesQueue(x).Qsurface.DeepClone
160:        RenderObject_RoofAddSurfaceNumToCleanUp(CShort(Me.NumSurfaces), SurfacesToCleanUp)
170:        Me.NumSurfaces += 1
        Next
    End Sub
    ''' <summary>
    ''' Applies both moves of every queued pair in queue order. The snapshot is taken once, before
    ''' any move, so each lookup of connected surfaces searches vertex positions as they were before
    ''' this pass, not positions already moved.
    ''' </summary>
    Private Sub RenderObject_RoofMoveVertices(ByRef MovePointsQueue(,) As MovePointQueueType, ByVal StartingRoofNum As Integer, ByRef SurfacesToCleanUp() As Short)
        Dim x As Integer
        Dim FromVertex, ToVertex As BEoptCommon.Tessellation.Vertex
        ' The vertex indices found in this snapshot are used to write into the live list, which
        ' relies on the two lists having the same surface numbering.
        Dim OrigSurfaces As SurfaceArrayList = Surfaces.DeepClone
        For x = 1 To UBound(MovePointsQueue, 2)
            FromVertex = DrawingRendering.RoofPointToVertex(MovePointsQueue(0, x).Qedge.Item(0))
            ToVertex = DrawingRendering.RoofPointToVertex(MovePointsQueue(0, x).Qedge.Item(1))
            RenderObject_RoofMoveVertex(OrigSurfaces, FromVertex, ToVertex, MovePointsQueue(0, x).QsurfaceNum, StartingRoofNum, SurfacesToCleanUp)
            FromVertex = DrawingRendering.RoofPointToVertex(MovePointsQueue(1, x).Qedge.Item(0))
            ToVertex = DrawingRendering.RoofPointToVertex(MovePointsQueue(1, x).Qedge.Item(1))
            RenderObject_RoofMoveVertex(OrigSurfaces, FromVertex, ToVertex, MovePointsQueue(1, x).QsurfaceNum, StartingRoofNum, SurfacesToCleanUp)
        Next
    End Sub
    ''' <summary>
    ''' Finds the surfaces from StartingRoofNum on that contain CurrVertex in the snapshot, along
    ''' with each one's matching vertex index. It writes NewLocation into those surfaces, skipping
    ''' any surface that differs from a filter other than -1. After the move, a surface whose
    ''' vertices all share x, or all share y, stands vertically in plan. Example: (0,0,8), (0,10,8),
    ''' (0,5,12) all have x = 0, so the surface is turned into a gable wall; otherwise only its area
    ''' is recomputed.
    ''' </summary>
    Private Sub RenderObject_RoofMoveVertex(ByRef OrigSurfaces As SurfaceArrayList, ByRef CurrVertex As BEoptCommon.Tessellation.Vertex, ByRef NewLocation As BEoptCommon.Tessellation.Vertex, ByRef ApplyOnlyToSurfaceNum As Short, ByVal StartingRoofNum As Integer, ByRef SurfacesToCleanUp() As Short)
        Dim SurfaceCount As Short
        ' These locals shadow the class member, which is why the live list is reached through
        ' Me.Surfaces.
        Dim Surfaces(0), SurfaceVertexNums(0) As Short
        Dim x, y As Integer
        Dim XSame, YSame As Boolean

        ' Change the surface vertex
10:     GetSurfacesConnectedToVertex(OrigSurfaces, CurrVertex, StartingRoofNum, SurfaceCount, Surfaces, SurfaceVertexNums)
20:     For x = 1 To SurfaceCount
30:         If ApplyOnlyToSurfaceNum <> -1 AndAlso ApplyOnlyToSurfaceNum <> Surfaces(x) Then Continue For
40:         With Me.Surfaces(Surfaces(x))
50:             .Vertices(SurfaceVertexNums(x)).x = NewLocation.x
60:             .Vertices(SurfaceVertexNums(x)).y = NewLocation.y
70:             .Vertices(SurfaceVertexNums(x)).z = NewLocation.z
80:             XSame = True
90:             YSame = True
100:            For y = 1 To .NumVertices - 1
110:                If .Vertices(y).x <> .Vertices(0).x Then XSame = False
120:                If .Vertices(y).y <> .Vertices(0).y Then YSame = False
                Next

130:            If XSame OrElse YSame Then
135:                RenderObject_RoofGablizeSurface(Me.Surfaces(Surfaces(x)))
140:            Else
150:                UpdateSurfaceArea(Me.Surfaces(Surfaces(x)))
                End If
            End With

160:        RenderObject_RoofAddSurfaceNumToCleanUp(Surfaces(x), SurfacesToCleanUp)

        Next
    End Sub
    ''' <summary>
    ''' Turns a roof surface into a vertical gable wall: it sets the type, a tilt of 90 and the
    ''' gable flag, assigns the interior and exterior spaces from its vertices, level and azimuth,
    ''' and recomputes the area. It then reverses the winding when a front or right wall is
    ''' clockwise, or a back or left wall is counterclockwise, so front and right end up
    ''' counterclockwise and back and left end up clockwise.
    ''' </summary>
    Private Sub RenderObject_RoofGablizeSurface(ByRef MySurface As Surface)
        Dim IsClockwise As Boolean

10:     With MySurface
20:         .SurfaceType = Surface.SurfaceTypeEnum.Wall
30:         .SurfaceTilt = 90
40:         .IsGable = True
50:         .SpaceInterior = RenderObject_WallGetInsideSpaceNum(.Vertices, .SurfaceLevel, .SurfaceAzimuth, True)
60:         .SpaceExterior = RenderObject_WallGetOutsideSpaceNum(.Vertices, .SurfaceLevel, .SurfaceAzimuth, True)
70:         UpdateSurfaceArea(MySurface)
80:         IsClockwise = MathRoutines.MATH_PolygonIsClockwise(.Vertices)
90:         If (IsClockwise AndAlso (.SurfaceAzimuth = Surface.WallAz.AzFront OrElse .SurfaceAzimuth = Surface.WallAz.AzRight)) OrElse (Not IsClockwise AndAlso (.SurfaceAzimuth = Surface.WallAz.AzBack OrElse .SurfaceAzimuth = Surface.WallAz.AzLeft)) Then
100:            MathRoutines.MATH_ReversePolygon(.Vertices)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Runs the triangle handling once, then repeats full passes until a pass queues neither a
    ''' vertex move nor an inserted point.
    ''' </summary>
    Private Sub RenderObject_RoofApplyGableLogic(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface)

10:     RenderObject_RoofApplyGableLogicTriangles(StartingRoofNum)

        Dim MoreToDo As Boolean
20:     Do
30:         MoreToDo = RenderObject_RoofApplyGableLogic2(StartingRoofNum, RoofPoly)
40:     Loop While MoreToDo

    End Sub
    ''' <summary>
    ''' Forward and inside ridge solvers fill the queues first, and the linked-vertex step then
    ''' reconciles them with the fixed points. Only when no moves survive does the backward solver
    ''' run, followed by the opposite-angle solver when the backward one also queues nothing. When a
    ''' candidate queued moves but the linked-vertex step emptied the queue, the try counter for the
    ''' solver that produced it is raised and the loop repeats. The loop ends once moves survive or
    ''' no candidate is found. It returns True when moves or inserted points were applied, which
    ''' triggers another pass.
    ''' </summary>
    Private Function RenderObject_RoofApplyGableLogic2(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface) As Boolean
        ' It's expected that this gets called LOTS of times!
10:     RenderObject_RoofApplyGableLogic2 = False

        Dim x As Integer
        ' The only column is the placeholder, so an upper bound of 0 in dimension 2 means no moves
        ' are queued.
        Dim MovePointsQueue(1, 0) As MovePointQueueType
        Dim FixedPointsQueue(0) As BEoptCommon.Tessellation.Vertex
        Dim AddPointsQueue(0) As AddPointQueueType
        Dim AddSurfacesQueue(0) As AddSurfaceQueueType
        Dim DelSurfacesQueue(0) As Integer
        ' These counters persist across the backward loop and are handed to their solvers on each
        ' try.
        Dim AngleTries1, AngleTries2 As Short
        Dim FoundMoreRidges As Boolean
        ' Slot 0 is never read, so surface 0 can still be listed from index 1 on.
        Dim SurfacesToCleanUp(0) As Short
        ' This is the ridge index returned by whichever solver ran last, and it is passed to the
        ' inside-angle solver.
        Dim CurrRidge2 As Short
        Dim CurrSolvedFirstRidge As Boolean

        ' *** Solve two ridges with forward angles
20:     RenderObject_RoofApplyGableLogicRidgeTwoAnglesForward(StartingRoofNum, RoofPoly, True, MovePointsQueue, FixedPointsQueue)

        ' *** Solve two ridges with inside angles
40:     RenderObject_RoofApplyGableLogicRidgeTwoAnglesInside(StartingRoofNum, RoofPoly, False, False, MovePointsQueue, FixedPointsQueue, -1)

50:     RenderObject_RoofFixAllLinkedVertices(FixedPointsQueue, MovePointsQueue, AddPointsQueue, AddSurfacesQueue, DelSurfacesQueue)

        ' *** Solve two ridges with backward angles
60:     If UBound(MovePointsQueue, 2) = 0 Then
            Do
70:             CurrSolvedFirstRidge = False

80:             CurrRidge2 = RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward(StartingRoofNum, RoofPoly, AngleTries1, MovePointsQueue, FixedPointsQueue, AddPointsQueue, AddSurfacesQueue, DelSurfacesQueue)

90:             If UBound(MovePointsQueue, 2) = 0 Then
100:                CurrRidge2 = RenderObject_RoofApplyGableLogicTwoRidgesTwoOppositeAngles(StartingRoofNum, RoofPoly, AngleTries2, MovePointsQueue, FixedPointsQueue, AddPointsQueue, AddSurfacesQueue, DelSurfacesQueue)
110:                CurrSolvedFirstRidge = True
                End If

                ' The count is taken before the inside solver and linked-vertex step, because that
                ' step can empty the queue. A drop from above zero to zero is what signals that
                ' the candidate failed.
                Dim PrevNumMoves As Integer = UBound(MovePointsQueue, 2)
120:            If UBound(MovePointsQueue, 2) > 0 Then
130:                RenderObject_RoofApplyGableLogicRidgeTwoAnglesInside(StartingRoofNum, RoofPoly, Not CurrSolvedFirstRidge, CurrSolvedFirstRidge, MovePointsQueue, FixedPointsQueue, CurrRidge2)
140:                RenderObject_RoofFixAllLinkedVertices(FixedPointsQueue, MovePointsQueue, AddPointsQueue, AddSurfacesQueue, DelSurfacesQueue)
                End If

150:            If PrevNumMoves > 0 AndAlso UBound(MovePointsQueue, 2) = 0 Then
160:                If CurrSolvedFirstRidge Then
170:                    AngleTries2 += 1S
180:                Else
190:                    AngleTries1 += 1S
                    End If
200:                FoundMoreRidges = True
                Else
210:                FoundMoreRidges = False
                End If

220:        Loop While FoundMoreRidges

        End If

230:    RenderObject_RoofAddSurfaces(AddSurfacesQueue, SurfacesToCleanUp)

240:    RenderObject_RoofDelSurfaces(DelSurfacesQueue, StartingRoofNum, SurfacesToCleanUp, MovePointsQueue)
250:    RenderObject_RoofAddVertices(AddPointsQueue, SurfacesToCleanUp)

260:    RenderObject_RoofMoveVertices(MovePointsQueue, StartingRoofNum, SurfacesToCleanUp)

270:    For x = 1 To UBound(SurfacesToCleanUp)
280:        RenderObject_CleanUpSurface(Surfaces(SurfacesToCleanUp(x)))
        Next

290:    If UBound(MovePointsQueue, 2) > 0 OrElse UBound(AddPointsQueue) > 0 Then RenderObject_RoofApplyGableLogic2 = True
    End Function
    ''' <summary>
    ''' Adds a surface index to the cleanup list only when it is not already there, so each surface
    ''' is cleaned once per pass. The scan starts at 1, skipping the placeholder.
    ''' </summary>
    Private Sub RenderObject_RoofAddSurfaceNumToCleanUp(ByVal SurfaceNum As Short, ByRef SurfacesToCleanUp() As Short)

10:     For i As Integer = 1 To UBound(SurfacesToCleanUp)
20:         If SurfaceNum = SurfacesToCleanUp(i) Then Exit Sub
        Next
30:     ReDim Preserve SurfacesToCleanUp(UBound(SurfacesToCleanUp) + 1)
40:     SurfacesToCleanUp(UBound(SurfacesToCleanUp)) = SurfaceNum

    End Sub
    ''' <summary>
    ''' Clips every roof or gable surface on this level against each adjacent wall edge. For each
    ''' vertex z and its predecessor a, it adds the edge's crossing with the wall line when that
    ''' crossing is not an endpoint. It keeps vertex z when it lies on the side selected by the
    ''' cutoff flags: 1 keeps coordinates at or below the wall's first end point, -1 keeps those at
    ''' or above, and 0 skips that axis. The crossing's height is interpolated along the edge.
    ''' Example: z = 8 at the start, 12 at the end, and the crossing 2.5 of 10 units along gives 8 +
    ''' 0.25 × 4 = 9, rounded to three decimals.
    ''' </summary>
    Private Sub RenderObject_RoofSurfacesModifyForAdjacentWalls(ByRef LevelNum As Short, ByRef StartingRoofNum As Integer, ByRef AdjacentWallEdges() As EdgeType, ByRef AdjacentWallCutoffX() As Short, ByRef AdjacentWallCutoffY() As Short)
        Dim x, y, z, a As Integer
        ' This always has one spare slot at the end, so an upper bound below 3 means fewer than
        ' three points were kept, and the spare is trimmed before copying.
        Dim NewVertices() As BEoptCommon.Tessellation.Vertex
        Dim CutoffPoint As BEoptCommon.Tessellation.Vertex
        Dim DistP1, DistP2 As Double
        Dim DeleteSurface As Boolean

10:     For x = 1 To UBound(AdjacentWallEdges)

20:         For y = StartingRoofNum To NumSurfaces - 1

30:             If y > NumSurfaces - 1 Then Exit For

40:             DeleteSurface = False

50:             With Me.Surfaces(y)
60:                 If .SurfaceLevel <> LevelNum Then GoTo NextSurfaceInY
70:                 If Not (.SurfaceType = Surface.SurfaceTypeEnum.Roof OrElse (.SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso .IsGable)) Then GoTo NextSurfaceInY

90:                 ReDim NewVertices(0)
100:                For z = 0 To .NumVertices - 1
110:                    If z > .NumVertices - 1 Then Exit For
120:                    a = (z - 1 + .NumVertices) Mod .NumVertices

130:                    CutoffPoint = MathRoutines.MATH_GetIntersectionPointOfTwoLines(.Vertices(z), .Vertices(a), DrawingRendering.RoofPointToVertex(AdjacentWallEdges(x).Item(0)), DrawingRendering.RoofPointToVertex(AdjacentWallEdges(x).Item(1)), NoData, True, True)
140:                    If CutoffPoint.x <> NoData And Not MathRoutines.MATH_PointsEqual(CutoffPoint, .Vertices(z), False) And Not MathRoutines.MATH_PointsEqual(CutoffPoint, .Vertices(a), False) Then
150:                        DistP1 = MathRoutines.MATH_GetLengthOfLine(.Vertices(z).x, .Vertices(z).y, CutoffPoint.x, CutoffPoint.y)
160:                        DistP2 = MathRoutines.MATH_GetLengthOfLine(.Vertices(z).x, .Vertices(z).y, .Vertices(a).x, .Vertices(a).y)
170:                        CutoffPoint.z = Math.Round(.Vertices(z).z + DistP1 / DistP2 * (.Vertices(a).z - .Vertices(z).z), 3)
190:                        NewVertices(UBound(NewVertices)) = CutoffPoint
200:                        ReDim Preserve NewVertices(UBound(NewVertices) + 1)
                        End If

210:                    If AdjacentWallCutoffX(x) = 1 And .Vertices(z).x <= AdjacentWallEdges(x).Item(0).X Or
                            AdjacentWallCutoffX(x) = -1 And .Vertices(z).x >= AdjacentWallEdges(x).Item(0).X Or
                            AdjacentWallCutoffY(x) = 1 And .Vertices(z).y <= AdjacentWallEdges(x).Item(0).Y Or
                            AdjacentWallCutoffY(x) = -1 And .Vertices(z).y >= AdjacentWallEdges(x).Item(0).Y Then
220:                        NewVertices(UBound(NewVertices)) = .Vertices(z)
230:                        ReDim Preserve NewVertices(UBound(NewVertices) + 1)
                        End If
                    Next

240:                If UBound(NewVertices) < 3 Then
250:                    DeleteSurface = True
260:                Else
270:                    ReDim Preserve NewVertices(UBound(NewVertices) - 1)
280:                    .Vertices = New BEoptCommon.Tessellation.Vertex(NewVertices.Length - 1) {}
290:                    Array.Copy(NewVertices, .Vertices, NewVertices.Length)
450:                    .Vertices = SetVertexOrderForRoof(.Vertices)
460:                    .NumVertices = UBound(NewVertices) + 1
470:                    UpdateSurfaceArea(Me.Surfaces(y))

                    End If

                End With
' When the surface was deleted, RemoveSurface lowers y through its ByRef argument, so the loop's
' Next lands on the surface that shifted into the freed slot.
NextSurfaceInY:
                If DeleteSurface Then RemoveSurface(y)

            Next
        Next

    End Sub
    ''' <summary>
    ''' Removes the surface, lowers the count, and lowers the caller's index by one. A loop that
    ''' passes its own counter therefore revisits the same position, which now holds the next
    ''' surface.
    ''' </summary>
    Private Sub RemoveSurface(ByRef SurfaceNum As Integer)
10:     Surfaces.RemoveAt(SurfaceNum)
20:     NumSurfaces -= 1
30:     SurfaceNum -= 1
    End Sub
    ''' <summary>
    ''' The first pass tries a surface for every adjacent pair of roof outline vertices, wrapping
    ''' from the last back to 0. The second pass tries non-adjacent pairs that share an x or a y,
    ''' that are not yet cleaned up in the matching direction and that have not already been added.
    ''' Example: (0,0) and (0,20) share x and qualify only if neither has its horizontal flag set. A
    ''' surface created in the second pass is taken to be the last one appended and is flagged as
    ''' disconnected. Overlaps are then merged and heights computed.
    ''' </summary>
    Private Sub RenderObject_RoofCreateSurfacesFromEdges(ByVal StartingRoofNum As Integer, ByRef Edges() As EdgeType, ByRef RoofPoly As Surface, ByRef RoofSurfacesHaveNoEaves As Boolean)
        Dim x, y As Short
        Dim SurfacesAdded(,) As Short
        ReDim SurfacesAdded(2, 0)
        ' Both flag arrays have one more slot than there are outline vertices, and they are
        ' indexed by vertex number.
        Dim VertSurfaceCleanedUp(RoofPoly.NumVertices) As Boolean
        Dim HorzSurfaceCleanedUp(RoofPoly.NumVertices) As Boolean

        ' First add vertices
        ' Loop over all roof points
10:     For x = 0 To CShort(RoofPoly.NumVertices - 1)
20:         y = CShort((x + 1) Mod RoofPoly.NumVertices)
30:         RenderObject_RoofTryToCreateSurfaceFromEdges(Edges, RoofPoly, x, y, SurfacesAdded, VertSurfaceCleanedUp, HorzSurfaceCleanedUp, RoofSurfacesHaveNoEaves)
40:     Next

        ' Now, add surfaces
50:     For x = 0 To CShort(RoofPoly.NumVertices - 1)
60:         For y = CShort(x + 1) To CShort(RoofPoly.NumVertices - 1)

70:             If (RoofPoly.Vertices(x).x = RoofPoly.Vertices(y).x AndAlso Not HorzSurfaceCleanedUp(x) AndAlso Not HorzSurfaceCleanedUp(y) OrElse
                   RoofPoly.Vertices(x).y = RoofPoly.Vertices(y).y AndAlso Not VertSurfaceCleanedUp(x) AndAlso Not VertSurfaceCleanedUp(y)) AndAlso
                   Not SurfaceAlreadyAdded(x, y, SurfacesAdded) Then
80:                 If RenderObject_RoofTryToCreateSurfaceFromEdges(Edges, RoofPoly, x, y, SurfacesAdded, VertSurfaceCleanedUp, HorzSurfaceCleanedUp, RoofSurfacesHaveNoEaves) Then
90:                     Surfaces(NumSurfaces - 1).TempDisconnectedSurface = True
                    End If
                End If
            Next
        Next

100:    RenderObject_RoofRemoveOverlaps(StartingRoofNum)
110:    RenderObject_RoofCalcZcoords(StartingRoofNum)

    End Sub
    ''' <summary>
    ''' For each disconnected surface x, this finds another roof surface y whose first two vertices
    ''' both lie on x's first edge. It splices y's vertices into x at the edge of x that holds y's
    ''' vertex 0: vertex 0 goes first, and the rest follow in reverse. Example: x has 4 vertices, y
    ''' has 3, and y0 lies on edge 1 to 2, giving x0, x1, y0, y2, y1, x2, x3. Surface y is then
    ''' removed. Because CInt(y) passes a copy, RemoveSurface cannot lower y itself, so y is lowered
    ''' by hand, and x is lowered when y preceded it.
    ''' </summary>
    Private Sub RenderObject_RoofRemoveOverlaps(ByVal StartingRoofNum As Integer)

        Dim x, y As Integer
        Dim Point1, Point2 As BEoptCommon.Tessellation.Vertex

10:     For x = StartingRoofNum To NumSurfaces - 1

20:         If x > NumSurfaces - 1 Then Exit For

30:         If Surfaces(x).TempDisconnectedSurface Then

40:             Point1 = Surfaces(x).Vertices(0)
50:             Point2 = Surfaces(x).Vertices(1)

60:             For y = StartingRoofNum To NumSurfaces - 1

70:                 If y > NumSurfaces - 1 Then Exit For
80:                 If MathRoutines.MATH_PointBetween(Surfaces(y).Vertices(0), Point1, Point2) AndAlso MathRoutines.MATH_PointBetween(Surfaces(y).Vertices(1), Point1, Point2) AndAlso x <> y AndAlso Surfaces(y).SurfaceType = Surface.SurfaceTypeEnum.Roof Then

90:                     Dim z, a As Integer

100:                    For z = 0 To Surfaces(x).NumVertices - 1
110:                        a = (z + 1) Mod Surfaces(x).NumVertices
120:                        If MathRoutines.MATH_PointBetween(Surfaces(y).Vertices(0), Surfaces(x).Vertices(z), Surfaces(x).Vertices(a)) Then
130:                            Exit For
                            End If
                        Next

140:                    Dim CurrSize As Integer = Surfaces(y).NumVertices

150:                    ReDim Preserve Surfaces(x).Vertices(Surfaces(x).NumVertices - 1 + CurrSize)
160:                    Surfaces(x).NumVertices = UBound(Surfaces(x).Vertices) + 1
170:                    For i As Integer = Surfaces(x).NumVertices - 1 To CurrSize + z Step -1
180:                        Surfaces(x).Vertices(i) = Surfaces(x).Vertices(i - CurrSize)
                        Next
190:                    Surfaces(x).Vertices(z + 1) = Surfaces(y).Vertices(0)
200:                    For i As Integer = Surfaces(y).NumVertices - 1 To 1 Step -1
210:                        Surfaces(x).Vertices(Surfaces(y).NumVertices - i + a) = Surfaces(y).Vertices(i)
                        Next

220:                    UpdateSurfaceArea(Surfaces(x))

230:                    If y < x Then x -= 1

240:                    RemoveSurface(CInt(y))
250:                    y -= 1

260:                End If

                Next

            End If

        Next
    End Sub
#End Region

#End Region

End Class
