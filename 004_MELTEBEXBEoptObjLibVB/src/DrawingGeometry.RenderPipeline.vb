Option Strict Off
Option Explicit On
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region " Declarations "
#End Region

#Region " RenderObject methods "
    Private Function GetSpaceVolumeForSpaceUnderRoof(ByRef SpaceNum As Integer, ByRef rSurfaces As SurfaceArrayList) As Single
        'Returns sum of volumes of these components:
        '  rSurfaces between spaces above/below SpaceNum
        '         Notes:  1. used to calc vol of attic under roof, relevant for radiant barrier
        Dim iSurface, iVertex, iPolygon, i As Integer
        Dim PartPolygonArray() As Tessellation.PolygonType
        Dim FlatBasePopulated() As Tessellation.PolygonType
        Dim BaseZ As Double
        Dim Fully3D As Boolean
        Dim UnusedRoofColorArray(0) As Tessellation.PolygonType
        Dim Tess As ClsBEopt_DrawingTesselation = ClsBEopt_DrawingTesselation.Instance

        GetSpaceVolumeForSpaceUnderRoof = 0
        ' The loop is bounded by NumSurfaces, not by the length of rSurfaces, so the two must
        ' agree.
        For iSurface = 0 To NumSurfaces - 1
            With rSurfaces(iSurface)
                ' Only roofs directly over SpaceNum with the outside above are counted. The roof's
                ' first vertex is taken as the base height of the whole surface.
                If .SurfaceType = Surface.SurfaceTypeEnum.Roof And .SpaceBelow = SpaceNum And spaces(.SpaceAbove).SpaceType = Space.SpaceTypeEnum.Outside Then
                    'Store roof base z
                    BaseZ = .Vertices(0).z
                    'Get array of tessellated polygons for this surface
                    FlatBasePopulated = Nothing
                    Fully3D = False
                    PartPolygonArray = Tess.TESS_TriangulateSurface(.Vertices, UnusedRoofColorArray, UnusedRoofColorArray, .SurfaceAzimuth, .SurfaceTilt, Fully3D)
                    ' This is a side effect on the shared renderer, made even though only a volume
                    ' is being computed here.
                    If Fully3D Then DwgRenderer.REN_SetWindowIsOffWall()
                    'If more than 1 polygon is stored, this is a pitched roof with non-zero roof base
                    If UBound(PartPolygonArray(0).Vertices) > 0 Then
                        For iPolygon = 0 To UBound(PartPolygonArray)
                            'Roof polygons are not guaranteed to be convex
                            'Triangulate roof top polygons and calc volume separately
                            'NOTE:  This is a very expensive operation for pitched roof case
                            'No roof triangulation should be performed in ClsBEoptGable_DrawingTesselation
                            'Redimension temp poly array to empty
                            ReDim FlatBasePopulated(0)
                            'Redimension temp poly array to fit a single (triangle) base polygon
                            ReDim FlatBasePopulated(0).Vertices(PartPolygonArray(iPolygon).Vertices.Length - 1)
                            'Populate triangle vertices of the base
                            For iVertex = 0 To PartPolygonArray(iPolygon).Vertices.Length - 1
                                FlatBasePopulated(0).Vertices(iVertex).x = PartPolygonArray(iPolygon).Vertices(iVertex).x
                                FlatBasePopulated(0).Vertices(iVertex).y = PartPolygonArray(iPolygon).Vertices(iVertex).y
                                FlatBasePopulated(0).Vertices(iVertex).z = PartPolygonArray(iPolygon).Vertices(iVertex).z
                            Next
                            'Set base z of the triangle base
                            For iVertex = 0 To 2
                                FlatBasePopulated(0).Vertices(iVertex).z = BaseZ
                            Next

                            'Redimension the base polygon array to add roof part
                            ReDim Preserve FlatBasePopulated(1)
                            'Copy the roof vertices into to the last polygon
                            ReDim Preserve FlatBasePopulated(1).Vertices(PartPolygonArray(iPolygon).Vertices.Length - 1)
                            For iVertex = 0 To PartPolygonArray(iPolygon).Vertices.Length - 1
                                FlatBasePopulated(1).Vertices(iVertex).x = PartPolygonArray(iPolygon).Vertices(iVertex).x
                                FlatBasePopulated(1).Vertices(iVertex).y = PartPolygonArray(iPolygon).Vertices(iVertex).y
                                FlatBasePopulated(1).Vertices(iVertex).z = PartPolygonArray(iPolygon).Vertices(iVertex).z

                            Next
                            'Check if each roof side is in the base; if so connect base to roof side
                            'with extra polygons to be used in volume calculation
                            For iVertex = 0 To 2
                                i = (iVertex + 1) Mod 3
                                'Exclude sides in the base
                                If Not (PartPolygonArray(iPolygon).Vertices(iVertex).z = BaseZ AndAlso PartPolygonArray(iPolygon).Vertices(i).z = BaseZ) Then
                                    'Augment the polygon array
                                    ReDim Preserve FlatBasePopulated(UBound(FlatBasePopulated) + 1)
                                    If PartPolygonArray(iPolygon).Vertices(iVertex).z = BaseZ Then
                                        'New 3-vertex polygon (triangle) is a vertical plane with vertex i at the base
                                        ReDim FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(2)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(0) = PartPolygonArray(iPolygon).Vertices(iVertex)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(1) = PartPolygonArray(iPolygon).Vertices(i)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(2) = PartPolygonArray(iPolygon).Vertices(i)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(1).z = BaseZ
                                    ElseIf PartPolygonArray(iPolygon).Vertices(i).z = BaseZ Then
                                        'New 3-vertex polygon (triangle) is a vertical plane with vertex iVertex at the base
                                        ReDim FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(2)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(0) = PartPolygonArray(iPolygon).Vertices(iVertex)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(1) = PartPolygonArray(iPolygon).Vertices(i)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(2) = PartPolygonArray(iPolygon).Vertices(iVertex)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(0).z = BaseZ
                                    Else
                                        'New 4-vertex polygon is a vertical plane
                                        ReDim FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(3)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(0) = PartPolygonArray(iPolygon).Vertices(iVertex)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(1) = PartPolygonArray(iPolygon).Vertices(i)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(2) = PartPolygonArray(iPolygon).Vertices(i)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(3) = PartPolygonArray(iPolygon).Vertices(iVertex)
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(0).z = BaseZ
                                        FlatBasePopulated(UBound(FlatBasePopulated)).Vertices(1).z = BaseZ
                                    End If
                                End If
                            Next
                            'Accumulate the volumes of all portions under the roof; the space volume will be calculated for each surface
                            'Input: number of polygons in the polygon array, the polygon array
                            GetSpaceVolumeForSpaceUnderRoof += MathRoutines.MATH_VolumeOfPolyhedronUnderRoof(UBound(FlatBasePopulated) + 1, FlatBasePopulated, FlatBasePopulated(0).Vertices(0))
                        Next
                    End If
                End If
            End With
        Next
    End Function

    Private Function GetNumSurfacesByType(ByRef SurfaceType As Surface.SurfaceTypeEnum, ByRef rSurfaces As SurfaceArrayList) As Short
        Dim i As Integer

        GetNumSurfacesByType = 0
        ' Counts only the first NumSurfaces entries. The Short result limits the count to 32767.
        For i = 0 To NumSurfaces - 1
            With rSurfaces(i)
                If .SurfaceType = SurfaceType Then
                    GetNumSurfacesByType = GetNumSurfacesByType + 1
                End If
            End With
        Next
    End Function

    ''' <summary>
    ''' e holds one option per line in the form name|value. Every line with a non-empty name must
    ''' contain a "|", otherwise option_split(1) is out of range. Text after a second "|" is
    ''' ignored.
    ''' </summary>
    Public Sub GeometryAffectedHandler(ByVal e As String)
        If Not IsNothing(e) AndAlso e IsNot String.Empty Then
            'Reset rendering options to default
            ResetRenderingOptions()

            Dim options As String() = e.Split({Environment.NewLine}, StringSplitOptions.None)
            For Each option_ In options
                Dim option_split As String() = option_.Split({"|"}, StringSplitOptions.None)
                If option_split(0) <> String.Empty Then
                    SetRenderingOption(option_split(0), option_split(1))
                End If
            Next
        End If
    End Sub

    Public Overridable Sub RenderObject_Create(ByVal RenderObject As Boolean, Optional ByVal UpdateVisibleCategories As Boolean = True)
        Dim GridSpaceNumStored_tmp(,,) As UShort
        Dim BldgCreated As Boolean
        'Returned as true if anything is drawn
        Const Window_LW_FtFrac As Single = 1.0!

        'Get all surfaces
        Surfaces.Clear()
        IslandBorderSurfaces.Clear()
        NumSurfaces = 0
        NumIslandBorderSurfaces = 0

        'Before populating surfaces, make sure building is non-trivial,
        'i.e., there is volume to be displayed other than FloorRecess volumes
        Dim DrawnCellsBoundary As DrawingGeometry.DrawnCellsBoundary = CalculateDrawnCellsBoundaryForGridSpaceNumStored(False)
        Dim DrawGrid As Boolean = True
        ' MaxX and MaxY stay at -1 only when no cell on levels 1 to 6 is in use, so an empty plan
        ' draws nothing.
        If DrawnCellsBoundary.MaxX = -1 AndAlso DrawnCellsBoundary.MaxY = -1 Then DrawGrid = False

        If DrawGrid Then
            'Add ForTooltips floors
            RenderObject_GetSurfacesFloors(Surface.SurfaceTypeEnum.FloorForTooltips, DrawnCellsBoundary)
            'Copy GridSpaceNumStored before changes involved in creating the geometry (e.g. adding roofs and eaves, flipping equest floors)
            ReDim GridSpaceNumStored_tmp(7, NumGridCells.X + 1, NumGridCells.Y + 1)
            ' Array.Copy treats both arrays as flat sequences, so GridSpaceNumStored must have
            ' exactly the shape 8 x (X+2) x (Y+2) for cells to line up. The snapshot is taken
            ' after the tooltip floors and before any step that edits the grid.
            Array.Copy(GridSpaceNumStored, GridSpaceNumStored_tmp, GridSpaceNumStored.Length)
            'Add other surfaces
            RenderObject_GetSurfacesFloors(Surface.SurfaceTypeEnum.FloorSpace, DrawnCellsBoundary)
            RenderObject_GetSurfacesWalls()
            RenderObject_GetSurfacesFloors(Surface.SurfaceTypeEnum.FloorWhole, DrawnCellsBoundary)
            RenderObject_GetSurfacesFloors(Surface.SurfaceTypeEnum.FloorSim, DrawnCellsBoundary)
            'Add ForRoof floors
            RenderObject_GetSurfacesFloors(Surface.SurfaceTypeEnum.FloorForRoof, DrawnCellsBoundary)
            'Add gable polygons and roof triangle sides after
            'spaceFloors and ExtWalls are defined, in case they need to be split if tessellated
            'There is no longer an option to preserve triangulation
            'Add roofs

            RenderObject_GetSurfacesRoofs()
            'Do the next three just for Walls, before processing Roofs
            RenderObject_WallRemoveOverlappingSurfaces()
            RenderObject_RoofRemovePerimeterAtticWalls()
            RenderObject_RaiseRoofAndExpandGablesForEaves()
            RenderObject_RoofCutOffAtticWalls()
            'Do the next two for Roofs (including gable surfaces)
            RenderObject_RoofSplitSurfacesByBelowSpaces()
            RenderObject_RoofEnsureSpaceBelowSet()
            'Do gables (do this after ..RoofCutOffAtticWalls, which needs to process gable walls)
            RenderObject_GableSplitSurfacesByInteriorSpaces()
            'Remove Roof surfaces for inset deck and walls on deck perimeter
            RenderObject_RoofRemoveSurfacesForInsetDeck()
            'For inset decks, move Walls under deck (that cannot be affected by inset) outside the deck
            RenderObject_WallForInsetDeckAdjustForEaves()
            'Assign space master of soffit, eave, or gable roof floor
            RenderObject_GetSurfacesEavesSoffits()
            'Remove attic walls and roofs that are unused due to multistory
            RenderObject_FloorRemoveMultistory()
            'Set floor space border polygon for rendering, and
            'split at stairs which are generated in DC
            RenderObject_FloorSplitForIslands()
            RenderObject_UpdateMFOtherSurfaces()
            'Set WallHasWindow and WallHasDoor flags
            RenderObject_WallsHaveWindowsAndDoors()
            'Create doors
            RenderObject_GetSurfacesDoors(Window_LW_FtFrac)
            'Create windows
            RenderObject_GetSurfacesWindows(Window_LW_FtFrac)
            'Create overhangs
            RenderObject_WindowsOverhangs()
            'Calculate neighbor surfaces shades
            RenderObject_GetSurfacesNeighbors()
            'Update ExtFoundationPerimeter setting
            UpdateExtFoundationPerimeterSurfaces()
            'Flip eQUEST floors
            FlipEquestFloors()
            'Restore the stored GridSpaceNum after geometry is created so that GetGridSpaceNum functions work
            Array.Copy(GridSpaceNumStored_tmp, GridSpaceNumStored, GridSpaceNumStored_tmp.Length)

        Else
            ' NumSurfaces is still 0 here. The renderer receives an empty list, which replaces any
            ' previous building.
            Surfaces.Clear()
        End If

        ' BldgCreated is checked only when RenderObject is True.
        BldgCreated = DwgRenderer.CreateObject(NumSurfaces, Surfaces, BuildingOrientation)

        If RenderObject Then
            'Render object
            DwgRenderer.REN_Render()

            'Check some things with the new geometry
            IntegrityCheck(BldgCreated, DrawnCellsBoundary)
        End If

        'Create RenderLayer
        If UpdateVisibleCategories Then CType(Me, BEoptEvent).RaiseGeometryChangedEvent(Me, New EventArgs)
    End Sub

    Public Function CalculateDrawnCellsBoundaryForGridSpaceNumStored(ByVal AlsoCheckSpaceDisplayed As Boolean) As DrawingGeometry.DrawnCellsBoundary
        'Find boundaries in cells to save space during rendering
        Dim lvl As Short, i As Integer, j As Integer
        With CalculateDrawnCellsBoundaryForGridSpaceNumStored
            ' These are sentinels: if no cell is found, Min stays above any index and Max stays at
            ' -1, which callers test for.
            .MinX = NumGridCells.X + 1
            .MaxX = -1
            .MinY = NumGridCells.Y + 1
            .MaxY = -1
            .MaxLvl = -1
            ' Levels 0 and 7 of GridSpaceNumStored are never scanned.
            For lvl = 1 To 6
                For i = 0 To NumGridCells.X
                    For j = 0 To NumGridCells.Y
                        ' Any non-zero space number counts as drawn. For cells at (3,5) and (10,2)
                        ' on level 2, the result is MinX 3, MaxX 10, MinY 2, MaxY 5, MaxLvl 2.
                        If GridSpaceNumStored(lvl, i, j) Then
                            If i < .MinX Then .MinX = i
                            If i > .MaxX Then .MaxX = i
                            If j < .MinY Then .MinY = j
                            If j > .MaxY Then .MaxY = j
                            If lvl > .MaxLvl Then .MaxLvl = lvl
                        End If
                    Next
                Next
            Next
            'Only spaces with surfaces for the current level are rendered
            If AlsoCheckSpaceDisplayed Then
                ' Displayed cells are treated as lying on the active level, which can raise
                ' MaxLvl.
                lvl = ActiveLevelNum
                For i = 0 To NumGridCells.X
                    For j = 0 To NumGridCells.Y
                        If GridSpaceNumDisplayed(i, j) Then
                            If i < .MinX Then .MinX = i
                            If i > .MaxX Then .MaxX = i
                            If j < .MinY Then .MinY = j
                            If j > .MaxY Then .MaxY = j
                            If lvl > .MaxLvl Then .MaxLvl = lvl
                        End If
                    Next
                Next
            End If


        End With
    End Function

    Private Sub RenderObject_WallsHaveWindowsAndDoors()
        Dim i As Integer
        'Walls without these window or door flags will be rendered shorter than those with such surfaces.
        For i = 0 To NumSurfaces - 1
            With Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                    'Check for windows in any direction with outside or recess spaces
                    If spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside OrElse spaces(.SpaceExterior).IsFloorOnly Then
                        ' A window also needs an interior space that can have windows, while a
                        ' door needs only the exterior condition. Flags are only ever set to True
                        ' here and are not cleared.
                        If spaces(.SpaceInterior).CanHaveWindows Then .WallHasWindow = True
                    End If
                    If spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside OrElse spaces(.SpaceExterior).IsFloorOnly Then .WallHasDoor = True
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Steps one cell from (WalkCellX, WalkCellY) in WalkDirection only if the neighbour passes
    ''' every enabled continuity check. The cell is updated through ByRef only on success. LevelNum
    ''' - 1 and LevelNum + 1 index GridSpaceNumStored, so LevelNum must stay within 1 to 6. The four
    ''' Case blocks differ only in the neighbour offset, so a change to one must be copied to all
    ''' four.
    ''' </summary>
    Private Function RenderObject_TryWalk(ByRef WalkDirection As WalkDir, ByRef LevelNum As Short, ByRef WalkCellX As Integer, ByRef WalkCellY As Integer, ByRef SpaceAboveNum As Integer, ByRef SpaceBelowNum As Integer, ByRef SpaceAboveAboveNum As Integer, ByRef SplitFloorsBelow As Boolean, ByRef SplitFloors As Boolean, ByRef SplitFloorsAbove As Boolean, ByRef SplitFloorsForRoof As Boolean, ByRef SplitFloorsMultispace As Boolean) As Boolean
        RenderObject_TryWalk = False
        Select Case WalkDirection
            Case WalkDir.WalkingUp
                'Coordinate checks
                If WalkCellY - 1 > 0 Then
                    'Continuity check for space above
                    If SplitFloors AndAlso GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY - 1) = SpaceAboveNum OrElse Not SplitFloors AndAlso spaces(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY - 1)).SpaceType Then
                        'If crawlbelow.space type is unconditioned, this space is treated like a recess/basement so don't sweep through it
                        If SplitFloorsMultispace Then
                            If spaces(SpaceAboveNum).IsMultiSpace = False Then GoTo Cont1
                            If spaces(SpaceAboveNum).IsMultiSpace Then
                                If SpaceBelowNum = GetMultiSpaceBelow(LevelNum - 1, WalkCellX, WalkCellY - 1) Then GoTo Cont1
                            End If
                        Else
                            GoTo Cont1
                        End If
                        ' Reaching this line means the multispace check failed, so the function
                        ' returns False. Every passed check jumps past its Exit Function to the
                        ' next label.
                        Exit Function
Cont1:
                        'Continuity check for space below
                        If SplitFloorsBelow Then
                            If GetMultiSpaceBelow(LevelNum - 1, WalkCellX, WalkCellY - 1) = SpaceBelowNum Then GoTo Cont2
                        Else
                            GoTo Cont2
                        End If
                        Exit Function
Cont2:
                        'Continuity check for space above-above
                        If SplitFloorsAbove AndAlso GridSpaceNumStored(LevelNum + 1, WalkCellX, WalkCellY - 1) = SpaceAboveAboveNum OrElse Not SplitFloorsAbove Then
                            ' With SplitFloorsForRoof, the neighbour's pair of spaces on this
                            ' level and the level below must also qualify as a floor for roof.
                            If SplitFloorsForRoof AndAlso RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY - 1), GridSpaceNumStored(LevelNum - 1, WalkCellX, WalkCellY - 1)) OrElse Not SplitFloorsForRoof Then
                                WalkCellY = WalkCellY - 1
                                RenderObject_TryWalk = True
                            End If
                        End If
                    End If
                End If
            Case WalkDir.WalkingDown
                'Coordinate checks
                If WalkCellY < NumGridCells.Y Then
                    'Continuity check for space above
                    If SplitFloors AndAlso GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY + 1) = SpaceAboveNum OrElse Not SplitFloors AndAlso spaces(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY + 1)).SpaceType Then
                        'If crawlbelow.space type is unconditioned, this space is treated like a recess/basement so don't sweep through it
                        If SplitFloorsMultispace Then
                            If spaces(SpaceAboveNum).IsMultiSpace = False Then GoTo Cont3
                            If spaces(SpaceAboveNum).IsMultiSpace Then
                                If SpaceBelowNum = GetMultiSpaceBelow(LevelNum - 1, WalkCellX, WalkCellY + 1) Then GoTo Cont3
                            End If
                        Else
                            GoTo Cont3
                        End If
                        Exit Function
Cont3:
                        'Continuity check for space below
                        If SplitFloorsBelow Then
                            If GetMultiSpaceBelow(LevelNum - 1, WalkCellX, WalkCellY + 1) = SpaceBelowNum Then GoTo Cont4
                        Else
                            GoTo Cont4
                        End If
                        Exit Function
Cont4:
                        'Continuity check for space above-above
                        If SplitFloorsAbove AndAlso GridSpaceNumStored(LevelNum + 1, WalkCellX, WalkCellY + 1) = SpaceAboveAboveNum OrElse Not SplitFloorsAbove Then
                            If SplitFloorsForRoof AndAlso RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY + 1), GridSpaceNumStored(LevelNum - 1, WalkCellX, WalkCellY + 1)) OrElse Not SplitFloorsForRoof Then
                                WalkCellY = WalkCellY + 1
                                RenderObject_TryWalk = True
                            End If
                        End If
                    End If
                End If
            Case WalkDir.WalkingLeft
                'Coordinate checks
                If WalkCellX - 1 > 0 Then
                    'Continuity check for space above
                    If SplitFloors AndAlso GridSpaceNumStored(LevelNum, WalkCellX - 1, WalkCellY) = SpaceAboveNum OrElse Not SplitFloors AndAlso spaces(GridSpaceNumStored(LevelNum, WalkCellX - 1, WalkCellY)).SpaceType Then
                        'If crawlbelow.space type is unconditioned, this space is treated like a recess/basement so don't sweep through it
                        If SplitFloorsMultispace Then
                            If spaces(SpaceAboveNum).IsMultiSpace = False Then GoTo Cont5
                            If spaces(SpaceAboveNum).IsMultiSpace Then
                                If SpaceBelowNum = GetMultiSpaceBelow(LevelNum - 1, WalkCellX - 1, WalkCellY) Then GoTo Cont5
                            End If
                        Else
                            GoTo Cont5
                        End If
                        Exit Function
Cont5:
                        'Continuity check for space below
                        If SplitFloorsBelow Then
                            If GetMultiSpaceBelow(LevelNum - 1, WalkCellX - 1, WalkCellY) = SpaceBelowNum Then GoTo Cont6
                        Else
                            GoTo Cont6
                        End If
                        Exit Function
Cont6:
                        'Continuity check for space above-above
                        If SplitFloorsAbove AndAlso GridSpaceNumStored(LevelNum + 1, WalkCellX - 1, WalkCellY) = SpaceAboveAboveNum OrElse Not SplitFloorsAbove Then
                            If SplitFloorsForRoof AndAlso RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX - 1, WalkCellY), GridSpaceNumStored(LevelNum - 1, WalkCellX - 1, WalkCellY)) OrElse Not SplitFloorsForRoof Then
                                WalkCellX = WalkCellX - 1
                                RenderObject_TryWalk = True
                            End If
                        End If
                    End If
                End If
            Case WalkDir.WalkingRight
                'Coordinate checks
                If WalkCellX < NumGridCells.X Then
                    'Continuity check for space above
                    If SplitFloors AndAlso GridSpaceNumStored(LevelNum, WalkCellX + 1, WalkCellY) = SpaceAboveNum OrElse Not SplitFloors AndAlso spaces(GridSpaceNumStored(LevelNum, WalkCellX + 1, WalkCellY)).SpaceType Then
                        'If crawlbelow.space type is unconditioned, this space is treated like a recess/basement so don't sweep through it
                        If SplitFloorsMultispace Then
                            If spaces(SpaceAboveNum).IsMultiSpace = False Then GoTo Cont7
                            If spaces(SpaceAboveNum).IsMultiSpace Then
                                If SpaceBelowNum = GetMultiSpaceBelow(LevelNum - 1, WalkCellX + 1, WalkCellY) Then GoTo Cont7
                            End If
                        Else
                            GoTo Cont7
                        End If
                        Exit Function
Cont7:
                        'Continuity check for space below
                        If SplitFloorsBelow Then
                            If GetMultiSpaceBelow(LevelNum - 1, WalkCellX + 1, WalkCellY) = SpaceBelowNum Then GoTo Cont8
                        Else
                            GoTo Cont8
                        End If
                        Exit Function
Cont8:
                        'Continuity check for space above-above
                        If SplitFloorsAbove AndAlso GridSpaceNumStored(LevelNum + 1, WalkCellX + 1, WalkCellY) = SpaceAboveAboveNum OrElse Not SplitFloorsAbove Then
                            If SplitFloorsForRoof AndAlso RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX + 1, WalkCellY), GridSpaceNumStored(LevelNum - 1, WalkCellX + 1, WalkCellY)) OrElse Not SplitFloorsForRoof Then
                                WalkCellX = WalkCellX + 1
                                RenderObject_TryWalk = True
                            End If
                        End If
                    End If
                End If
        End Select
    End Function

    ''' <summary>
    ''' Follows a floor outline one cell at a time. The return value is True when the direction
    ''' changed (a corner of the outline), not when a step was made. For example, walking Left, if
    ''' the first candidate Up succeeds the cell moves up and True is returned; if only straight-on
    ''' Left succeeds, False is returned.
    ''' </summary>
    Private Function RenderObject_WalkOneStep(ByRef CurrDirection As WalkDir, ByRef SpaceAboveNum As Integer, ByRef SpaceBelowNum As Integer, ByRef SpaceAboveAboveNum As Integer, ByRef LevelNum As Short, ByRef WalkCellX As Integer, ByRef WalkCellY As Integer, ByRef SplitFloorsBelow As Boolean, ByRef SplitFloors As Boolean, ByRef SplitFloorsAbove As Boolean, ByRef SplitFloorsForRoof As Boolean, ByRef SplitFloorsMultispace As Boolean) As Boolean
        RenderObject_WalkOneStep = False
        Dim TurnDirection As WalkDir, SearchDirection(4) As WalkDir, Counter As Short, GoodWalk As Boolean
        TurnDirection = CurrDirection

        'Set up cww search to search outward along a currently found perimeter
        Select Case CurrDirection
            Case WalkDir.WalkingLeft
                SearchDirection(1) = WalkDir.WalkingUp
                SearchDirection(2) = WalkDir.WalkingLeft
                SearchDirection(3) = WalkDir.WalkingDown
                SearchDirection(4) = WalkDir.WalkingRight
            Case WalkDir.WalkingRight
                SearchDirection(1) = WalkDir.WalkingDown
                SearchDirection(2) = WalkDir.WalkingRight
                SearchDirection(3) = WalkDir.WalkingUp
                SearchDirection(4) = WalkDir.WalkingLeft
            Case WalkDir.WalkingUp
                SearchDirection(1) = WalkDir.WalkingRight
                SearchDirection(2) = WalkDir.WalkingUp
                SearchDirection(3) = WalkDir.WalkingLeft
                SearchDirection(4) = WalkDir.WalkingDown
            Case WalkDir.WalkingDown
                SearchDirection(1) = WalkDir.WalkingLeft
                SearchDirection(2) = WalkDir.WalkingDown
                SearchDirection(3) = WalkDir.WalkingRight
                SearchDirection(4) = WalkDir.WalkingUp
        End Select

        ' Candidates are tried in order and the first success stops the search, leaving
        ' CurrDirection on that direction. If none succeed, the cell is unchanged and
        ' CurrDirection ends on SearchDirection(4), the reverse. A dead end therefore also returns
        ' True, although no step was taken.
        For Counter = 1 To 4
            If Not GoodWalk Then
                GoodWalk = RenderObject_TryWalk(SearchDirection(Counter), LevelNum, WalkCellX, WalkCellY, SpaceAboveNum, SpaceBelowNum, SpaceAboveAboveNum, SplitFloorsBelow, SplitFloors, SplitFloorsAbove, SplitFloorsForRoof, SplitFloorsMultispace)
                CurrDirection = SearchDirection(Counter)
            End If
        Next
        If CurrDirection <> TurnDirection Then RenderObject_WalkOneStep = True
    End Function

#End Region

End Class
