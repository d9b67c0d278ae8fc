' Reworks the building's grid of space numbers and its Surfaces list so that roofs, floors and
' gable walls agree before rendering and simulation. Grid routines read and rewrite
' GridSpaceNumStored, which is indexed by level and by cell X and Y. Surface routines append to,
' edit or call RemoveSurface on the shared Surfaces array counted by NumSurfaces, and look up
' space types in spaces. RenderObject_GetSurfacesRoofs turns each FloorForRoof surface into roof
' surfaces through an external edge generator, then hands them to gable and wall-adjustment
' helpers. Loops that may remove surfaces recheck NumSurfaces on each pass, because a For bound is
' fixed when the loop starts.
Option Strict On
Option Explicit On

Partial Public Class DrawingGeometry
    Inherits BEoptCommon.DBProjectObject

#Region "Members/Declarations"

#End Region

#Region "Render Relations"
''' <summary>
''' Drops surfaces where a space with IsMFSpace set meets outside, ground, slab or flat roof deck,
''' or meets another IsMFSpace space. The interior/exterior pair is tested first, then the
''' above/below pair. AndAlso binds tighter than OrElse, so the final clause of each condition (both
''' sides IsMFSpace) is a separate alternative. Whole-floor and tooltip floor surfaces are never
''' tested.
''' </summary>
Private Sub RenderObject_UpdateMFOtherSurfaces()
    With Me
        Dim i As Integer
        For i = 0 To NumSurfaces - 1
            ' The For bound was fixed when the loop began, so once removals shrink NumSurfaces
            ' below i this ends the loop instead of reading past the live surfaces.
            If i > NumSurfaces - 1 Then Exit For
            If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorWhole OrElse Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorForTooltips Then Continue For 'don't send to APIs

            If (spaces(Surfaces(i).SpaceInterior).IsMFSpace AndAlso
               (spaces(Surfaces(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside OrElse
                spaces(Surfaces(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Slab OrElse
                spaces(Surfaces(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Ground OrElse
                spaces(Surfaces(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck OrElse
                spaces(Surfaces(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Slab)) OrElse
               (spaces(Surfaces(i).SpaceExterior).IsMFSpace AndAlso
                   (spaces(Surfaces(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.Outside OrElse
                    spaces(Surfaces(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.Ground OrElse
                    spaces(Surfaces(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck OrElse
                    spaces(Surfaces(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.Slab)) OrElse
                spaces(Surfaces(i).SpaceInterior).IsMFSpace AndAlso spaces(Surfaces(i).SpaceExterior).IsMFSpace Then
                ' Continue For keeps the above/below test from running on whatever surface index i
                ' holds after the removal.
                RemoveSurface(i)
                Continue For
            End If
            If (spaces(Surfaces(i).SpaceAbove).IsMFSpace AndAlso
               (spaces(Surfaces(i).SpaceBelow).SpaceType = Space.SpaceTypeEnum.Ground OrElse
                spaces(Surfaces(i).SpaceBelow).SpaceType = Space.SpaceTypeEnum.Outside)) OrElse
               (spaces(Surfaces(i).SpaceBelow).IsMFSpace AndAlso
                   (spaces(Surfaces(i).SpaceAbove).SpaceType = Space.SpaceTypeEnum.Ground OrElse
                    spaces(Surfaces(i).SpaceAbove).SpaceType = Space.SpaceTypeEnum.Outside)) OrElse
                spaces(Surfaces(i).SpaceBelow).IsMFSpace AndAlso spaces(Surfaces(i).SpaceAbove).IsMFSpace Then
                RemoveSurface(i)
            End If
        Next
    End With
End Sub

''' <summary>
''' Deletes ceiling surfaces on LevelNum whose vertex list matches Vertices point for point, in the
''' same order and with the same count. A polygon with the same corners but a different starting
''' vertex or winding is not matched. Every match found is removed, and the arguments are only read.
''' </summary>
Private Sub RenderObject_CeilingRemoveFloatingSurface(ByRef Vertices() As BEoptCommon.Tessellation.Vertex, ByRef LevelNum As Integer)
    With Me
        Dim i As Integer, j As Integer
        For i = 0 To .NumSurfaces - 1
            ' Same guard as the other removal loops: RemoveSurface below can shrink NumSurfaces
            ' while the For bound stays fixed.
            If i > .NumSurfaces - 1 Then Exit For
            If .Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Ceiling AndAlso
                UBound(.Surfaces(i).Vertices) = UBound(Vertices) AndAlso
                .Surfaces(i).SurfaceLevel = LevelNum Then
                Dim VerticesEqual As Boolean = True
                For j = 0 To UBound(Vertices)
                    If Not MATH_PointsEqual(Vertices(j), .Surfaces(i).Vertices(j), False) Then VerticesEqual = False
                Next
                If VerticesEqual Then RemoveSurface(i)
            End If
        Next
    End With
End Sub

''' <summary>
''' Returns the index of the first surface of FloorType on LevelNum whose HorizGridCells include the
''' cell (CellX, CellY), searching in index order; -1 means no such surface covers that cell.
''' </summary>
Private Function SurfaceNumForFloorWithCell(ByRef FloorType As Surface.SurfaceTypeEnum, LevelNum As Integer, ByRef CellX As Integer, ByRef CellY As Integer) As Short
    With Me
        Dim i As Integer
        For i = 0 To .NumSurfaces - 1
            If .Surfaces(i).SurfaceType = FloorType AndAlso .Surfaces(i).SurfaceLevel = LevelNum Then
                Dim iCell As Cell
                For Each iCell In .Surfaces(i).HorizGridCells
                    If iCell.X = CellX AndAlso iCell.Y = CellY Then
                        Return CType(i, Short)
                    End If
                Next
            End If
        Next
        Return -1S 'nothing found
    End With
End Function

'Simple roof (attic or other space is allowed below)
Private Sub RenderObject_CeilingAddRoofSpaceNum(ByRef DrawnCellsBounds As DrawnCellsBoundary)
    ' For levels 1 up to at most 4, each qualifying defined cell writes space number 21 into the
    ' cell directly above it when that cell is still undefined, so levels up to 5 can be written.
    ' A cell qualifies if it is not under a roof and is not roof, slab or flat roof deck. Example:
    ' with MaxLvl 2, a qualifying space at level 2 in cell (3,4) whose level-3 cell is undefined
    ' sets that level-3 cell to 21.
    Dim k As Integer, i As Integer, j As Integer, SpaceNum As UShort, AboveSpace As UShort

    'Loop for all sub roofs surfaces
    For k = 1 To Math.Min(4S, DrawnCellsBounds.MaxLvl)
        For i = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For j = DrawnCellsBounds.MaxY To DrawnCellsBounds.MinY Step -1
                SpaceNum = GridSpaceNumStored(k, i, j)
                ' Greater than Undefined counts as defined, so this relies on Undefined ordering
                ' below every real space type.
                If CType(spaces(SpaceNum).SpaceType, Space.SpaceTypeEnum) > Space.SpaceTypeEnum.Undefined AndAlso Not spaces(SpaceNum).IsUnderRoof AndAlso spaces(SpaceNum).SpaceType <> Space.SpaceTypeEnum.Roof AndAlso spaces(SpaceNum).SpaceType <> Space.SpaceTypeEnum.Slab AndAlso spaces(SpaceNum).SpaceType <> Space.SpaceTypeEnum.FlatRoofDeck Then
                    'Space has been defined--check if above cell has been defined
                    AboveSpace = GridSpaceNumStored(k + 1, i, j)
                    If CType(spaces(AboveSpace).SpaceType, Space.SpaceTypeEnum) = Space.SpaceTypeEnum.Undefined Then
                        'Assign the above cell to be a roof space
                        GridSpaceNumStored(k + 1, i, j) = 21
                    End If
                End If
            Next
        Next
    Next
End Sub

''' <summary>
''' Walks levels 2 up to at most 5. Beneath every cell holding a defined space, it resets a
''' slab-type space in the cell one level down to space number 0. Slab cells that lie under
''' undefined cells keep their value.
''' </summary>
Private Sub RenderObject_SlabRemoveSpaceNum(ByRef DrawnCellsBounds As DrawnCellsBoundary)
    Dim k As Integer, i As Integer, j As Integer
    'Level loop, skip the first level b/c it can never be this condition
    For k = 2 To Math.Min(5S, DrawnCellsBounds.MaxLvl)
        'Column loops
        For i = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For j = DrawnCellsBounds.MaxY To DrawnCellsBounds.MinY Step -1
                Dim SpaceNum As UShort = GridSpaceNumStored(k, i, j) 'If this is the current level
                If CType(spaces(SpaceNum).SpaceType, Space.SpaceTypeEnum) > Space.SpaceTypeEnum.Undefined Then
                    Dim BelowSpaceNum As UShort = GridSpaceNumStored(k - 1, i, j) 'Check the space type of the one below it
                    If spaces(BelowSpaceNum).SpaceType = Space.SpaceTypeEnum.Slab Then
                        GridSpaceNumStored(k - 1, i, j) = 0 'Reset to undefined the shaftway space below
                    End If
                End If
            Next
        Next
    Next
End Sub

''' <summary>
''' Walks down the cell stack at (CellX, CellY) from CurrLevelNum, skipping IsMultiSpace cells, and
''' returns the first other space if it is defined. If that space is undefined, the result is 19 at
''' level 1 or 0. Above level 1 it is 6 when the cell one level higher is a cathedral space and 20
''' otherwise. If every level down to 0 is multi-space, the initial 0 is returned. Example: start 3,
''' level 3 multi-space, level 2 undefined gives 6 or 20 from level 3.
''' </summary>
Private Function GetMultiSpaceBelow(CurrLevelNum As Integer, ByRef CellX As Integer, ByRef CellY As Integer) As UInt16
    Dim SpaceBelowNum As UInt16 = 0 'Undefined
    For Lvl As Integer = CurrLevelNum To 0 Step -1
        Dim CurSpaceNum As UInt16 = GridSpaceNumStored(Lvl, CellX, CellY)
        If Not spaces(CurSpaceNum).IsMultiSpace Then
            SpaceBelowNum = CurSpaceNum
            If spaces(SpaceBelowNum).SpaceType > Space.SpaceTypeEnum.Undefined Then
                Exit For
            Else
                If Lvl <= 1 Then
                    SpaceBelowNum = 19 'Ground
                    Exit For
                Else
                    ' Lvl + 1 is the cell directly above the undefined one: the multi-space cell
                    ' just skipped, or, when Lvl equals CurrLevelNum, the level above the start.
                    If spaces(GridSpaceNumStored(Lvl + 1, CellX, CellY)).IsCathedralSpace Then
                        SpaceBelowNum = 6
                    Else
                        SpaceBelowNum = 20
                    End If
                    Exit For
                End If
            End If
        End If
    Next
    Return SpaceBelowNum
End Function

''' <summary>
''' Appends one flat floor surface at height LevelBottom, built from the footprint FloorVertices and
''' the grid cells it covers, resolves its above and below spaces, then normalizes it. The surface
''' is filled in at index NumSurfaces and only counted once complete.
''' </summary>
Private Sub RenderObject_AddFloorSurface(ByRef FloorVertices() As BEoptCommon.Tessellation.Vertex, ByRef LevelBottom As Single, ByRef SpaceAboveNum As Integer, ByRef SpaceBelowNum As Integer, ByRef FloorType As Surface.SurfaceTypeEnum, ByRef FloorGridCells As IList(Of Cell), ByRef LevelNum As Short)
    With Me
        Dim j As Integer
        .Surfaces.Resize(.NumSurfaces + 1, True)
        .Surfaces(.NumSurfaces).NumVertices = UBound(FloorVertices) + 1
        ReDim .Surfaces(.NumSurfaces).Vertices(UBound(FloorVertices))
        For j = 0 To UBound(FloorVertices)
            .Surfaces(.NumSurfaces).Vertices(j).x = FloorVertices(j).x
            .Surfaces(.NumSurfaces).Vertices(j).y = FloorVertices(j).y
            .Surfaces(.NumSurfaces).Vertices(j).z = LevelBottom
        Next
        ' Area is the cell count times one cell's footprint, each side being DrawingAreaSize
        ' divided by the grid cell count on that axis. For example, DrawingAreaSize 100 on a 50 by
        ' 50 grid gives 2 by 2 cells, so 10 cells give 40.
        .Surfaces(.NumSurfaces).SurfaceArea = CSng(FloorGridCells.Count * (DrawingAreaSize / .NumGridCells.X) * (DrawingAreaSize / .NumGridCells.Y))
        .Surfaces(.NumSurfaces).SurfaceType = FloorType
        ' For simulation floors over a multi-space, the real space below is found by walking down
        ' from the level under this one at the first grid cell only. FloorGridCells must therefore
        ' be non-empty here, and the whole floor takes the answer found at that one cell.
        If .spaces(SpaceBelowNum).IsMultiSpace AndAlso FloorType = Surface.SurfaceTypeEnum.FloorSim Then
            .Surfaces(.NumSurfaces).SpaceBelow = GetMultiSpaceBelow(LevelNum - 1, FloorGridCells(0).X, FloorGridCells(0).Y) 'For simulation, assign underlying spaces
        ElseIf .spaces(SpaceBelowNum).IsFloorOnly Then
            .Surfaces(.NumSurfaces).SpaceBelow = 20 'For the floor only simulation BC created later, we don't want to fight over space num with the floors above.
        Else
            .Surfaces(.NumSurfaces).SpaceBelow = SpaceBelowNum
        End If
        If .spaces(SpaceAboveNum).IsMultiSpace AndAlso FloorType = Surface.SurfaceTypeEnum.FloorSim Then
            ' The space above is found the same way starting at this floor's own level, and the
            ' flag records that the floor had a multi-space above it.
            .Surfaces(.NumSurfaces).SpaceAbove = GetMultiSpaceBelow(LevelNum, FloorGridCells(0).X, FloorGridCells(0).Y)
            .Surfaces(.NumSurfaces).TempIsMultiSpaceFloor = True
        Else
            .Surfaces(.NumSurfaces).SpaceAbove = SpaceAboveNum
        End If
        ' This tests the resolved SpaceAbove, so a floor-only space reached through a multi-space
        ' also makes the surface a shade; it is flagged a flat roof unless outside lies below.
        If .spaces(.Surfaces(.NumSurfaces).SpaceAbove).IsFloorOnly Then
            .Surfaces(.NumSurfaces).IsShade = True
            If .spaces(.Surfaces(.NumSurfaces).SpaceBelow).SpaceType <> Space.SpaceTypeEnum.Outside Then
                .Surfaces(.NumSurfaces).IsFlatRoof = True
            End If
        End If
        .Surfaces(.NumSurfaces).HorizGridCells.Clear()
        For Each oCell As Cell In FloorGridCells
            .Surfaces(.NumSurfaces).HorizGridCells.Add(New Cell(oCell.X, oCell.Y))
        Next
        .Surfaces(.NumSurfaces).SurfaceLevel = LevelNum
        RenderObject_CleanUpSurface(.Surfaces(.NumSurfaces))
        ' Cleanup runs before the winding check, and reversing here ensures each added floor is
        ' stored clockwise.
        If Not MATH_PolygonIsClockwise(.Surfaces(.NumSurfaces).Vertices) Then 'Make sure the surface is clockwise.
            MATH_ReversePolygon(.Surfaces(.NumSurfaces).Vertices)
        End If
        ' The count is raised before the empty check so that RemoveSurface acts on a counted
        ' surface; a cleanup that leaves no vertices discards the new floor.
        .NumSurfaces += 1
        If UBound(.Surfaces(.NumSurfaces - 1).Vertices) = -1 Then
            RemoveSurface(.NumSurfaces - 1)
        End If
    End With
End Sub

''' <summary>
''' Works on a deep clone of each FloorForRoof surface. The clone's outline is adjusted for adjacent
''' walls, which also fills the three RoofWall arrays. Its corners then go to
''' EdgeGeneratorCOM.GetRoofEdgesCOM as single-precision RoofPoints, and the returned edge pairs
''' become roof surfaces. Stories with a gable roof get their roof split next. Finally, the wall
''' arrays gathered at the start are used to adjust the new surfaces.
''' </summary>
Private Sub RenderObject_GetSurfacesRoofs()
    With Me
        Dim PolyOuterPointRoof As Surface = Nothing
        Dim i As Integer, j As Integer
        j = 0
        For i = 0 To .NumSurfaces - 1
            If i > .NumSurfaces - 1 Then Exit For
            If .Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorForRoof Then
                PolyOuterPointRoof = .Surfaces(i).DeepClone()

                Dim RoofWallEdges(0) As EdgeType
                Dim RoofWallWallSurfaceNum(0) As Short
                Dim RoofWallWallEdgeNum(0) As Short
                RenderObject_RoofPolyModifyForAdjacentWalls(PolyOuterPointRoof, .Surfaces(i).SurfaceLevel, RoofWallEdges, RoofWallWallSurfaceNum, RoofWallWallEdgeNum)
                Dim RoofVertices(PolyOuterPointRoof.NumVertices - 1) As RoofPoint
                For iVert As Integer = 0 To UBound(RoofVertices)
                    RoofVertices(iVert) = New RoofPoint With {.X = CType(PolyOuterPointRoof.Vertices(iVert).x, Single), .Y = CType(PolyOuterPointRoof.Vertices(iVert).y, Single), .Z = CType(PolyOuterPointRoof.Vertices(iVert).z, Single)}
                Next
                Dim RoofEdgesCOM As EdgeType() = (New EdgeGeneratorCOM()).GetRoofEdgesCOM(RoofVertices)

                ' Rebuilds the generator's edges coordinate by coordinate into new EdgeType
                ' instances, so later steps work on their own edge objects rather than the
                ' returned ones.
                Dim RoofEdges As EdgeType() = New EdgeType(UBound(RoofEdgesCOM)) {}
                For iEdge As Integer = 0 To UBound(RoofEdges)
                    RoofEdges(iEdge) = New EdgeType()
                    RoofEdges(iEdge)(0).X = RoofEdgesCOM(iEdge)(0).X
                    RoofEdges(iEdge)(0).Y = RoofEdgesCOM(iEdge)(0).Y
                    RoofEdges(iEdge)(0).Z = RoofEdgesCOM(iEdge)(0).Z
                    RoofEdges(iEdge)(1).X = RoofEdgesCOM(iEdge)(1).X
                    RoofEdges(iEdge)(1).Y = RoofEdgesCOM(iEdge)(1).Y
                    RoofEdges(iEdge)(1).Z = RoofEdgesCOM(iEdge)(1).Z
                Next

                ' Records the surface count before this floor's roof surfaces are added and passes
                ' it to each helper below.
                Dim CurrNumSrf As Integer = .NumSurfaces
                'Create individual surfaces from the edge pairs
                If .spaces(PolyOuterPointRoof.SpaceAbove).IsNoEavesWhenDetachedFromRoof Then 'Handle atrium case
                    RenderObject_RoofCreateSurfacesFromEdges(CurrNumSrf, RoofEdges, PolyOuterPointRoof, True)
                Else
                    RenderObject_RoofCreateSurfacesFromEdges(CurrNumSrf, RoofEdges, PolyOuterPointRoof, False)
                End If

                'Separate out adjacent surfaces at sloped ceiling/roof
                If .stories(.Surfaces(i).SurfaceLevel).RoofType = Story.RoofTypeNum.Gable Then 'Need to split this surface up into two separate surfaces
                    RenderObject_RoofApplyGableLogic(CurrNumSrf, PolyOuterPointRoof)
                End If

                RenderObject_RoofSurfacesModifyForAdjacentWalls(PolyOuterPointRoof.SurfaceLevel, CurrNumSrf, RoofWallEdges, RoofWallWallSurfaceNum, RoofWallWallEdgeNum)
            End If
        Next
    End With
End Sub

''' <summary>
''' Rewrites a roof's wall-edge list into the pieces of each edge that reach the interior of roof
''' surface RoofNum's polygon. Index 0 carries no data: both passes walk from the last entry down to
''' 1. The rebuilt list starts with an empty WallEdgeType at 0 and holds the new pieces in reverse
''' order of their source edges.
''' </summary>
Private Sub RenderObject_RoofCleanUpWallEdges(ByRef RoofEdges() As WallEdgeType, ByVal RoofNum As Integer)
    Dim i As Integer = UBound(RoofEdges)
    Dim StartPoint, PrevPoint As BEoptCommon.Tessellation.Vertex
    Dim WallEdgesNew(0) As WallEdgeType
    Dim LenWallEdge As Double
    Dim k As Integer
    Dim CurrPoint As BEoptCommon.Tessellation.Vertex

    'First remove ones for empty pipe chase
    Do While i >= 1
        If RoofEdges(i).WallEdge(1).X = NoData Then
            RenderObject_RoofRemoveWallEdge(RoofEdges, CType(i, Short))
        End If
        i -= 1
    Loop

    WallEdgesNew(0) = New WallEdgeType
    i = UBound(RoofEdges)
    Do While i >= 1
        Dim WallEdge As EdgeType = RoofEdges(i).WallEdge
        LenWallEdge = MATH_GetLengthOfLine(WallEdge(0).X, WallEdge(0).Y, WallEdge(1).X, WallEdge(1).Y)
        CurrPoint = RoofPointToVertex(WallEdge(0))
        k = 0
        Dim IncludeSegment As Boolean = True
        ' Samples the edge every 0.25 from WallEdge(0). Length 2 gives samples j = 0 to 8, ending
        ' exactly on the far end. Length 2.1 also stops at j = 8 (offset 2.0), because CInt rounds
        ' 8.4 down. Each step moves along X when the ends differ in X, otherwise along Y, so edges
        ' are stepped on one axis only.
        For j As Integer = 0 To CInt(LenWallEdge / 0.25)
            If j > 0 Then
                If Math.Abs(WallEdge(1).X - WallEdge(0).X) > 0 Then
                    CurrPoint.x += ((WallEdge(1).X - WallEdge(0).X) / Math.Abs(WallEdge(1).X - WallEdge(0).X)) * 0.25
                Else
                    CurrPoint.y += ((WallEdge(1).Y - WallEdge(0).Y) / Math.Abs(WallEdge(1).Y - WallEdge(0).Y)) * 0.25
                End If
                ' Each sample's height comes from the edge's own two ends and is rounded to three
                ' decimals.
                CurrPoint.z = GetPointZcoordinateFromAdjacentEdge(RoofPointToVertex(WallEdge(0)), RoofPointToVertex(WallEdge(1)), CurrPoint.x, CurrPoint.y)
                CurrPoint.z = Math.Round(CurrPoint.z, 3)
            End If
            Dim IsPointOnOutterEdge As Boolean = False
            ' The first sample always counts as on the outline; the last one counts only when the
            ' length is an exact multiple of 0.25.
            If VertexIsOnOutterPolygon(CurrPoint, Surfaces(RoofNum).Vertices, True) OrElse j = 0 OrElse j = LenWallEdge / 0.25 Then IsPointOnOutterEdge = True
            ' Inside or on-outline samples extend the current run. Its start is saved at k = 0,
            ' and IncludeSegment turns False once any sample lies strictly inside, so only runs
            ' touching the interior yield a piece.
            If MATH_PointIsInsidePolygon2D(Surfaces(RoofNum).Vertices, CurrPoint) OrElse IsPointOnOutterEdge Then
                If k = 0 Then
                    StartPoint = CurrPoint
                    IncludeSegment = True
                End If
                If Not IsPointOnOutterEdge Then IncludeSegment = False
                k += 1
                PrevPoint = CurrPoint
            Else
                ' A run ends at the first sample outside the polygon. It becomes a piece from
                ' StartPoint to PrevPoint when it has at least two samples and reached the
                ' interior, keeping the source edge's wall surface number.
                If k > 1 AndAlso Not IncludeSegment Then
                    Dim ubw As Integer = UBound(WallEdgesNew)
                    ReDim Preserve WallEdgesNew(UBound(WallEdgesNew) + 1)
                    WallEdgesNew(ubw + 1) = New WallEdgeType
                    WallEdgesNew(ubw + 1).WallEdge(0) = VertexToRoofPoint(StartPoint)
                    WallEdgesNew(ubw + 1).WallEdge(1) = VertexToRoofPoint(PrevPoint)
                    WallEdgesNew(ubw + 1).WallSurfaceNum = RoofEdges(i).WallSurfaceNum
                End If
                k = 0
            End If
        Next
        ' Closes a run still open when sampling reaches the end of the edge.
        If k > 1 AndAlso Not IncludeSegment Then
            Dim ubw As Integer = UBound(WallEdgesNew)
            ReDim Preserve WallEdgesNew(UBound(WallEdgesNew) + 1)
            WallEdgesNew(ubw + 1) = New WallEdgeType
            WallEdgesNew(ubw + 1).WallEdge(0) = VertexToRoofPoint(StartPoint)
            WallEdgesNew(ubw + 1).WallEdge(1) = VertexToRoofPoint(PrevPoint)
            WallEdgesNew(ubw + 1).WallSurfaceNum = RoofEdges(i).WallSurfaceNum
        End If
        i -= 1
    Loop
    ' The caller's array is replaced by the rebuilt list.
    ReDim RoofEdges(UBound(WallEdgesNew))
    WallEdgeTypeArrayCopy(WallEdgesNew, RoofEdges)
End Sub

''' <summary>
''' Deletes entry RoofWallEdgeNum by shifting every later entry down one and shrinking the array,
''' keeping the remaining order; removing the only entry leaves an empty array.
''' </summary>
Private Sub RenderObject_RoofRemoveWallEdge(ByRef RoofEdges() As WallEdgeType, ByRef RoofWallEdgeNum As Short)
    Dim i As Integer
    For i = RoofWallEdgeNum To UBound(RoofEdges) - 1
        RoofEdges(i) = RoofEdges(i + 1)
    Next
    ReDim Preserve RoofEdges(UBound(RoofEdges) - 1)
End Sub

''' <summary>
''' Repeatedly splits gable walls where a non-gable wall on the same level crosses the gable's base
''' edge, the segment from its vertex 0 to vertex 1. Each wall's direction runs from its vertex 0 to
''' its first vertex differing in X or Y at three decimals. Crossings on either end of the base edge
''' are ignored. After a crossing, both loops exit and the scan restarts from surface 0, since
''' removal and splitting change surface indexes; the Do loop ends after a pass with no crossing.
''' </summary>
Private Sub RenderObject_GableSplitSurfacesByInteriorSpaces()

    Dim GableEdge As New EdgeType
    Dim WallEdgeNearestPeak As New EdgeType
    Dim IntersectPoint1, NearPointTemp As BEoptCommon.Tessellation.Vertex
    Dim FoundIntersect1 As Boolean
    Dim i, iWall, j As Integer

    Do
        FoundIntersect1 = False
        For i = 0 To NumSurfaces - 1
            If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso
               Surfaces(i).IsGable Then 'Get gable surface
                GableEdge(0) = VertexToRoofPoint(Surfaces(i).Vertices(0))
                GableEdge(1) = VertexToRoofPoint(Surfaces(i).Vertices(1))
                'Find wall edges crossing the gable edge
                For iWall = 0 To NumSurfaces - 1
                    If Surfaces(iWall).SurfaceType = Surface.SurfaceTypeEnum.Wall And
                       Not Surfaces(iWall).IsGable And
                       Surfaces(iWall).SurfaceLevel = Surfaces(i).SurfaceLevel Then
                        WallEdgeNearestPeak(0) = VertexToRoofPoint(Surfaces(iWall).Vertices(0))
                        For j = 1 To Surfaces(iWall).NumVertices - 1
                            If Math.Round(CType(Surfaces(iWall).Vertices(j).x, Single), 3) <> Math.Round(CType(WallEdgeNearestPeak(0).X, Single), 3) Or
                               Math.Round(CType(Surfaces(iWall).Vertices(j).y, Single), 3) <> Math.Round(CType(WallEdgeNearestPeak(0).Y, Single), 3) Then
                                WallEdgeNearestPeak(1) = VertexToRoofPoint(Surfaces(iWall).Vertices(j))
                                Exit For
                            End If
                        Next
                        'Find intersection point of wall with gable
                        IntersectPoint1 = MATH_GetIntersectionPointOfTwoLines(RoofPointToVertex(GableEdge(0)), RoofPointToVertex(GableEdge(1)), RoofPointToVertex(WallEdgeNearestPeak(0)), RoofPointToVertex(WallEdgeNearestPeak(1)), NoData, True, True)
                        If IntersectPoint1.x <> NoData AndAlso
                           Not MATH_PointsEqual(IntersectPoint1, RoofPointToVertex(GableEdge(0)), False) AndAlso Not MATH_PointsEqual(IntersectPoint1, RoofPointToVertex(GableEdge(1)), False) Then
                            IntersectPoint1.z = GableEdge(0).Z
                            ' The crossing takes the base edge's height, and the top point is
                            ' where a vertical line from it meets the gable outline; when found, a
                            ' clone of the gable is split along that line.
                            NearPointTemp = RenderObject_GableGetTopPointFromBottomPoint(Surfaces(i), IntersectPoint1, NoData)
                            FoundIntersect1 = True
                            If NearPointTemp.x <> NoData Then
                                'Split surface here
                                Dim WallEdges(0) As EdgeType
                                WallEdges(0) = New EdgeType
                                WallEdges(0)(0) = VertexToRoofPoint(IntersectPoint1)
                                WallEdges(0)(1) = VertexToRoofPoint(NearPointTemp)

                                Dim RoofWallWallEdgeNum(1) As Short
                                RoofWallWallEdgeNum(1) = 0
                                Dim SurfaceNew As Surface = Surfaces(i).DeepClone
                                RenderObject_SurfaceSplit(SurfaceNew, IntersectPoint1, NearPointTemp, WallEdges, RoofWallWallEdgeNum, False, False, False)
                            End If
                            ' The original gable is removed whether or not a top point was found.
                            RemoveSurface(i)
                        End If
                    End If
                    If FoundIntersect1 Then Exit For
                Next
            End If
            If FoundIntersect1 Then Exit For
        Next
    Loop While FoundIntersect1
End Sub

''' <summary>
''' Finds the point on a gable wall's outline straight above BottomPoint, working in the wall's own
''' plane. Front or back walls use (x, z) as the frame, and others use (z, y). An upward ray starts
''' 0.05 above the bottom point and reaches 1000 higher. Edges are tried from vertex 1 onward,
''' wrapping to 0, so edge 0-1 is skipped. Example: corners (0,0,8), (20,0,8), (10,0,14) and bottom
''' (5,0,8): edge 2-0 is hit at height 11, giving (5,0,11), with the fixed coordinate from vertex 0.
''' </summary>
Private Function RenderObject_GableGetTopPointFromBottomPoint(ByRef GableSurface As Surface, ByRef BottomPoint As BEoptCommon.Tessellation.Vertex, Optional ByRef NoData As Single = -99999) As BEoptCommon.Tessellation.Vertex
    Dim TopPoint, Point1, Point2 As BEoptCommon.Tessellation.Vertex
    Dim NearSeg0, NearSeg1 As Integer
    Dim SearchPoint As BEoptCommon.Tessellation.Vertex = BottomPoint
    Dim SearchPointEnd As BEoptCommon.Tessellation.Vertex
    Dim WallFacesXAxis As Boolean
    If GableSurface.SurfaceAzimuth = Surface.WallAz.AzBack Or GableSurface.SurfaceAzimuth = Surface.WallAz.AzFront Then
        WallFacesXAxis = True
    End If
    If WallFacesXAxis Then
        SearchPoint.y = SearchPoint.z + 0.05
        SearchPointEnd = SearchPoint
        SearchPointEnd.y += 1000
    Else
        SearchPoint.x = SearchPoint.z + 0.05
        SearchPointEnd = SearchPoint
        SearchPointEnd.x += 1000
    End If
    For NearSeg0 = 1 To GableSurface.NumVertices - 1
        NearSeg1 = (NearSeg0 + 1) Mod GableSurface.NumVertices
        If WallFacesXAxis Then
            Point1.x = GableSurface.Vertices(NearSeg0).x
            Point1.y = GableSurface.Vertices(NearSeg0).z
            Point2.x = GableSurface.Vertices(NearSeg1).x
            Point2.y = GableSurface.Vertices(NearSeg1).z
        Else
            Point1.x = GableSurface.Vertices(NearSeg0).z
            Point1.y = GableSurface.Vertices(NearSeg0).y
            Point2.x = GableSurface.Vertices(NearSeg1).z
            Point2.y = GableSurface.Vertices(NearSeg1).y
        End If
        TopPoint = MATH_GetIntersectionPointOfTwoLines(Point1, Point2, SearchPoint, SearchPointEnd, NoData, True, True)
        If TopPoint.x <> NoData Then
            If WallFacesXAxis Then
                TopPoint.z = TopPoint.y
                TopPoint.y = GableSurface.Vertices(0).y
            Else
                TopPoint.z = TopPoint.x
                TopPoint.x = GableSurface.Vertices(0).x
            End If
            Return TopPoint
        End If
    Next
    ' No edge was hit, so a point with X and Y set to NoData is returned.
    TopPoint = Nothing
    TopPoint.x = NoData
    TopPoint.y = NoData
    Return TopPoint
End Function

''' <summary>
''' Replaces the below-space of each roof surface whose below space is of the MultipleSpaces type
''' with the number RenderObject_RoofGetBelowSpaceNum gives for that roof's vertices and level;
''' other roofs keep theirs.
''' </summary>
Private Sub RenderObject_RoofEnsureSpaceBelowSet()
    With Me
        Dim i As Integer
        For i = 0 To .NumSurfaces - 1
            With .Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.Roof Then
                    If spaces(.SpaceBelow).SpaceType = Space.SpaceTypeEnum.MultipleSpaces Then
                        .SpaceBelow = RenderObject_RoofGetBelowSpaceNum(.Vertices, .SurfaceLevel)
                    End If
                End If
            End With
        Next
    End With
End Sub
''' <summary>
''' For each non-rectangular wall flagged TempWallFloorOnlyExterior, moves one vertex outward by
''' EavesDepth. The vertex is the first one lying on the outline of a FloorForRoof surface on the
''' same level. It is pushed away from the first other vertex at the same height, on X and Y
''' separately. Example: a vertex at x 10 paired with one at x 4, with EavesDepth 2, moves to x 12.
''' After one move, the wall is cleaned up, its area recalculated, and its search stops.
''' </summary>
Private Sub RenderObject_WallForInsetDeckAdjustForEaves()
    Dim HasUnassignedVertices As Boolean
    With Me
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        For i = 0 To .NumSurfaces - 1
            If .Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso .Surfaces(i).TempWallFloorOnlyExterior AndAlso
                    Not MATH_SurfaceIsRectangular(.Surfaces(i).Vertices, .Surfaces(i).NumVertices) Then 'Find non-rectangular floor only walls
                HasUnassignedVertices = False
                For j = 0 To .NumSurfaces - 1
                    If .Surfaces(j).SurfaceType = Surface.SurfaceTypeEnum.FloorForRoof AndAlso .Surfaces(i).SurfaceLevel = .Surfaces(j).SurfaceLevel Then
                        For k = 0 To .Surfaces(i).NumVertices - 1
                            If VertexIsOnOutterPolygon(.Surfaces(i).Vertices(k), .Surfaces(j).Vertices, True) Then
                                Dim CornerNextTo_k As Integer
                                Dim IsFoundNextTo_k As Boolean = False
                                For CornerNextTo_k = 0 To .Surfaces(i).NumVertices - 1
                                    If CornerNextTo_k <> k AndAlso .Surfaces(i).Vertices(k).z = .Surfaces(i).Vertices(CornerNextTo_k).z Then
                                        IsFoundNextTo_k = True
                                        Exit For
                                    End If
                                Next
                                ' With no other vertex at that height, the vertex loop ends with
                                ' no change, and HasUnassignedVertices stays False, so the next
                                ' FloorForRoof surface is still tried.
                                If Not IsFoundNextTo_k Then Exit For

                                If Math.Abs(.Surfaces(i).Vertices(k).x - .Surfaces(i).Vertices(CornerNextTo_k).x) > 0 Then
                                    .Surfaces(i).Vertices(k).x += EavesDepth * (.Surfaces(i).Vertices(k).x - .Surfaces(i).Vertices(CornerNextTo_k).x) / Math.Abs(.Surfaces(i).Vertices(k).x - .Surfaces(i).Vertices(CornerNextTo_k).x)
                                End If
                                If Math.Abs(.Surfaces(i).Vertices(k).y - .Surfaces(i).Vertices(CornerNextTo_k).y) > 0 Then
                                    .Surfaces(i).Vertices(k).y += EavesDepth * (.Surfaces(i).Vertices(k).y - .Surfaces(i).Vertices(CornerNextTo_k).y) / Math.Abs(.Surfaces(i).Vertices(k).y - .Surfaces(i).Vertices(CornerNextTo_k).y)
                                End If
                                RenderObject_CleanUpSurface(.Surfaces(i))
                                UpdateSurfaceArea(.Surfaces(i))
                                HasUnassignedVertices = True
                                Exit For
                            End If
                        Next
                    End If
                    If HasUnassignedVertices Then Exit For
                Next
            End If
        Next
    End With
End Sub
#End Region

#Region "Render Shared Functions"
#End Region

#Region "Surface Info"
#End Region

End Class
