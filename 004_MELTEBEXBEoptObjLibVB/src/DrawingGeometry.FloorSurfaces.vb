' Turns a building drawing's level, column and row grid of space numbers into wall, floor and
' ceiling surfaces, then tidies the resulting Surfaces list. Walls are built along each FloorSpace
' outline and re-oriented, and overlapping back-to-back walls are pruned. Floors are traced by
' walking the boundary of each block of like cells in GridSpaceNumStored, and floors ringed by a
' single other space are split as islands. Every routine reads and edits the shared Surfaces,
' NumSurfaces and spaces. Because removals lower NumSurfaces while For bounds stay fixed, loops
' recheck the count or restart after a removal, and the FloorSim trace rewrites GridSpaceNumStored
' and restores it before returning.
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class DrawingGeometry
    Inherits MELTEBEX.BEopt.BEoptCommon.DBProjectObject

#Region " Geometry Rendering Functions "

    ''' <summary>
    ''' Generates wall surfaces along the outline of every FloorSpace surface, then makes three more
    ''' passes over Surfaces. These reverse walls with an under-roof or cathedral interior, put
    ''' multi-family spaces on the exterior side, and retarget exteriors that are floor-only spaces.
    ''' Outlines are read from a deep clone, and a VB For bound is fixed when the loop starts, so
    ''' only the surfaces present on entry are walked even if RenderObject_AddWallSurfaces adds to
    ''' Surfaces.
    ''' </summary>
    Private Sub RenderObject_GetSurfacesWalls()

        Dim EquestSurfaces As SurfaceArrayList = Surfaces.DeepClone()

        Dim intSurface As Integer
        Dim intNextVertex As Integer
        Dim singFloorLevel As Single
        Dim singCeilingLevel As Single
        Dim intVertex As Integer
        Dim BelowSpace As Integer
        Dim bl_IsCathedralMultiSpaceBelow As Boolean

        For intSurface = 0 To NumSurfaces - 1
            With EquestSurfaces(intSurface)
                If EquestSurfaces(intSurface).SurfaceType = Surface.SurfaceTypeEnum.FloorSpace Then
                    ' Supplies singFloorLevel and singCeilingLevel for the space above this floor
                    ' surface at its level; both are handed to every wall built from this outline.
                    GetLevelTopBottom(.SpaceAbove, .SurfaceLevel, singFloorLevel, singCeilingLevel, False)

                    BelowSpace = .SpaceAbove
                    bl_IsCathedralMultiSpaceBelow = False
                    ' For a multi-space above, the cathedral flag must be read from that space
                    ' before BelowSpace is replaced by the space GetMultiSpaceBelow finds at the
                    ' surface's first horizontal grid cell; the walls are then assigned to that
                    ' looked-up space.
                    If spaces(BelowSpace).IsMultiSpace Then
                        If spaces(BelowSpace).IsCathedralSpace Then bl_IsCathedralMultiSpaceBelow = True
                        BelowSpace = GetMultiSpaceBelow(.SurfaceLevel, .HorizGridCells(0).X, .HorizGridCells(0).y)
                    End If

                    ' Spaces marked floor-only get a floor surface but no walls.
                    If spaces(BelowSpace).IsFloorOnly = False Then
                        For intVertex = 0 To .NumVertices - 1
                            ' Index of the previous vertex, wrapping at the start: with 4
                            ' vertices, vertex 0 pairs with 3 and vertex 2 with 1. NumVertices is
                            ' added before Mod because VB's Mod keeps the sign of the dividend, so
                            ' -1 Mod 4 would be -1. Each wall runs from the previous vertex to the
                            ' current one, so every edge of the closed outline is covered once.
                            intNextVertex = (intVertex - 1 + .NumVertices) Mod .NumVertices
                            RenderObject_AddWallSurfaces(.Vertices(intNextVertex).x, .Vertices(intNextVertex).y, _
                                                          .Vertices(intVertex).x, .Vertices(intVertex).y, .SurfaceLevel, _
                                                          BelowSpace, singCeilingLevel, singFloorLevel, _
                                                          bl_IsCathedralMultiSpaceBelow)
                        Next intVertex
                    End If
                End If
            End With 'Surfaces(intSurface)
        Next intSurface

        'Surface azimuths
        For intSurface = 0 To NumSurfaces - 1
            ' This pass works on Surfaces itself, not the clone, so it also sees the walls just
            ' added. Azimuth and vertex order are reversed together so the two stay consistent;
            ' the inner test exempts under-roof walls whose exterior is a porch roof overhang.
            With Surfaces(intSurface)
                If spaces(.SpaceInterior).IsUnderRoof = True OrElse .TempWallCathedralInterior = True Then
                    If Not (spaces(.SpaceInterior).IsUnderRoof AndAlso spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang) Then
                        'Then leave the azimuth and vertices as they are for those walls and cathedralinterior walls already defined
                        .SurfaceAzimuth = ReverseAzimuth(.SurfaceAzimuth)
                        MathRoutines.MATH_ReversePolygon(.Vertices)
                    End If
                End If
            End With 'Surfaces(intSurface)
        Next intSurface

        ' Normalizes surfaces touching a multi-family space so that space ends up on the exterior
        ' side. A surface already having it outside is re-aimed only when facing AzFront or
        ' AzLeft. A surface having it inside gets interior and exterior swapped, then its azimuth
        ' reversed when it is 0 or AzRight.
        For intSurface = 0 To NumSurfaces - 1
            If intSurface > NumSurfaces - 1 Then Exit For
            If spaces(Surfaces(intSurface).SpaceExterior).IsMFSpace Then
                If Surfaces(intSurface).SurfaceAzimuth = Surface.WallAz.AzFront OrElse Surfaces(intSurface).SurfaceAzimuth = Surface.WallAz.AzLeft Then
                    ' Flip the multi-family surface if it faces away from the adiabatic space (i.e., reverse its azimuth)
                    Surfaces(intSurface).SurfaceAzimuth = ReverseAzimuth(Surfaces(intSurface).SurfaceAzimuth)
                End If
            ElseIf spaces(Surfaces(intSurface).SpaceInterior).IsMFSpace Then
                Dim intExt As Integer
                'Flip MF surfaces if the adiabatic space was first encountered on the interior
                intExt = Surfaces(intSurface).SpaceInterior
                Surfaces(intSurface).SpaceInterior = Surfaces(intSurface).SpaceExterior
                Surfaces(intSurface).SpaceExterior = intExt
                If Surfaces(intSurface).SurfaceAzimuth = 0 OrElse Surfaces(intSurface).SurfaceAzimuth = Surface.WallAz.AzRight Then
                    Surfaces(intSurface).SurfaceAzimuth = ReverseAzimuth(Surfaces(intSurface).SurfaceAzimuth)
                End If
            End If
        Next intSurface

        For intSurface = 0 To NumSurfaces - 1
            ' Any surface whose exterior is a floor-only space is pointed at space number 20
            ' instead, the same number passed for roof ceilings in RenderObject_GetSurfacesFloors.
            If spaces(Surfaces(intSurface).SpaceExterior).IsFloorOnly = True Then Surfaces(intSurface).SpaceExterior = 20
        Next intSurface

    End Sub

    ''' <summary>
    ''' Returns the opposite azimuth by adding 180 and wrapping at 360: 270 becomes 450 Mod 360 =
    ''' 90, and 0 becomes 180. The ByRef argument is only read.
    ''' </summary>
    Private Function ReverseAzimuth(ByRef InAzimuth As Surface.WallAz) As Surface.WallAz

        ReverseAzimuth = CType((InAzimuth + 180) Mod 360, Surface.WallAz)

    End Function

    ''' <summary>
    ''' Returns the azimuth a quarter turn on by adding 90 and wrapping at 360: 270 becomes 360 Mod
    ''' 360 = 0. The ByRef argument is only read.
    ''' </summary>
    Private Function AdjacentAzimuth(ByRef InAzimuth As Surface.WallAz) As Surface.WallAz

        AdjacentAzimuth = CType((InAzimuth + 90) Mod 360, Surface.WallAz)

    End Function

    ''' <summary>
    ''' Removes one of each pair of overlapping walls that show the same partition from both sides.
    ''' Such walls share a level, are parallel (azimuth Mod 180 treats 90 and 270 alike) and have
    ''' their interior and exterior spaces swapped. Only vertices 0 and 1 of each surface are
    ''' compared, as the wall's base edge. When the pair shares an endpoint and both edges leave it
    ''' in the same direction, the longer wall is removed and the shorter kept.
    ''' </summary>
    Private Sub RenderObject_WallRemoveOverlappingSurfaces()
        Dim intSurface1 As Integer
        Dim intSurface2 As Integer
        Dim intVertex1A As Integer
        Dim intVertex1B As Integer
        Dim intVertex2A As Integer
        Dim intVertex2B As Integer
        Dim bSingLength1 As Single
        Dim bSingLength2 As Single
        Dim intXInc1 As Integer
        Dim intXInc2 As Integer
        Dim intYInc1 As Integer
        Dim intYInc2 As Integer

        For intSurface1 = 0 To NumSurfaces - 1
            ' The For bound is fixed when the loop starts, but removals below can lower
            ' NumSurfaces, so the index is checked against the current count.
            If intSurface1 >= NumSurfaces Then Exit For
            If Surfaces(intSurface1).SurfaceType = 0 Then
                For intSurface2 = 0 To NumSurfaces - 1
                    If Not (intSurface1 = intSurface2) And Surfaces(intSurface2).SurfaceType = Surface.SurfaceTypeEnum.Wall And
                        Surfaces(intSurface1).SurfaceLevel = Surfaces(intSurface2).SurfaceLevel And
                        ((Surfaces(intSurface1).SurfaceAzimuth) Mod 180) = ((Surfaces(intSurface2).SurfaceAzimuth) Mod 180) AndAlso
                        Surfaces(intSurface1).SpaceInterior = Surfaces(intSurface2).SpaceExterior AndAlso Surfaces(intSurface1).SpaceExterior = Surfaces(intSurface2).SpaceInterior Then

                        ' Index pairs are chosen so that, on each surface, vertex A is the shared
                        ' endpoint and B the far end. The -1 sentinel in intVertex1A marks a pair
                        ' with no shared endpoint, which is skipped.
                        intVertex1A = 0 : intVertex1B = 0 : intVertex2A = 0 : intVertex2B = 0
                        If MathRoutines.MATH_PointsEqual(Surfaces(intSurface1).Vertices(0), Surfaces(intSurface2).Vertices(1), True) Then
                            intVertex1B = 1 : intVertex2A = 1
                        ElseIf MathRoutines.MATH_PointsEqual(Surfaces(intSurface1).Vertices(1), Surfaces(intSurface2).Vertices(0), True) Then
                            intVertex1A = 1 : intVertex2B = 1
                        ElseIf MathRoutines.MATH_PointsEqual(Surfaces(intSurface1).Vertices(0), Surfaces(intSurface2).Vertices(0), True) Then
                            intVertex1B = 1 : intVertex2B = 1
                        ElseIf MathRoutines.MATH_PointsEqual(Surfaces(intSurface1).Vertices(1), Surfaces(intSurface2).Vertices(1), True) Then
                            intVertex1A = 1 : intVertex2A = 1
                        Else
                            intVertex1A = -1
                        End If

                        If intVertex1A <> -1 Then
                            ' Each increment is the sign of the B-to-A difference on one axis: a
                            ' difference of -12 gives -1 and +3 gives +1, and zero is set directly
                            ' instead of being divided. Matching X and Y signs on both surfaces
                            ' mean both edges reach the shared endpoint from the same side, so
                            ' they overlap.
                            If Math.Abs(Surfaces(intSurface1).Vertices(intVertex1A).x - Surfaces(intSurface1).Vertices(intVertex1B).x) <> 0 Then
                                intXInc1 = CType((Surfaces(intSurface1).Vertices(intVertex1A).x - Surfaces(intSurface1).Vertices(intVertex1B).x) / Math.Abs(Surfaces(intSurface1).Vertices(intVertex1A).x - Surfaces(intSurface1).Vertices(intVertex1B).x), Integer)
                            Else : intXInc1 = 0
                            End If

                            If Math.Abs(Surfaces(intSurface1).Vertices(intVertex1A).y - Surfaces(intSurface1).Vertices(intVertex1B).y) <> 0 Then
                                intYInc1 = CType((Surfaces(intSurface1).Vertices(intVertex1A).y - Surfaces(intSurface1).Vertices(intVertex1B).y) / Math.Abs(Surfaces(intSurface1).Vertices(intVertex1A).y - Surfaces(intSurface1).Vertices(intVertex1B).y), Integer)
                            Else : intYInc1 = 0
                            End If

                            If Math.Abs(Surfaces(intSurface2).Vertices(intVertex2A).x - Surfaces(intSurface2).Vertices(intVertex2B).x) <> 0 Then
                                intXInc2 = CType((Surfaces(intSurface2).Vertices(intVertex2A).x - Surfaces(intSurface2).Vertices(intVertex2B).x) / Math.Abs(Surfaces(intSurface2).Vertices(intVertex2A).x - Surfaces(intSurface2).Vertices(intVertex2B).x), Integer)
                            Else : intXInc2 = 0
                            End If

                            If Math.Abs(Surfaces(intSurface2).Vertices(intVertex2A).y - Surfaces(intSurface2).Vertices(intVertex2B).y) <> 0 Then
                                intYInc2 = CType((Surfaces(intSurface2).Vertices(intVertex2A).y - Surfaces(intSurface2).Vertices(intVertex2B).y) / Math.Abs(Surfaces(intSurface2).Vertices(intVertex2A).y - Surfaces(intSurface2).Vertices(intVertex2B).y), Integer)
                            Else : intYInc2 = 0
                            End If

                            If intXInc1 = intXInc2 AndAlso intYInc1 = intYInc2 Then
                                With Surfaces(intSurface1)
                                    ' Lengths are rounded to whole numbers before comparing, so
                                    ' edges of 10.2 and 9.8 both compare as 10.
                                    bSingLength1 = CType(MathRoutines.MATH_GetLengthOfLine(.Vertices(0).x, .Vertices(0).y, .Vertices(1).x, .Vertices(1).y), Integer)
                                End With

                                With Surfaces(intSurface2)
                                    bSingLength2 = CType(MathRoutines.MATH_GetLengthOfLine(.Vertices(0).x, .Vertices(0).y, .Vertices(1).x, .Vertices(1).y), Integer)
                                End With

                                ' Example: edges of 10 and 6 sharing a corner, both heading in -X,
                                ' each give increments (-1, 0); 10 > 6 removes surface 1. On equal
                                ' rounded lengths surface 2 is removed, and Exit For ends the
                                ' inner search after either removal.
                                If bSingLength1 > bSingLength2 Then
                                    RemoveSurface(intSurface1)
                                    Exit For
                                Else
                                    ' Keeps intSurface1 on the same surface when a lower-indexed
                                    ' surface is removed and later entries move down by one.
                                    If intSurface2 < intSurface1 Then intSurface1 = intSurface1 - 1
                                    RemoveSurface(intSurface2)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next intSurface2
            End If
        Next intSurface1

    End Sub

    ''' <summary>
    ''' Decides whether a cell takes part in FloorForRoof tracing. The result is True when the space
    ''' above is under the roof, or when a floor-only space sits over a defined space (type not 0)
    ''' that is not Outside, not floor-only and not under the roof. The first branch returns False
    ''' for a multi-family floor-only space over a cathedral multi-space, even where the later test
    ''' would pass.
    ''' </summary>
    Private Function RenderObject_FloorIsForRoof(ByRef SpaceAbove As UShort, ByRef SpaceBelow As UShort) As Boolean

        RenderObject_FloorIsForRoof = False

        If spaces(SpaceAbove).IsFloorOnly = True AndAlso
                spaces(SpaceBelow).IsMultiSpace = True AndAlso
                spaces(SpaceBelow).IsCathedralSpace = True AndAlso
                spaces(SpaceAbove).IsMFSpace = True Then
            'Do Nothing for surface above MF space
        ElseIf spaces(SpaceAbove).IsUnderRoof = True OrElse
            (spaces(SpaceAbove).IsFloorOnly = True AndAlso
             spaces(SpaceBelow).SpaceType <> 0 AndAlso
             spaces(SpaceBelow).SpaceType <> Space.SpaceTypeEnum.Outside AndAlso
             spaces(SpaceBelow).IsFloorOnly = False AndAlso
             spaces(SpaceBelow).IsUnderRoof = False) Then
            RenderObject_FloorIsForRoof = True
        End If

    End Function

    ''' <summary>
    ''' Traces floor polygons from GridSpaceNumStored(level, column, row) for levels 1 to MaxLvl
    ''' within DrawnCellsBounds. Each defined cell not yet drawn starts a boundary walk that adds
    ''' corner vertices until it returns to the start cell. The polygon becomes a floor or, for Roof
    ''' spaces, a ceiling. FloorType sets the flags that steer the walk, and for FloorSim the grid
    ''' is rewritten first and restored at the end.
    ''' </summary>
    Private Sub RenderObject_GetSurfacesFloors(ByRef FloorType As Surface.SurfaceTypeEnum,
                                               ByRef DrawnCellsBounds As DrawnCellsBoundary)

        Dim intLevel As Short
        Dim intColNum As Integer
        Dim intRowNum As Integer
        Dim FloorGridCell As Cell
        Dim bl_GridAlreadyDrawn(,,) As Boolean
        Dim BelowSpace As Integer
        Dim IntraSpace As Integer
        Dim AboveSpace As Integer
        Dim FirstDir As WalkDir
        Dim iCurrentDir As WalkDir
        Dim VertexArray() As BEoptCommon.Tessellation.Vertex
        Dim bSingLevelLow As Single
        Dim bSingLevelHigh As Single
        Dim bl_EndOfBlock As Boolean
        Dim FloorGridCells As IList(Of Cell) = New List(Of Cell)

        Dim bl_ForTooltips As Boolean
        Dim bl_ForSimCell As Boolean
        Dim bl_AboveIsNotMultiSpace As Boolean
        Dim bl_BelowIsNotUnderRoof As Boolean
        Dim bl_UseSpaceNoAtCathedral As Boolean
        Dim intFloorGridSpaceNumStored(,,) As UShort

        ' Each FloorType turns on only its own flags; every other flag keeps its default False,
        ' and an unlisted FloorType traces with all flags off.
        Select Case FloorType
            Case Surface.SurfaceTypeEnum.FloorSim
                bl_ForTooltips = True
                bl_ForSimCell = True
            Case Surface.SurfaceTypeEnum.FloorSpace
                bl_ForTooltips = True
                bl_UseSpaceNoAtCathedral = True
            Case Surface.SurfaceTypeEnum.FloorForTooltips 'ForTooltips only
                bl_ForTooltips = True
            Case Surface.SurfaceTypeEnum.FloorForRoof 'Floor of story under roof
                bl_BelowIsNotUnderRoof = True
        End Select

        'Redimension the space number array
        ReDim intFloorGridSpaceNumStored(7, Me.NumGridCells.X + 1, Me.NumGridCells.Y + 1)

        ' Array.Copy copies multidimensional arrays element by element in storage order. The
        ' backup and the restore at the end therefore return values to the right cells only if
        ' intFloorGridSpaceNumStored has the same shape as GridSpaceNumStored. The backup must
        ' come before the two helper calls, which rewrite the grid in place.
        If FloorType = Surface.SurfaceTypeEnum.FloorSim Then
            Array.Copy(Me.GridSpaceNumStored, intFloorGridSpaceNumStored, Me.GridSpaceNumStored.Length) 'Store original GridSpaceNumStored array for later restoration

            'Set roofspace numbers to first Unknown space number above them
            RenderObject_CeilingAddRoofSpaceNum(DrawnCellsBounds)

            'Remove slab level information
            RenderObject_SlabRemoveSpaceNum(DrawnCellsBounds)
        End If

        ' Visited flags for levels 0 to 6 and every grid cell; within this method they are passed
        ' only to RenderObject_FloorGetGridCells, and a set flag stops a cell from starting a new
        ' polygon.
        ReDim bl_GridAlreadyDrawn(6, Me.NumGridCells.X, Me.NumGridCells.Y)

        For intLevel = 1 To DrawnCellsBounds.MaxLvl
            'Don't rerender the slab (for roofs we still need to do this to get the 'floors' above them)
            If FloorType <> Surface.SurfaceTypeEnum.FloorForTooltips AndAlso intLevel = 6 Then Continue For
            ' Columns run up from MinX and rows down from MaxY, so the first undrawn cell met in a
            ' block lies in its lowest column and, within that column, its highest row.
            For intColNum = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
                For intRowNum = DrawnCellsBounds.MaxY To DrawnCellsBounds.MinY Step -1

                    BelowSpace = Me.GridSpaceNumStored(intLevel, intColNum, intRowNum)
                    'Get IntraSpace only if cell is defined
                    If Me.spaces(BelowSpace).SpaceType <> 0 Then
                        ' IntraSpace is the multi-space one level down. It is refreshed only for
                        ' defined cells; for an undefined cell it keeps the previous cell's value,
                        ' but the same test then stops tracing from that cell.
                        IntraSpace = GetMultiSpaceBelow(intLevel - 1, intColNum, intRowNum)
                    End If

                    'Start surface definition at first discovered, undefined cell
                    If Me.spaces(BelowSpace).SpaceType <> 0 _
                        AndAlso bl_GridAlreadyDrawn(intLevel, intColNum, intRowNum) = False _
                        AndAlso (bl_BelowIsNotUnderRoof = False OrElse (bl_BelowIsNotUnderRoof _
                            AndAlso RenderObject_FloorIsForRoof(Me.GridSpaceNumStored(intLevel, intColNum, intRowNum),
                                                             Me.GridSpaceNumStored(intLevel - 1, intColNum, intRowNum)))) Then

                        ' bSingLevelHigh from this call becomes the height of the surface added
                        ' for this polygon.
                        GetLevelTopBottom(BelowSpace, intLevel, bSingLevelLow, bSingLevelHigh, True)

                        ' AboveSpace, the space one level up at the start cell, is passed to the
                        ' cell gathering and to every walk step alongside BelowSpace and
                        ' IntraSpace.
                        AboveSpace = Me.GridSpaceNumStored(intLevel + 1, intColNum, intRowNum)
                        'Initialize starting grid
                        FloorGridCell.X = intColNum : FloorGridCell.y = intRowNum
                        'Initialize Search
                        iCurrentDir = WalkDir.WalkingLeft
                        ' The walk starts heading right; during each pass iCurrentDir keeps the
                        ' heading before the step and FirstDir the heading after it, so the vertex
                        ' calls can compare the two.
                        FirstDir = WalkDir.WalkingRight
                        'Create the first vertex
                        ReDim VertexArray(0)
                        ' The starting vertex sits on the start cell's left and bottom edges, in
                        ' feet.
                        With VertexArray(0)
                            .x = Me.CellPos.LeftFt(intColNum)
                            .y = Me.CellPos.BottomFt(intRowNum)
                        End With 'VertexArray(0)
                        bl_EndOfBlock = False
                        FloorGridCells.Clear()
                        'Define each vertex
                        Dim FloorGridSpaceNum As UShort = 0
                        ' FloorGridCells and FloorGridSpaceNum are read after the trace: the cells
                        ' decide whether a FloorForRoof floor is kept and are attached to the new
                        ' surface, and the number names the space for FloorForRoof floors.
                        RenderObject_FloorGetGridCells(bl_GridAlreadyDrawn, BelowSpace, IntraSpace, AboveSpace,
                                                       intLevel, FloorGridCell.X, FloorGridCell.y, FloorGridCells,
                                                       bl_ForTooltips, bl_ForSimCell, bl_AboveIsNotMultiSpace, bl_BelowIsNotUnderRoof,
                                                       bl_UseSpaceNoAtCathedral, FloorGridSpaceNum, True)
                        ' Each pass takes one step along the block boundary. When the step returns
                        ' True, a vertex is added for the turn, plus a second one when
                        ' RenderObject_ReversedDirection reports that the heading reversed, since
                        ' a U-turn bends the outline twice at one cell.
                        Do Until bl_EndOfBlock = True
                            iCurrentDir = FirstDir
                            If RenderObject_WalkOneStep(FirstDir, BelowSpace, IntraSpace, AboveSpace, intLevel,
                                                             FloorGridCell.X, FloorGridCell.y, bl_ForSimCell, bl_ForTooltips, bl_AboveIsNotMultiSpace, bl_BelowIsNotUnderRoof, bl_UseSpaceNoAtCathedral) = True Then
                                RenderObject_AddFloorVertex(VertexArray, intLevel, BelowSpace, FirstDir, iCurrentDir,
                                                            FloorGridCell.X, FloorGridCell.y, bl_ForTooltips, bl_BelowIsNotUnderRoof, 1)
                                If RenderObject_ReversedDirection(FirstDir, iCurrentDir) = True Then
                                    '2nd vertex for the reverse direction
                                    RenderObject_AddFloorVertex(VertexArray, intLevel, BelowSpace, FirstDir, iCurrentDir,
                                                                FloorGridCell.X, FloorGridCell.y, bl_ForTooltips, bl_BelowIsNotUnderRoof, 2)
                                End If
                            End If
                            ' Back at the start cell, the walk may continue or close. Arriving
                            ' while walking left with the cell below (row - 1) in the same space
                            ' means the block continues below, so the walk steps down and carries
                            ' on heading up. Any other left-heading arrival adds the lower-left
                            ' corner and ends, and any other heading ends with no vertex.
                            If FloorGridCell.X = intColNum AndAlso FloorGridCell.y = intRowNum Then
                                Dim bl_ReverseDirection As Boolean = CBool(FirstDir = WalkDir.WalkingLeft And GridSpaceNumStored(intLevel, FloorGridCell.X, FloorGridCell.y - 1) = BelowSpace)
                                Dim bl_FloorForMultiSpace As Boolean
                                If bl_ForSimCell = True Then
                                    ' For FloorSim, continuing below also needs the lower cell's
                                    ' multi-space one level down to equal IntraSpace, so blocks
                                    ' over different multi-spaces are traced separately; other
                                    ' floor types skip this check.
                                    bl_FloorForMultiSpace = (bl_ForSimCell AndAlso GetMultiSpaceBelow(intLevel - 1, FloorGridCell.X, FloorGridCell.y - 1) = IntraSpace)
                                Else
                                    bl_FloorForMultiSpace = True
                                End If
                                If bl_ReverseDirection = True And bl_FloorForMultiSpace = True _
                                    And (bl_AboveIsNotMultiSpace = False OrElse GridSpaceNumStored(intLevel + 1, FloorGridCell.X, FloorGridCell.y - 1) = AboveSpace) Then
                                    FloorGridCell.y -= 1
                                    iCurrentDir = WalkDir.WalkingLeft : FirstDir = WalkDir.WalkingUp
                                    RenderObject_AddFloorVertex(VertexArray, intLevel, BelowSpace, FirstDir, iCurrentDir,
                                                                FloorGridCell.X, FloorGridCell.y, bl_ForTooltips, bl_BelowIsNotUnderRoof, 0)
                                ElseIf FirstDir = WalkDir.WalkingLeft Then
                                    '1st vertex for the lower left corner
                                    RenderObject_AddFloorVertex(VertexArray, intLevel, BelowSpace, WalkDir.WalkingDown,
                                                   WalkDir.WalkingRight, FloorGridCell.X, FloorGridCell.y, bl_ForTooltips, bl_BelowIsNotUnderRoof, 0)
                                    bl_EndOfBlock = True
                                Else
                                    bl_EndOfBlock = True
                                End If
                            End If
                        Loop
                        '1st vertex for the upper left corner
                        RenderObject_AddFloorVertex(VertexArray, intLevel, BelowSpace, WalkDir.WalkingRight,
                            WalkDir.WalkingUp, FloorGridCell.X, FloorGridCell.y, bl_ForTooltips, bl_BelowIsNotUnderRoof, 0)
                        ' Drops the array's last element; ReDim Preserve with an upper bound of
                        ' UBound - 1 leaves every earlier vertex unchanged.
                        ReDim Preserve VertexArray(0 To UBound(VertexArray) - 1)
                        ' Loops back to a repeated point are cut out so the outline does not cross
                        ' itself; at least 3 vertices must remain for any surface to be added.
                        RenderObject_FloorRemovePolygonIntersections(VertexArray)
                        If FloorType = Surface.SurfaceTypeEnum.FloorForRoof Then
                            ' For FloorForRoof the surface is assigned to FloorGridSpaceNum from
                            ' the cell gathering instead of the space at the start cell.
                            BelowSpace = FloorGridSpaceNum
                        End If
                        If VertexArray.Count > 2 Then
                            ' A Roof space produces a Ceiling rather than a floor, passing space
                            ' number 20 and IntraSpace; it is skipped when IntraSpace is
                            ' floor-only.
                            If spaces(BelowSpace).SpaceType = Space.SpaceTypeEnum.Roof Then
                                If Not spaces(IntraSpace).IsFloorOnly Then
                                    RenderObject_AddFloorSurface(VertexArray, bSingLevelHigh, 20, IntraSpace, Surface.SurfaceTypeEnum.Ceiling, FloorGridCells, intLevel)
                                End If
                            Else
                                Dim AddTheFloor As Boolean = True

                                ' A FloorForRoof floor is kept only if at least one of its cells
                                ' at this level belongs to an under-roof space; with an empty cell
                                ' list it is dropped.
                                If FloorType = Surface.SurfaceTypeEnum.FloorForRoof Then
                                    AddTheFloor = False
                                    For Each GridCell As Cell In FloorGridCells
                                        If spaces(GridSpaceNumStored(intLevel, GridCell.X, GridCell.y)).IsUnderRoof = True Then
                                            AddTheFloor = True
                                        End If
                                    Next GridCell
                                End If

                                If AddTheFloor = True Then
                                    RenderObject_AddFloorSurface(VertexArray, bSingLevelHigh, BelowSpace, IntraSpace, FloorType, FloorGridCells, intLevel)
                                End If
                            End If
                        End If
                    End If
                Next intRowNum
            Next intColNum
        Next intLevel

        ' Puts back the grid saved before the FloorSim rewrites, so later steps see the original
        ' space numbers.
        If FloorType = Surface.SurfaceTypeEnum.FloorSim Then
            'Restore correct data
            Array.Copy(intFloorGridSpaceNumStored, Me.GridSpaceNumStored, intFloorGridSpaceNumStored.Length)
        End If

    End Sub

    ''' <summary>
    ''' Cuts out loops where the outline revisits an earlier point. Scanning forward, each vertex is
    ''' compared with earlier ones, nearest first. On a match at index j, the vertices from j + 1 up
    ''' to the current one are deleted and the earlier copy is kept. Example: for A, B, C, B, D, the
    ''' second B (index 3) matches index 1, so indices 3 then 2 are removed, leaving A, B, D.
    ''' </summary>
    Private Sub RenderObject_FloorRemovePolygonIntersections(ByRef FloorVertices() As BEoptCommon.Tessellation.Vertex)
        Dim intVertex As Integer
        Dim intVertex2 As Integer
        Dim intFoundVertex As Integer

        For intVertex = 1 To UBound(FloorVertices)
            ' The For bound is fixed at the start while deletions shrink the array, so the index
            ' is rechecked against the current upper bound.
            If intVertex > UBound(FloorVertices) Then Exit For
            intFoundVertex = -1
            For intVertex2 = intVertex - 1 To 0 Step -1
                If MathRoutines.MATH_PointsEqual(FloorVertices(intVertex), FloorVertices(intVertex2), False) Then
                    intFoundVertex = intVertex2
                    Exit For
                End If
            Next intVertex2

            If intFoundVertex > -1 Then
                ' Deleting from the highest index down means each shift only moves entries above
                ' the current one, so the lower indices still to delete stay valid.
                For intVertex2 = intVertex To intFoundVertex + 1 Step -1
                    For intVertexa As Integer = intVertex2 To UBound(FloorVertices) - 1
                        FloorVertices(intVertexa) = FloorVertices(intVertexa + 1)
                    Next intVertexa
                    ReDim Preserve FloorVertices(0 To UBound(FloorVertices) - 1)
                Next intVertex2
                ' Next then resumes just past the kept copy, since all later vertices have shifted down.
                intVertex = intFoundVertex
            End If
        Next intVertex

    End Sub

    ''' <summary>
    ''' Mirrors every FloorWhole surface across the Y axis by negating X. A reflection reverses a
    ''' polygon's winding, so the vertex order is reversed to restore the original winding.
    ''' </summary>
    Private Sub FlipEquestFloors()

        Dim intSurface As Integer
        Dim intVertex As Integer

        For intSurface = 0 To NumSurfaces - 1
            With Surfaces(intSurface)
                If .SurfaceType = Surface.SurfaceTypeEnum.FloorWhole Then
                    For intVertex = 0 To .NumVertices - 1
                        .Vertices(intVertex).x = -1 * .Vertices(intVertex).x
                    Next intVertex
                    MathRoutines.MATH_ReversePolygon(.Vertices)
                End If
            End With 'surfaces(intsurface)
        Next intSurface

    End Sub
#End Region


    ''' <summary>
    ''' Tests whether a floor surface is an island. Every grid cell touching its horizontal cells,
    ''' diagonals included, must be off the surface, must not be the surface's SpaceAbove, and must
    ''' share one space and one FloorSim surface with the others. The first such neighbour is
    ''' returned in RetBorder. The result is True only if a neighbour was found and its space is
    ''' defined, not Slab and not a multi-space.
    ''' </summary>
    Private Function RenderObject_FloorIsIsland(ByRef SurfaceNum As Integer, ByRef RetBorder As Cell) As Boolean

        ' UShort.MaxValue marks that no bordering space has been seen yet. The first neighbour
        ' sets BorderSpace, StShtSpace and RetBorder, and later neighbours are compared against
        ' them.
        Dim BorderSpace As UShort = UShort.MaxValue
        Dim StShtSpace As Short
        Dim bl_IsIsland As Boolean = True
        Dim intAddLevel As Short
        Dim intAddRow As Short
        Dim AddCell As Cell
        Dim BelowSpace As UShort
        Dim bl_CellDone(,) As Boolean
        Dim bl_celloffsurface(,) As Boolean

        RenderObject_FloorIsIsland = False

        ReDim bl_CellDone(Me.NumGridCells.X, Me.NumGridCells.Y)
        ReDim bl_celloffsurface(Me.NumGridCells.X, Me.NumGridCells.Y)

        ' Cells of the surface itself are flagged so they are never counted as neighbours.
        For Each surfCell As Cell In Me.Surfaces(SurfaceNum).HorizGridCells
            bl_celloffsurface(surfCell.X, surfCell.y) = True
        Next

        For Each childCell As Cell In Surfaces(SurfaceNum).HorizGridCells

            ' intAddLevel offsets the column and intAddRow the row, covering the 3 by 3 block
            ' around each cell. Neighbours outside 0 to NumGridCells are ignored, and bl_CellDone
            ' makes a neighbour shared by several surface cells count once.
            For intAddLevel = -1 To 1
                For intAddRow = -1 To 1
                    AddCell.X = childCell.X + intAddLevel
                    AddCell.y = childCell.y + intAddRow

                    If AddCell.X <= Me.NumGridCells.X AndAlso _
                        AddCell.X >= 0 AndAlso _
                        AddCell.y <= Me.NumGridCells.Y AndAlso _
                        AddCell.y >= 0 Then

                        If (intAddLevel <> 0) OrElse (intAddRow <> 0) Then
                            If bl_CellDone(AddCell.X, AddCell.y) = False Then
                                bl_CellDone(AddCell.X, AddCell.y) = True
                                If bl_celloffsurface(AddCell.X, AddCell.y) = False Then
                                    BelowSpace = GridSpaceNumStored(Me.Surfaces(SurfaceNum).SurfaceLevel, AddCell.X, AddCell.y)
                                    If BelowSpace = Me.Surfaces(SurfaceNum).SpaceAbove Then
                                        ' Exit For leaves only the row loop; the checks after each
                                        ' loop carry the False result out through the column and
                                        ' cell loops.
                                        bl_IsIsland = False : Exit For
                                    End If
                                    If BorderSpace = UShort.MaxValue Then
                                        BorderSpace = BelowSpace
                                        StShtSpace = SurfaceNumForFloorWithCell(Surface.SurfaceTypeEnum.FloorSim, Me.Surfaces(SurfaceNum).SurfaceLevel, AddCell.X, AddCell.y)
                                        RetBorder.X = AddCell.X : RetBorder.y = AddCell.y
                                    Else
                                        If BelowSpace <> BorderSpace Then bl_IsIsland = False : Exit For
                                        If SurfaceNumForFloorWithCell(Surface.SurfaceTypeEnum.FloorSim, Me.Surfaces(SurfaceNum).SurfaceLevel, AddCell.X, AddCell.y) <> StShtSpace Then _
                                            bl_IsIsland = False : Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If

                Next intAddRow
                If bl_IsIsland = False Then Exit For
            Next intAddLevel
            If bl_IsIsland = False Then Exit For
        Next childCell

        If bl_IsIsland = True Then
            If BorderSpace <> UShort.MaxValue Then
                If spaces(BorderSpace).SpaceType <> 0 AndAlso spaces(BorderSpace).SpaceType <> Space.SpaceTypeEnum.Slab AndAlso
                    spaces(BorderSpace).IsMultiSpace = False Then
                    RenderObject_FloorIsIsland = True
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Removes FloorSim surfaces flagged TempIsMultiSpaceFloor.
    ''' </summary>
    Private Sub RenderObject_FloorRemoveMultistory()
        Dim intSurface As Integer

        For intSurface = 0 To NumSurfaces - 1
            If Surfaces(intSurface).SurfaceType = Surface.SurfaceTypeEnum.FloorSim AndAlso Surfaces(intSurface).TempIsMultiSpaceFloor = True Then
                RemoveSurface(intSurface)
            End If
            ' The For bound is fixed at the start while RemoveSurface can lower NumSurfaces, so
            ' the loop stops once the index reaches the last remaining surface.
            If intSurface >= NumSurfaces - 1 Then Exit For

        Next intSurface


    End Sub

    ''' <summary>
    ''' Repeats full passes until one finds no new island. An unevaluated island is either a
    ''' FloorSim surface or a FloorSpace surface under a multi-space. For each one, the FloorSim
    ''' surface holding its border cell is split along the island's outline, then cloned into
    ''' IslandBorderSurfaces and removed.
    ''' </summary>
    Private Sub RenderObject_FloorSplitForIslands()

        Dim intSurface As Integer
        Dim nextVertex As Integer
        Dim nextSurface As Integer
        Dim CurIslandBPCell As Cell
        Dim FloorSurface As Surface
        Dim CeilingSurface As Surface
        Dim CeilingEdges() As EdgeType
        Dim CeilingPointers() As Short
        Dim IslandChange As Boolean

        Do
            IslandChange = False
            For intSurface = 0 To NumSurfaces - 1
                If Surfaces(intSurface).SurfaceType = Surface.SurfaceTypeEnum.FloorSim OrElse
                    (Surfaces(intSurface).SurfaceType = Surface.SurfaceTypeEnum.FloorSpace AndAlso spaces(Surfaces(intSurface).SpaceAbove).IsMultiSpace) Then
                    If Surfaces(intSurface).TempIslandEvaluated = False Then
                        If RenderObject_FloorIsIsland(intSurface, CurIslandBPCell) Then
                            IslandChange = True
                            ' TempIslandEvaluated is set before the lookup, so a surface whose
                            ' border cell has no FloorSim surface (nextSurface = -1) ends the pass
                            ' without being retried, while IslandChange stays True and another
                            ' pass runs.
                            Surfaces(intSurface).TempIslandEvaluated = True
                            nextSurface = SurfaceNumForFloorWithCell(Surface.SurfaceTypeEnum.FloorSim, Surfaces(intSurface).SurfaceLevel, CurIslandBPCell.X, CurIslandBPCell.y)
                            If nextSurface = -1 Then Exit For
                            FloorSurface = Surfaces(nextSurface)
                            CeilingSurface = Surfaces(intSurface)

                            ' Builds the island outline as a ring of edges, each running from a
                            ' vertex to the next with wrap-around: with 4 vertices the last edge
                            ' runs from vertex 3 to vertex 0.
                            ReDim CeilingEdges(0 To CeilingSurface.NumVertices - 1)
                            For intVertex As Integer = 0 To CeilingSurface.NumVertices - 1
                                CeilingEdges(intVertex) = New EdgeType
                                nextVertex = (intVertex + 1) Mod CeilingSurface.NumVertices
                                CeilingEdges(intVertex)(0) = DrawingRendering.VertexToRoofPoint(CeilingSurface.Vertices(intVertex))
                                CeilingEdges(intVertex)(1) = DrawingRendering.VertexToRoofPoint(CeilingSurface.Vertices(nextVertex))
                            Next intVertex

                            ' CeilingPointers has NumVertices + 1 entries; entries 1 to N hold
                            ' edge indices 0 to N - 1, and entry 0 keeps its default 0.
                            ReDim CeilingPointers(0 To CeilingSurface.NumVertices)
                            For intVertex As Integer = 1 To CeilingSurface.NumVertices
                                CeilingPointers(intVertex) = CShort(intVertex - 1)
                            Next intVertex

                            ' The split starts from the first ceiling edge, converted back to
                            ' vertices, and receives the whole edge ring and pointer list.
                            RenderObject_SurfaceSplit(FloorSurface, DrawingRendering.RoofPointToVertex(CeilingEdges(0)(0)), DrawingRendering.RoofPointToVertex(CeilingEdges(0)(1)), CeilingEdges, CeilingPointers, False, False, True)

                            ' The count is raised before storing, so the first archived surface
                            ' lands at index 1; resizing to count + 1 makes that index valid.
                            NumIslandBorderSurfaces += 1S
                            IslandBorderSurfaces.Resize(NumIslandBorderSurfaces + 1, True)
                            IslandBorderSurfaces(NumIslandBorderSurfaces) = Surfaces(nextSurface).DeepClone()
                            RemoveSurface(nextSurface)
                            ' When the floor being split lies under the roof but the island does
                            ' not, ceiling pieces left floating one level up within the island
                            ' outline are removed.
                            If (Not spaces(CeilingSurface.SpaceAbove).IsUnderRoof) AndAlso (spaces(FloorSurface.SpaceAbove).IsUnderRoof) Then
                                RenderObject_CeilingRemoveFloatingSurface(CeilingSurface.Vertices, CeilingSurface.SurfaceLevel + 1)
                            End If
                            ' Indices may have shifted after RemoveSurface, so the pass stops here
                            ' and the Do loop starts a fresh scan.
                            Exit For
                        End If
                    End If
                End If
            Next intSurface
        Loop Until IslandChange = False

    End Sub
End Class
