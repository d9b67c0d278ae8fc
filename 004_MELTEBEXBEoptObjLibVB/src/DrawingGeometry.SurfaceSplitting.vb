' Splits roof, gable-wall and floor surfaces into smaller surfaces along block edges, and removes
' roof and gable surfaces whose space is floor-only. RenderObject_RoofSplitSurfacesByBelowSpaces
' takes block edges from the space below each roof and finds the ones whose ends touch the roof
' outline. It builds a path of edges between two such ends and passes a deep clone of the roof to
' RenderObject_SurfaceSplit. That method walks the outline from the path ends to form new polygons
' and hands each one to RenderObject_SurfaceSplitAddSurface, which builds a surface that matches
' the original surface's type. A path that does not reach the outline is treated as an inner
' island: RenderObject_SplitSurfaceBasedOnInnerIsland cuts from the island to the outline and
' calls RenderObject_SurfaceSplit twice, with one island flag set each time. The Surfaces list is
' shared state that changes during the loops, so each loop re-checks its bounds or restarts after
' a change.
Imports System.Math
Imports Tessellation = MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
    Inherits BEoptCommon.DBProjectObject

#Region "Public Class variables"
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Removes roof surfaces whose space below is floor-only, and gable walls whose interior space
    ''' is floor-only. It works by index directly on the shared Surfaces list.
    ''' </summary>
    Private Sub RenderObject_RoofRemoveSurfacesForInsetDeck()
        For SurfaceNum As Integer = 0 To NumSurfaces - 1
            ' The For bound is evaluated only once, so once RemoveSurface has shortened the list,
            ' this check stops the loop before it indexes past the end.
            If SurfaceNum > NumSurfaces - 1 Then Exit For
            'Remove top inset deck roof
            If Surfaces(SurfaceNum).SurfaceType = Surface.SurfaceTypeEnum.Roof AndAlso spaces(Surfaces(SurfaceNum).SpaceBelow).IsFloorOnly Then
                RemoveSurface(SurfaceNum)
                ' After a removal the same index holds a different surface, so the gable-wall test
                ' is skipped for this index.
                Continue For
            End If
            'Remove side wall of inset deck
            If Surfaces(SurfaceNum).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso Surfaces(SurfaceNum).IsGable AndAlso spaces(Surfaces(SurfaceNum).SpaceInterior).IsFloorOnly Then
                RemoveSurface(SurfaceNum)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps scanning for a roof surface that can be split by the edges of the space below. When it
    ''' finds one, it splits a clone, removes the original and starts the scan again. The Do loop
    ''' ends after a full pass in which no roof was split.
    ''' </summary>
    Private Sub RenderObject_RoofSplitSurfacesByBelowSpaces()
        Dim i, j, s2 As Integer
        Dim NumVertexOnPaths As Integer
        ' VertexOnPathList, EndPointVertex and ClosestVertexEdgeNum are parallel arrays that start
        ' at index 1. Slot 0 is never filled, so an upper bound of 0 means no block-edge end
        ' touched the outline.
        Dim VertexOnPathList() As Short = {}
        Dim EndPointVertex(0) As Short
        Dim ClosestVertexEdgeNum(0) As Short
        Dim IsShortPathCreated As Boolean
        Dim EdgeNum1, EdgeNum2, PathLengthStartVertex As Integer
        Dim ShortPathIndexList(0) As Short
        Dim CopiedMySurface As Surface
        Dim StartVertex, EndVertex As Tessellation.Vertex
        Dim ToggleObjectDraw As Boolean
        Dim WallEdgeTypes(0) As WallEdgeType
        Dim BlockEdgeList() As EdgeType
        Dim s As Integer

        '=========================
        'Split all roof surfaces
        '=========================
        'Create the list of block edges for the roof from the space below.
        Dim UpdatedIndexNum As Integer = 0
        ' ToggleObjectDraw becomes True only when a split has changed the surface list. This
        ' forces another pass, which starts from UpdatedIndexNum.
        Do
            ToggleObjectDraw = False
            For SurfaceNum As Integer = UpdatedIndexNum To NumSurfaces - 1
                ' The list changes while the loop runs, so the index is checked against the live
                ' count and not against the bound fixed at the start of the loop.
                If SurfaceNum >= Surfaces.Count Then Exit For
                If Surfaces(SurfaceNum).SurfaceType <> Surface.SurfaceTypeEnum.Roof Then Continue For

                ' The edge getter is called twice: once to size WallEdgeTypes and once to fill it.
                ReDim WallEdgeTypes(RenderObject_RoofGetEdgesFromSpaceBelow(SurfaceNum).Length - 1)
                DrawingRendering.WallEdgeTypeArrayCopy(RenderObject_RoofGetEdgesFromSpaceBelow(SurfaceNum), WallEdgeTypes)
                ' Block edges are built from entries 1 to UBound only, so entry 0 is skipped. With
                ' 0 or 1 entries there is no block edge. For example, entries 0..3 produce
                ' BlockEdgeList(0..2) from entries 1, 2 and 3.
                If UBound(WallEdgeTypes) <= 0 Then Continue For

                ReDim BlockEdgeList(UBound(WallEdgeTypes) - 1)
                For i = 1 To UBound(WallEdgeTypes)
                    BlockEdgeList(i - 1) = New EdgeType()
                    BlockEdgeList(i - 1)(0) = DrawingRendering.VertexToRoofPoint(DrawingRendering.RoofPointToVertex(WallEdgeTypes(i).WallEdge(0)))
                    BlockEdgeList(i - 1)(1) = DrawingRendering.VertexToRoofPoint(DrawingRendering.RoofPointToVertex(WallEdgeTypes(i).WallEdge(1)))
                Next

                'Find out all roof surface edge end points that are on the block edge
                'If only one point found, ignore it.
                'There should be either two or an even number of end points
                NumVertexOnPaths = 0
                ' Reset to a single unused slot 0 for this surface.
                ReDim VertexOnPathList(0)
                For j = 0 To UBound(BlockEdgeList)
                    For VertexNum As Integer = 0 To 1
                        Dim ThisVertex As Tessellation.Vertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(j)(VertexNum))
                        ' For each block-edge end on the roof outline, three things are recorded:
                        ' the edge index, which end touches, and the opposite end. For example,
                        ' end 0 of edge 2 on the outline gives EndPointVertex=2,
                        ' VertexOnPathList=0 and ClosestVertexEdgeNum=1.
                        If VertexIsOnOutterPolygon(ThisVertex, Surfaces(SurfaceNum).Vertices, True) Then
                            NumVertexOnPaths += 1
                            ReDim Preserve EndPointVertex(NumVertexOnPaths)
                            ReDim Preserve VertexOnPathList(NumVertexOnPaths)
                            ReDim Preserve ClosestVertexEdgeNum(NumVertexOnPaths)
                            EndPointVertex(NumVertexOnPaths) = j
                            VertexOnPathList(NumVertexOnPaths) = VertexNum
                            If VertexNum = 0 Then
                                ClosestVertexEdgeNum(NumVertexOnPaths) = 1
                            Else
                                ClosestVertexEdgeNum(NumVertexOnPaths) = 0
                            End If
                        End If
                    Next
                Next

                'Try to connet the shortest path between two end points of the block edge
                If UBound(VertexOnPathList) = 0 Then
                    'No end point found, connect the end points of the first block edge
                    EdgeNum1 = 0
                    ' No end touches the outline, so a path is searched from end 0 back to end 1
                    ' of edge 0, a closed loop around the block. On success the last path entry is
                    ' dropped.
                    IsShortPathCreated = GetPathEdgesForRoof(BlockEdgeList, EdgeNum1, 0, 0, 1, Surfaces(SurfaceNum).Vertices, ShortPathIndexList)
                    If IsShortPathCreated Then
                        ReDim Preserve ShortPathIndexList(UBound(ShortPathIndexList) - 1)
                    End If
                    ' Start and end are set even when no path was found. They are used only when
                    ' IsShortPathCreated is True.
                    StartVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(0)(1))
                    EndVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(0)(0))
                Else
                    'Only try to connect the closest points
                    PathLengthStartVertex = 1
                    IsShortPathCreated = False
                    ' The first recorded hit stays fixed as the start. Later hits are tried in
                    ' order, and the first one that gives a path is used.
                    For EdgeNum2 = 2 To UBound(VertexOnPathList)
                        s = EndPointVertex(PathLengthStartVertex)
                        s2 = EndPointVertex(EdgeNum2)
                        'If two points on the same edge, no block need to be split
                        If s = s2 Then
                            ' Both hits lie on the same block edge, so the path is just that edge,
                            ' stored at index 1 to keep the 1-based convention.
                            IsShortPathCreated = True
                            ReDim ShortPathIndexList(1)
                            ShortPathIndexList(1) = s
                        ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(BlockEdgeList(s)(ClosestVertexEdgeNum(PathLengthStartVertex))), DrawingRendering.RoofPointToVertex(BlockEdgeList(s2)(ClosestVertexEdgeNum(EdgeNum2))), False) Then
                            ' The inner ends of the two edges meet, so the path is simply s
                            ' followed by s2.
                            IsShortPathCreated = True
                            ReDim ShortPathIndexList(2)
                            ShortPathIndexList(1) = s
                            ShortPathIndexList(2) = s2
                        Else
                            ' Otherwise a chain of block edges is searched from the inner end of s
                            ' to the inner end of s2, within the roof outline.
                            IsShortPathCreated = GetPathEdgesForRoof(BlockEdgeList, s, ClosestVertexEdgeNum(PathLengthStartVertex), s2, ClosestVertexEdgeNum(EdgeNum2), Surfaces(SurfaceNum).Vertices, ShortPathIndexList)
                        End If

                        If IsShortPathCreated Then
                            ' The split runs between the ends that lie on the outline
                            ' (VertexOnPathList), not between the inner ends that the path search
                            ' joined.
                            StartVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(s)(VertexOnPathList(PathLengthStartVertex)))
                            EndVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(s2)(VertexOnPathList(EdgeNum2)))
                            Exit For
                        End If
                    Next
                End If

                If IsShortPathCreated Then
                    ' The split works on a deep clone because the original is removed by index
                    ' straight afterwards.
                    CopiedMySurface = Surfaces(SurfaceNum).DeepClone

                    'Do the surface split
                    RenderObject_SurfaceSplit(CopiedMySurface, StartVertex, EndVertex, BlockEdgeList, ShortPathIndexList, False, False, False)

                    ' The next pass resumes one index before the removed surface, held at 0 at the
                    ' bottom. For example, a split at index 5 restarts at 4, and a split at index
                    ' 0 restarts at 0.
                    UpdatedIndexNum = Max(0, SurfaceNum - 1)
                    RemoveSurface(SurfaceNum)
                    ToggleObjectDraw = True
                    ' Leave the For loop because the list has changed. Loop While then starts a
                    ' new pass.
                    Exit For
                End If
            Next
        Loop While ToggleObjectDraw
    End Sub

    ''' <summary>
    ''' Splits MySurface according to where StartVertex and EndVertex fall on its outline. If
    ''' neither is on the outline, or they coincide, the closed path becomes a surface and the rest
    ''' is split around it as an island. If both are on the same outline edge, the result is the
    ''' path plus an outline loop. If they are on different edges, the result is two polygons, one
    ''' built by walking the outline forward and one by walking it backward. isIsland suppresses the
    ''' first of these polygons, isisland2 suppresses the second, and skipIslandSurface suppresses
    ''' the closed-path surface.
    ''' </summary>
    Private Sub RenderObject_SurfaceSplit(ByRef MySurface As Surface, ByRef StartVertex As Tessellation.Vertex, ByRef EndVertex As Tessellation.Vertex, ByRef Edges() As EdgeType, _
                                          ByRef EdgesPath() As Short, ByRef isIsland As Boolean, ByRef isisland2 As Boolean, ByRef skipIslandSurface As Boolean)
        Dim CrossoverVertex, i, j, k As Integer
        Dim PointsOnLine1(), PointsOnLine2() As Short
        Dim ShortestPath() As Tessellation.Vertex
        Dim DistToFirstClosestPoint As Double
        Dim VertexToVertexDirection As Integer
        Dim startx As Integer
        Dim starty As Integer

        '=========================
        'Split this surface
        '=========================
        With MySurface
            ' Each result holds the two outline vertex indices of the edge the point lies on. A
            ' value of -1 in slot 0 means the point is not on the outline.
            PointsOnLine1 = GetEndPointsOfLineVertexIsOn(.Vertices, StartVertex)
            PointsOnLine2 = GetEndPointsOfLineVertexIsOn(.Vertices, EndVertex)
            ' For island splits, floor grid-cell coordinates are taken from the first two edges.
            ' If edge 0 is vertical (equal X to 3 decimals), X comes from edge 0 and Y from edge
            ' 1; otherwise the roles swap. These coordinates drive the cell filter in
            ' RenderObject_SurfaceSplitAddSurface.
            If (isIsland OrElse isisland2) Then
                If (UBound(Edges) >= 1) Then
                    'x case
                    If (Math.Round(Edges(0)(0).X, 3) = Math.Round(Edges(0)(1).X, 3)) Then
                        startx = GetXgridCellNumFromPosFeet(Edges(0)(0).X)
                        starty = GetXgridCellNumFromPosFeet(Edges(1)(0).Y)
                        'y case
                    Else
                        starty = GetXgridCellNumFromPosFeet(Edges(0)(0).Y)
                        startx = GetXgridCellNumFromPosFeet(Edges(1)(0).X)
                    End If
                End If
            End If
            ' AndAlso binds tighter than OrElse, so this reads as (both points off the outline)
            ' OrElse (start equals end).
            If PointsOnLine1(0) = -1 AndAlso PointsOnLine2(0) = -1 OrElse MathRoutines.MATH_PointsEqual(StartVertex, EndVertex, True) Then
                'If neither start or end vertices are on the outer surface, then the intended splitting
                'cannot be achieved. Likely due to another block that does not connecting to roof boundary.
                'In this case, create a simple outline for this surface
                If isIsland OrElse isisland2 Then Exit Sub
                ' The closed path is added as its own surface, and the original surface is then
                ' split around it as an inner island.
                ShortestPath = RenderObject_SurfaceSplitGetShortPath(StartVertex, Edges, EdgesPath)
                If Not skipIslandSurface Then
                    RenderObject_SurfaceSplitAddSurface(ShortestPath, MySurface, stories(.SurfaceLevel).RoofPitch.Value, startx, starty, isIsland, isisland2)
                End If
                RenderObject_SplitSurfaceBasedOnInnerIsland(MySurface, .Vertices, ShortestPath)
            ElseIf PointsOnLine1(0) = PointsOnLine2(0) And PointsOnLine1(1) = PointsOnLine2(1) Or _
            PointsOnLine1(0) = PointsOnLine2(1) And PointsOnLine1(1) = PointsOnLine2(0) Then
                'If both star and end vertex are on the same line of the outer surface, need to find out either go path or go vertex route
                'If go clockwise, get the short path from block split
                If Not isisland2 Then
                    ' Both points are on the same outline edge, with its two vertex indices
                    ' matched in either order. isisland2 suppresses the path-only surface.
                    ShortestPath = RenderObject_SurfaceSplitGetShortPath(StartVertex, Edges, EdgesPath)
                    RenderObject_SurfaceSplitAddSurface(ShortestPath, MySurface, stories(.SurfaceLevel).RoofPitch.Value, startx, starty, isIsland, isisland2)
                End If
                If Not isIsland Then
                    ShortestPath = RenderObject_SurfaceSplitGetShortPath(StartVertex, Edges, EdgesPath)
                    'If go counter clockwise, either go remaining piece of the outer wall, or go a path and the remaining piece of the outer wall
                    DistToFirstClosestPoint = MathRoutines.MATH_GetLengthOfLine(StartVertex.x, StartVertex.y, .Vertices(PointsOnLine2(0)).x, .Vertices(PointsOnLine2(0)).y)
                    If DistToFirstClosestPoint < MathRoutines.MATH_GetLengthOfLine(EndVertex.x, EndVertex.y, .Vertices(PointsOnLine2(0)).x, .Vertices(PointsOnLine2(0)).y) Then
                        j = PointsOnLine2(0)
                        ' The step is the index difference, and the modulo turns it into ±1. With
                        ' 6 vertices and edge (5,0), a step of -5 gives (5-5+6) Mod 6 = 0.
                        VertexToVertexDirection = CShort(PointsOnLine2(1) - PointsOnLine2(0))
                    Else
                        j = PointsOnLine2(1)
                        VertexToVertexDirection = CShort(PointsOnLine2(0) - PointsOnLine2(1))
                    End If
                    CrossoverVertex = j
                    k = 0
                    ' Vertices are appended until the walk returns to CrossoverVertex. The
                    ' 1000-step cap stops the loop if that vertex is never reached.
                    Do
                        'Move to the next point
                        'Go counter clockwise to the last point and encounter the start point
                        j = (j + VertexToVertexDirection + .NumVertices) Mod .NumVertices
                        ReDim Preserve ShortestPath(UBound(ShortestPath) + 1)
                        ShortestPath(UBound(ShortestPath)) = .Vertices(j)
                        k = k + 1
                    Loop While j <> CrossoverVertex AndAlso k <> 1000
                    ' No surface is added when the step cap was hit.
                    If k <> 1000 Then
                        RenderObject_SurfaceSplitAddSurface(ShortestPath, MySurface, stories(.SurfaceLevel).RoofPitch.Value, startx, starty, isIsland, isisland2)
                    End If
                End If
            Else

                'Go two direction to see both shortest path and longest path
                'i: use for the first or second direction move
                For i = 1 To 2
                    ' Each pass rebuilds the path and then walks the outline. Pass 1 moves forward
                    ' from PointsOnLine2(0), and pass 2 moves backward from PointsOnLine2(1). Both
                    ' stop at either vertex of the start point's edge, which gives the two pieces
                    ' on each side of the path.
                    ShortestPath = RenderObject_SurfaceSplitGetShortPath(StartVertex, Edges, EdgesPath)

                    j = PointsOnLine2(i - 1)
                    k = 0
                    Do
                        'Move to the next point
                        If i = 1 Then
                            j = (j + 1) Mod .NumVertices
                        Else
                            j = (j - 1 + .NumVertices) Mod .NumVertices
                        End If
                        ' An outline vertex that equals the path's current last point is not
                        ' appended, which avoids a duplicate where the path ends on a vertex.
                        If Not MathRoutines.MATH_PointsEqual(.Vertices(j), ShortestPath(UBound(ShortestPath)), True) Then
                            ReDim Preserve ShortestPath(UBound(ShortestPath) + 1)
                            ShortestPath(UBound(ShortestPath)) = .Vertices(j)
                        End If
                        k = k + 1
                    Loop While j <> PointsOnLine1(0) AndAlso j <> PointsOnLine1(1) AndAlso k <> 1000


                    ' A closing vertex that repeats the first one is dropped.
                    If MathRoutines.MATH_PointsEqual(ShortestPath(0), ShortestPath(UBound(ShortestPath)), True) Then
                        ReDim Preserve ShortestPath(UBound(ShortestPath) - 1)
                    End If

                    'Detect island is in the same story as the surface.
                    'If same story, then still split the shortestpath, but don't create the surface.
                    'A hidden block will be added and its back face will be reached. This will make the new surface.
                    If (i = 1 AndAlso isIsland) OrElse (i = 2 AndAlso isisland2) Then
                    Else
                        ' Pass 1 is suppressed for isIsland and pass 2 for isisland2. A walk that
                        ' hit the 1000-step cap adds nothing.
                        If k <> 1000 Then
                            Dim ROffset As Single = 0.0
                            ' Only roofs receive the story's roof pitch; every other type passes
                            ' 0.
                            If .SurfaceType = Surface.SurfaceTypeEnum.Roof Then
                                ROffset = stories(.SurfaceLevel).RoofPitch.Value
                            End If
                            RenderObject_SurfaceSplitAddSurface(ShortestPath, MySurface, ROffset, startx, starty, isIsland, isisland2)
                        End If
                    End If
                Next i
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds a new surface from the polygon according to MySurface's type. Roofs and gable walls
    ''' are put in clockwise order before being added; a roof also gets the space-below number.
    ''' FloorSim polygons become a floor at the level's bottom with a subset of grid cells. Other
    ''' types add nothing.
    ''' </summary>
    Private Sub RenderObject_SurfaceSplitAddSurface(ByRef Vertices() As Tessellation.Vertex, ByRef MySurface As Surface, ByVal RoofPitch As Double, ByVal FloorSplitCellX As Integer, ByVal FloorSplitCellY As Integer, _
                                                    ByRef isIsland As Boolean, ByRef isisland2 As Boolean)
        Dim VerticesClockwise() As Tessellation.Vertex
        Dim SpaceNum As UInt16
        Dim CellsInside As IList(Of Cell) = New List(Of Cell)
        Dim GridCell As Cell
        Dim top As Single
        Dim bottom As Single
        With MySurface
            If .SurfaceType = Surface.SurfaceTypeEnum.Roof Then
                'Set up next surface
                VerticesClockwise = SetVertexOrderForRoof(Vertices)
                SpaceNum = RenderObject_RoofGetBelowSpaceNum(VerticesClockwise, .SurfaceLevel)
                RenderObject_AddRoofSurface(VerticesClockwise, .SurfaceLevel, SpaceNum, .SurfaceAzimuth, RoofPitch, .RoofNoEave)
            ElseIf .SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso .IsGable Then
                VerticesClockwise = SetVertexOrderForRoof(Vertices)
                RenderObject_AddWallSurfaceGable(VerticesClockwise, .SurfaceLevel, .SurfaceAzimuth, True, .RoofNoEave)
            ElseIf .SurfaceType = Surface.SurfaceTypeEnum.FloorSim Then
                GetLevelTopBottom(.SpaceAbove, .SurfaceLevel, top, bottom, True)
                ' Floor polygons are made clockwise before the floor is added.
                If MathRoutines.MATH_PolygonIsClockwise(Vertices) = False Then MathRoutines.MATH_ReversePolygon(Vertices)
                CellsInside.Clear()
                ' The two island flags split the grid cells between them. isIsland keeps the cells
                ' with X < FloorSplitCellX and Y >= FloorSplitCellY, and isisland2 keeps all the
                ' others. For example, with a split at (4,2), cell (3,5) goes to isIsland and cell
                ' (4,5) to isisland2. With neither flag set, CellsInside stays empty.
                For Each GridCell In .HorizGridCells
                    If isIsland Then
                        If Math.Round(GridCell.X, 3) < Math.Round(FloorSplitCellX, 3) And Math.Round(GridCell.y, 3) >= Math.Round(FloorSplitCellY, 3) Then
                            CellsInside.Add(New Cell(GridCell.X, GridCell.y))
                        End If
                    ElseIf isisland2 Then
                        If Not (Math.Round(GridCell.X, 3) < Math.Round(FloorSplitCellX, 3) And Math.Round(GridCell.y, 3) >= Math.Round(FloorSplitCellY, 3)) Then
                            CellsInside.Add(New Cell(GridCell.X, GridCell.y))
                        End If
                    End If
                Next
                RenderObject_AddFloorSurface(Vertices, bottom, .SpaceAbove, .SpaceBelow, .SurfaceType, CellsInside, .SurfaceLevel)
                ' The last surface in the list is treated as the floor that was just added and is
                ' cleaned up.
                RenderObject_CleanUpSurface(Surfaces(NumSurfaces - 1)) 'last added surface
            End If
        End With
    End Sub

    ''' <summary>
    ''' Cuts a surface around an inner island polygon. It takes the leftmost island vertex with the
    ''' highest y and that vertex's neighbour on the same x. From the first it casts a ray in +y,
    ''' and from the neighbour a ray in -x, each to the nearest outline edge. It then splits twice:
    ''' first along the cut lines with isIsland, then along the cut lines plus the island boundary
    ''' (without the shared edge) with isisland2.
    ''' </summary>
    Private Sub RenderObject_SplitSurfaceBasedOnInnerIsland(ByRef RoofSurface As Surface, ByRef OutterVertices() As Tessellation.Vertex, ByRef IslandVertices() As Tessellation.Vertex)
        Dim i, j As Integer
        Dim IslandMostLeftPoint As Tessellation.Vertex
        Dim IslandMostUpperPoint As Tessellation.Vertex
        Dim Point1 As Tessellation.Vertex
        Dim ClosestPoint1, ClosestPoint2 As Tessellation.Vertex
        ' These start values work only when island coordinates lie within ±99999.
        Dim MinXvalue As Double = 99999
        Dim MaxYvalue As Double = -99999
        Dim line1extendlength, line2ExtendLength As Double
        Dim IntersectionPoint1 As Tessellation.Vertex
        Dim BlockEdgeList() As EdgeType
        Dim PathVertexIndex() As Short
        Dim VertexIndex1, VertexOnLine1, VertexIndex2, VertexOnLine2 As Integer
        Dim TempVertex As Tessellation.Vertex

        'Find the surface inner island,  island 1
        For i = 0 To UBound(IslandVertices)  'Find the Left most vertex
            If IslandVertices(i).x < MinXvalue Then
                MinXvalue = IslandVertices(i).x
            End If
        Next i

        For i = 0 To UBound(IslandVertices)  'Find the topper vertex
            ' Exact equality is safe here because MinXvalue was copied from these same values.
            If IslandVertices(i).x = MinXvalue Then
                If IslandVertices(i).y > MaxYvalue Then
                    MaxYvalue = IslandVertices(i).y
                    IslandMostLeftPoint = IslandVertices(i)
                End If
            End If
        Next i
        ' Finds the island neighbour joined to IslandMostLeftPoint by an edge of equal x, wrapping
        ' from the last vertex back to vertex 0.
        For i = 0 To UBound(IslandVertices)
            j = (i + 1) Mod (UBound(IslandVertices) + 1)
            If IslandVertices(i).x = IslandVertices(j).x Then
                If MathRoutines.MATH_PointsEqual(IslandVertices(i), IslandMostLeftPoint, False) Then
                    IslandMostUpperPoint = IslandVertices(j)
                    Exit For
                ElseIf MathRoutines.MATH_PointsEqual(IslandVertices(j), IslandMostLeftPoint, False) Then
                    IslandMostUpperPoint = IslandVertices(i)
                    Exit For
                End If
            End If
        Next i

        'IslandMostLeftPoint and IslandMostUpperPoint, find the intersection of those.
        Point1 = IslandMostLeftPoint
        ' A second point 1000 units along +y turns the ray into a segment for the intersection
        ' test. The nearest hit becomes ClosestPoint1, with its z taken from the outline edge it
        ' hits.
        Point1.y = Point1.y + 1000
        line1extendlength = 9999999
        For i = 0 To UBound(OutterVertices)
            j = (i + 1) Mod (UBound(OutterVertices) + 1)
            IntersectionPoint1 = MathRoutines.MATH_GetIntersectionPointOfTwoLines(IslandMostLeftPoint, Point1, _
                             OutterVertices(i), OutterVertices(j), _
                             NoData, True, True)
            ' NoData is passed as the value for no intersection and is read back from the x
            ' coordinate.
            If IntersectionPoint1.x <> NoData Then
                line2ExtendLength = MathRoutines.MATH_GetLengthOfLine( _
                     IntersectionPoint1.x, IntersectionPoint1.y, _
                     IslandMostLeftPoint.x, IslandMostLeftPoint.y)
                If line2ExtendLength < line1extendlength Then
                    line1extendlength = line2ExtendLength
                    ClosestPoint1 = IntersectionPoint1
                    ClosestPoint1.z = GetPointZcoordinateFromAdjacentEdge(OutterVertices(i), OutterVertices(j), ClosestPoint1.x, ClosestPoint1.y)
                End If
            End If
        Next i

        Point1 = IslandMostUpperPoint
        ' Same search as above, but the ray runs in -x from the neighbour, and the nearest hit
        ' becomes ClosestPoint2.
        Point1.x = Point1.x - 1000
        line1extendlength = 9999999
        For i = 0 To UBound(OutterVertices)
            j = (i + 1) Mod (UBound(OutterVertices) + 1)
            IntersectionPoint1 = MathRoutines.MATH_GetIntersectionPointOfTwoLines(IslandMostUpperPoint, Point1, _
                             OutterVertices(i), OutterVertices(j), _
                             NoData, True, True)
            If IntersectionPoint1.x <> NoData Then
                line2ExtendLength = MathRoutines.MATH_GetLengthOfLine( _
                     IntersectionPoint1.x, IntersectionPoint1.y, _
                     IslandMostLeftPoint.x, IslandMostLeftPoint.y)
                If line2ExtendLength < line1extendlength Then
                    line1extendlength = line2ExtendLength
                    ClosestPoint2 = IntersectionPoint1
                    ClosestPoint2.z = GetPointZcoordinateFromAdjacentEdge(OutterVertices(i), OutterVertices(j), ClosestPoint2.x, ClosestPoint2.y)
                End If
            End If
        Next i

        'Based on the point1, and point2, call block split
        ReDim BlockEdgeList(0)
        ' The list keeps a spare trailing slot. Each add grows the list by one and fills the
        ' second-to-last slot, and the trim afterwards removes the spare. For example, two adds
        ' raise UBound to 2, which the trim brings back to 1.
        If Not MathRoutines.MATH_PointsEqual(ClosestPoint2, IslandMostUpperPoint, False) Then
            ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) + 1)
            BlockEdgeList(UBound(BlockEdgeList) - 1) = New EdgeType()
            BlockEdgeList(UBound(BlockEdgeList) - 1)(0) = DrawingRendering.VertexToRoofPoint(IslandMostUpperPoint)
            BlockEdgeList(UBound(BlockEdgeList) - 1)(1) = DrawingRendering.VertexToRoofPoint(ClosestPoint2)
        End If
        If Not MathRoutines.MATH_PointsEqual(ClosestPoint1, IslandMostUpperPoint, False) Then
            ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) + 1)
            BlockEdgeList(UBound(BlockEdgeList) - 1) = New EdgeType()
            BlockEdgeList(UBound(BlockEdgeList) - 1)(0) = DrawingRendering.VertexToRoofPoint(ClosestPoint1)
            BlockEdgeList(UBound(BlockEdgeList) - 1)(1) = DrawingRendering.VertexToRoofPoint(IslandMostUpperPoint)
        End If

        ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) - 1)

        ' Path indices start at 1: two cut edges give the path {0,1} and one cut edge gives {0}.
        If UBound(BlockEdgeList) = 1 Then
            ReDim PathVertexIndex(2)
            PathVertexIndex(1) = 0
            PathVertexIndex(2) = 1
        Else
            ReDim PathVertexIndex(1)
            PathVertexIndex(1) = 0
        End If
        'Call split surface on the roof
        RenderObject_SurfaceSplit(RoofSurface, ClosestPoint2, ClosestPoint1, BlockEdgeList, PathVertexIndex, True, False, False)

        ' The second edge list holds the cut lines plus every island edge except the shared
        ' vertical edge between the two chosen vertices.
        ReDim BlockEdgeList(0)
        If Not MathRoutines.MATH_PointsEqual(ClosestPoint2, IslandMostUpperPoint, False) Then
            ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) + 1)
            BlockEdgeList(UBound(BlockEdgeList) - 1) = New EdgeType()
            BlockEdgeList(UBound(BlockEdgeList) - 1)(0) = DrawingRendering.VertexToRoofPoint(ClosestPoint2)
            BlockEdgeList(UBound(BlockEdgeList) - 1)(1) = DrawingRendering.VertexToRoofPoint(IslandMostUpperPoint)
            VertexIndex1 = 0
            VertexOnLine1 = 1
        End If
        If Not MathRoutines.MATH_PointsEqual(ClosestPoint1, IslandMostLeftPoint, False) Then
            ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) + 1)
            BlockEdgeList(UBound(BlockEdgeList) - 1) = New EdgeType()
            BlockEdgeList(UBound(BlockEdgeList) - 1)(0) = DrawingRendering.VertexToRoofPoint(ClosestPoint1)
            BlockEdgeList(UBound(BlockEdgeList) - 1)(1) = DrawingRendering.VertexToRoofPoint(IslandMostLeftPoint)
        End If
        'Go through the island edge
        For i = 0 To UBound(IslandVertices)
            j = (i + 1) Mod (UBound(IslandVertices) + 1)
            If MathRoutines.MATH_PointsEqual(IslandVertices(i), IslandMostLeftPoint, False) And MathRoutines.MATH_PointsEqual(IslandVertices(j), IslandMostUpperPoint, False) Or _
               MathRoutines.MATH_PointsEqual(IslandVertices(j), IslandMostLeftPoint, False) And MathRoutines.MATH_PointsEqual(IslandVertices(i), IslandMostUpperPoint, False) Then
            Else
                ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) + 1)
                BlockEdgeList(UBound(BlockEdgeList) - 1) = New EdgeType()
                BlockEdgeList(UBound(BlockEdgeList) - 1)(0) = DrawingRendering.VertexToRoofPoint(IslandVertices(i))
                BlockEdgeList(UBound(BlockEdgeList) - 1)(1) = DrawingRendering.VertexToRoofPoint(IslandVertices(j))
            End If
        Next
        ReDim Preserve BlockEdgeList(UBound(BlockEdgeList) - 1)
        ' Finds which edge and which end touch ClosestPoint2 and ClosestPoint1. As in the roof
        ' split, the value stored is the opposite end: 1 when the point is end 0.
        For i = 0 To UBound(BlockEdgeList)
            TempVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(i)(0))
            If MathRoutines.MATH_PointsEqual(ClosestPoint2, TempVertex, False) Then
                VertexIndex1 = i
                VertexOnLine1 = 1
            Else
                TempVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(i)(1))
                If MathRoutines.MATH_PointsEqual(ClosestPoint2, TempVertex, False) Then
                    VertexIndex1 = i
                    VertexOnLine1 = 0
                Else
                    TempVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(i)(0))
                    If MathRoutines.MATH_PointsEqual(ClosestPoint1, TempVertex, False) Then
                        VertexIndex2 = i
                        VertexOnLine2 = 1
                    Else
                        TempVertex = DrawingRendering.RoofPointToVertex(BlockEdgeList(i)(1))
                        If MathRoutines.MATH_PointsEqual(ClosestPoint1, TempVertex, False) Then
                            VertexIndex2 = i
                            VertexOnLine2 = 0
                        End If
                    End If
                End If
            End If
        Next i

        ' When a path joins the two cut points, a second split with isisland2 creates only the
        ' surface on the other side.
        If GetPathEdgesForRoof(BlockEdgeList, VertexIndex1, VertexOnLine1, VertexIndex2, VertexOnLine2, OutterVertices, PathVertexIndex) Then
            'Add another path
            RenderObject_SurfaceSplit(RoofSurface, ClosestPoint2, ClosestPoint1, BlockEdgeList, PathVertexIndex, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Interpolates z linearly using the planar distance from EdgeVertex1 divided by the edge
    ''' length, rounded to 3 decimals. For example, z from 10 to 14 on an edge of length 8, with the
    ''' point 2 from EdgeVertex1, gives 10 + 2/8*4 = 11.
    ''' </summary>
    Private Function GetPointZcoordinateFromAdjacentEdge(ByRef EdgeVertex1 As Tessellation.Vertex, ByRef EdgeVertex2 As Tessellation.Vertex, _
        ByRef PointX As Double, ByRef PointY As Double) As Single
        'Interpolate the z value of the point along the edge
        Return Math.Round(EdgeVertex1.z + (MathRoutines.MATH_GetLengthOfLine(EdgeVertex1.x, EdgeVertex1.y, PointX, PointY) / _
                                MathRoutines.MATH_GetLengthOfLine(EdgeVertex1.x, EdgeVertex1.y, EdgeVertex2.x, EdgeVertex2.y) * (EdgeVertex2.z - EdgeVertex1.z)), 3)
    End Function
#End Region

#Region "Shared Wall Methods"
    ''' <summary>
    ''' Both wall helpers ask RenderObject_WallGetXYpointInSurface for a sample point, passing True
    ''' for the outside and False for the inside. They then look up the space at that point on the
    ''' given level.
    ''' </summary>
    Private Function RenderObject_WallGetOutsideSpaceNum(ByRef Vertices() As Tessellation.Vertex, ByVal LevelNum As Integer, ByRef WallAzimuth As Surface.WallAz, ByRef IsGableWall As Boolean) As UInt16
        Dim PointXY As Tessellation.Vertex
        PointXY = RenderObject_WallGetXYpointInSurface(Vertices, WallAzimuth, True, IsGableWall)
        Return RenderObject_GetSpaceNum(LevelNum, PointXY)
    End Function
    Private Function RenderObject_WallGetInsideSpaceNum(ByRef Vertices() As Tessellation.Vertex, ByVal LevelNum As Integer, ByRef WallAzimuth As Surface.WallAz, ByRef IsGableWall As Boolean) As UInt16
        Dim PointXY As Tessellation.Vertex
        PointXY = RenderObject_WallGetXYpointInSurface(Vertices, WallAzimuth, False, IsGableWall)
        Return RenderObject_GetSpaceNum(LevelNum, PointXY)
    End Function
#End Region

End Class
