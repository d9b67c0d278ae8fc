' Builds parts of the rendered building model from a grid of space cells. Floor outlines are
' traced by walking cell edges, and gable walls, roofs, eaves and soffits are added as surfaces.
' Floor vertices depend on the current and previous walk direction, the per-level cell-to-space
' grid and the cell edge positions in feet. Each surface adder follows the same steps on the
' Surfaces collection and the NumSurfaces counter: resize to NumSurfaces + 1, fill slot
' NumSurfaces, then increment the counter, so NumSurfaces names the next free slot. Eave and
' soffit geometry reads EavesDepth and each story's roof pitch and roof structure.
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region "Public vars"

#Region "Collections"
#End Region

#Region "Geometry vars"
#End Region

#End Region

#Region "Render functions"
    ''' <summary>
    ''' Appends one corner vertex to FloorVertices for a turn in a cell-edge walk. The first Select
    ''' picks y and the second picks x, each from the current and previous directions and this
    ''' cell's edges. When both directions are the same, neither coordinate is assigned.
    ''' </summary>
    Private Sub RenderObject_AddFloorVertex(ByRef FloorVertices() As Vertex, ByRef LevelNum As Int16, ByRef SpaceNum As Integer, ByRef WalkDirection As WalkDir, ByRef PrevWalkDirection As WalkDir, ByRef WalkCellX As Integer, ByRef WalkCellY As Integer, ByRef SplitFloors As Boolean, ByRef SplitFloorsForRoof As Boolean, Optional ByRef ReverseDirectionVertexNum As Int16 = 0)

        ' Grows the array by one, and the new last element becomes the vertex filled in below, so
        ' FloorVertices must already be allocated.
        ReDim Preserve FloorVertices(0 To UBound(FloorVertices) + 1)
        Select Case WalkDirection
            Case WalkDir.WalkingDown
                If PrevWalkDirection = WalkDir.WalkingLeft OrElse PrevWalkDirection = WalkDir.WalkingUp Then
                    ' With SplitFloors, the vertex reaches one cell further only when the cell at
                    ' y - 1 belongs to the same space; otherwise it stays on this cell's top edge.
                    If Not SplitFloors OrElse GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY - 1) = SpaceNum Then
                        ' With SplitFloorsForRoof, the extension also needs
                        ' RenderObject_FloorIsForRoof to accept the neighbour's space on this
                        ' level together with the space under it on the level below.
                        If Not SplitFloorsForRoof OrElse RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY - 1), GridSpaceNumStored(LevelNum - 1, WalkCellX, WalkCellY - 1)) Then
                            FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY - 1)
                        Else
                            FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY)
                        End If
                    Else
                        FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY)
                    End If
                ElseIf PrevWalkDirection = WalkDir.WalkingRight Then
                    ' A right-then-down turn stays on this cell's top edge with no neighbour
                    ' check.
                    FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY)
                End If
            Case WalkDir.WalkingUp
                If PrevWalkDirection = WalkDir.WalkingRight OrElse PrevWalkDirection = WalkDir.WalkingDown Then
                    ' Mirror of the down case: the neighbour checked is y + 1, and the vertex may
                    ' extend to that cell's bottom edge.
                    If Not SplitFloors OrElse GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY + 1) = SpaceNum Then
                        If Not SplitFloorsForRoof OrElse RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY + 1), GridSpaceNumStored(LevelNum - 1, WalkCellX, WalkCellY + 1)) Then
                            FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY + 1)
                        Else
                            FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY)
                        End If
                    Else
                        FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY)
                    End If
                ElseIf PrevWalkDirection = WalkDir.WalkingLeft Then
                    FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY)
                End If
            Case WalkDir.WalkingLeft
                If PrevWalkDirection = WalkDir.WalkingUp OrElse PrevWalkDirection = WalkDir.WalkingDown Then
                    FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY)
                ElseIf PrevWalkDirection = WalkDir.WalkingRight Then
                    ' Left right after Right is a reversal, which needs two vertices: number 1
                    ' lies on the bottom edge, and any other value, including the default 0, lies
                    ' on the top edge.
                    If ReverseDirectionVertexNum = 1 Then FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY) Else FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY)
                End If
            Case WalkDir.WalkingRight
                If PrevWalkDirection = WalkDir.WalkingDown OrElse PrevWalkDirection = WalkDir.WalkingUp Then
                    FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY)
                ElseIf PrevWalkDirection = WalkDir.WalkingLeft Then
                    ' Reversal from Left: vertex number 1 takes the top edge and the other takes
                    ' the bottom edge.
                    If ReverseDirectionVertexNum = 1 Then FloorVertices(UBound(FloorVertices)).y = CellPos.TopFt(WalkCellY) Else FloorVertices(UBound(FloorVertices)).y = CellPos.BottomFt(WalkCellY)
                End If
        End Select
        ' Second pass sets x. Vertical walk directions take this cell's left or right edge, and
        ' horizontal ones may reach into the neighbouring column using the same space and roof
        ' checks as the y pass.
        Select Case WalkDirection
            Case WalkDir.WalkingDown
                If PrevWalkDirection = WalkDir.WalkingLeft OrElse PrevWalkDirection = WalkDir.WalkingRight Then
                    FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX)
                ElseIf PrevWalkDirection = WalkDir.WalkingUp Then
                    ' Reversal from Up: vertex number 1 sits on the right edge and the other on
                    ' the left edge.
                    If ReverseDirectionVertexNum = 1 Then FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX) Else FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX)
                End If
            Case WalkDir.WalkingUp
                If PrevWalkDirection = WalkDir.WalkingRight OrElse PrevWalkDirection = WalkDir.WalkingLeft Then
                    FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX)
                ElseIf PrevWalkDirection = WalkDir.WalkingDown Then
                    If ReverseDirectionVertexNum = 1 Then FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX) Else FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX)
                End If
            Case WalkDir.WalkingLeft
                If PrevWalkDirection = WalkDir.WalkingUp OrElse PrevWalkDirection = WalkDir.WalkingRight Then
                    ' Same test as the y pass, applied to the cell at x + 1: if it is the same
                    ' space and accepted for the roof, the vertex extends to that cell's right
                    ' edge.
                    If Not SplitFloors OrElse GridSpaceNumStored(LevelNum, WalkCellX + 1, WalkCellY) = SpaceNum Then
                        If Not SplitFloorsForRoof OrElse RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX + 1, WalkCellY), GridSpaceNumStored(LevelNum - 1, WalkCellX + 1, WalkCellY)) Then
                            FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX + 1)
                        Else
                            FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX)
                        End If
                    Else
                        FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX)
                    End If
                ElseIf PrevWalkDirection = WalkDir.WalkingDown Then
                    FloorVertices(UBound(FloorVertices)).x = CellPos.RightFt(WalkCellX)
                End If
            Case WalkDir.WalkingRight
                If PrevWalkDirection = WalkDir.WalkingDown OrElse PrevWalkDirection = WalkDir.WalkingLeft Then
                    ' Same test on the cell at x - 1, extending the vertex to that cell's left
                    ' edge.
                    If Not SplitFloors OrElse GridSpaceNumStored(LevelNum, WalkCellX - 1, WalkCellY) = SpaceNum Then
                        If Not SplitFloorsForRoof OrElse RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX - 1, WalkCellY), GridSpaceNumStored(LevelNum - 1, WalkCellX - 1, WalkCellY)) Then
                            FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX - 1)
                        Else
                            FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX)
                        End If
                    Else
                        FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX)
                    End If
                ElseIf PrevWalkDirection = WalkDir.WalkingUp Then
                    FloorVertices(UBound(FloorVertices)).x = CellPos.LeftFt(WalkCellX)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Perpendicular or equal directions give False, because the default set first is kept.
    ''' </summary>
    Private Function RenderObject_ReversedDirection(ByRef Direction1 As WalkDir, ByRef Direction2 As WalkDir) As Boolean
        'If one direction is the reverse of the other, return True
        RenderObject_ReversedDirection = False

        If Direction1 = WalkDir.WalkingDown AndAlso Direction2 = WalkDir.WalkingUp Then
            RenderObject_ReversedDirection = True
        ElseIf Direction1 = WalkDir.WalkingLeft AndAlso Direction2 = WalkDir.WalkingRight Then
            RenderObject_ReversedDirection = True
        ElseIf Direction1 = WalkDir.WalkingRight AndAlso Direction2 = WalkDir.WalkingLeft Then
            RenderObject_ReversedDirection = True
        ElseIf Direction1 = WalkDir.WalkingUp AndAlso Direction2 = WalkDir.WalkingDown Then
            RenderObject_ReversedDirection = True
        End If

    End Function
    ''' <summary>
    ''' Looks at the cell beside the walk: right moves to y + 1, down to x - 1, up to x + 1 and left
    ''' to y - 1. CellX and CellY are ByVal, so the caller's cell is unchanged.
    ''' </summary>
    Private Sub RenderObject_GetExteriorSpace(ByRef ReturnExteriorSpace As UInt16, _
                                              ByRef LevelNum As Int16, ByVal CellX As Integer, ByVal CellY As Integer, ByRef WalkingDirection As WalkDir, _
                                              ByRef IsNextToCathedralExt As Boolean, ByRef IsNextToFloorOnlyExt As Boolean)
        'Returns the space number next to a walk direction
        Select Case WalkingDirection
            Case WalkDir.WalkingRight
                CellY = CellY + 1
            Case WalkDir.WalkingDown
                CellX = CellX - 1
            Case WalkDir.WalkingUp
                CellX = CellX + 1
            Case WalkDir.WalkingLeft
                CellY = CellY - 1
        End Select
        ReturnExteriorSpace = GridSpaceNumStored(LevelNum, CellX, CellY)
        ' Both flags describe the neighbour's space as stored in the grid, read before the
        ' multi-space substitution below can change ReturnExteriorSpace.
        If spaces(ReturnExteriorSpace).IsCathedralSpace Then
            IsNextToCathedralExt = True
        Else
            IsNextToCathedralExt = False
        End If
        IsNextToFloorOnlyExt = spaces(ReturnExteriorSpace).IsFloorOnly
        ' A multi-space neighbour is replaced by GetMultiSpaceBelow for the shifted cell, so the
        ' result names that space and not the stored one.
        If spaces(ReturnExteriorSpace).IsMultiSpace Then ReturnExteriorSpace = GetMultiSpaceBelow(LevelNum, CellX, CellY)
        ' This test runs on the replaced number. Empty neighbours become a fixed space number: 19
        ' on level 1 and 20 above it.
        If spaces(ReturnExteriorSpace).SpaceType = Space.SpaceTypeEnum.EraseSpace Then
            If LevelNum = 1 Then ReturnExteriorSpace = 19 Else ReturnExteriorSpace = 20
        End If

    End Sub
    ''' <summary>
    ''' For each edge of the surface that touches its highest point, adds a four-vertex Eave along
    ''' that edge. Slots 1 to 4 of Eave2DVertices are used and slot 0 is not: slots 1 and 2 start at
    ''' the lower endpoint and 3 and 4 at the higher one. Slots 1 and 4 then move sideways by
    ''' EavesDepth, and for non-cantilever roofs slots 1 and 2 also drop and move outward along the
    ''' slope.
    ''' </summary>
    Private Sub RenderObject_AddEaveSurfaceForGable(ByRef SurfaceNum As Integer)

        'NOTES: eaves depth should be availiable 
        Dim i As Integer
        Dim VertNum As Integer
        Dim Eave2DVertices(4) As Vertex
        Dim PointOnAxis As Vertex
        Dim VertCtr As Integer
        Dim VertNum2 As Integer

        Dim HighestZcoord As Double = GetSurfaceHighestZcoord(Surfaces(SurfaceNum).Vertices)
        For VertNum = 0 To Surfaces(SurfaceNum).NumVertices - 1
            ' Index of the next vertex, wrapping the last vertex back to 0 so the closing edge is
            ' tested too.
            i = (VertNum + 1) Mod Surfaces(SurfaceNum).NumVertices
            ' Compares at three decimals. An edge qualifies when either end is at the highest z
            ' and its ends differ in plan, so vertical edges with the same x and y are skipped.
            If (Math.Round(Surfaces(SurfaceNum).Vertices(VertNum).z, 3) = Math.Round(HighestZcoord, 3) Or Math.Round(Surfaces(SurfaceNum).Vertices(i).z, 3) = Math.Round(HighestZcoord, 3)) And (Not (Math.Round(Surfaces(SurfaceNum).Vertices(VertNum).x, 3) = Math.Round(Surfaces(SurfaceNum).Vertices(i).x, 3)) Or Not (Math.Round(Surfaces(SurfaceNum).Vertices(VertNum).y, 3) = Math.Round(Surfaces(SurfaceNum).Vertices(i).y, 3))) Then
                Surfaces.Resize(NumSurfaces + 1, True)
                Surfaces(NumSurfaces).NumVertices = 4
                ReDim Surfaces(NumSurfaces).Vertices(0 To 3)
                Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Eave
                PointOnAxis = RenderObject_WallGetXYpointInSurface(Surfaces(SurfaceNum).Vertices, Surfaces(SurfaceNum).SurfaceAzimuth, True, True)
                'Get 2D vertices
                If Surfaces(SurfaceNum).Vertices(VertNum).z > Surfaces(SurfaceNum).Vertices(i).z Then
                    Eave2DVertices(1) = Surfaces(SurfaceNum).Vertices(i)
                    Eave2DVertices(3) = Surfaces(SurfaceNum).Vertices(VertNum)
                Else
                    Eave2DVertices(1) = Surfaces(SurfaceNum).Vertices(VertNum)
                    Eave2DVertices(3) = Surfaces(SurfaceNum).Vertices(i)
                End If
                Eave2DVertices(2) = Eave2DVertices(1)
                Eave2DVertices(4) = Eave2DVertices(3)
                'Shift eave out
                If Surfaces(SurfaceNum).SurfaceAzimuth = Surface.WallAz.AzLeft OrElse Surfaces(SurfaceNum).SurfaceAzimuth = Surface.WallAz.AzRight Then
                    ' (PointOnAxis.x - x) / |PointOnAxis.x - x| is +1 or -1, so the vertex moves
                    ' exactly EavesDepth toward PointOnAxis: PointOnAxis.x 10, x 4 and EavesDepth
                    ' 1.5 give x 5.5.
                    Eave2DVertices(1).x = Eave2DVertices(1).x + (PointOnAxis.x - Eave2DVertices(1).x) / Math.Abs(PointOnAxis.x - Eave2DVertices(1).x) * EavesDepth
                    Eave2DVertices(4).x = Eave2DVertices(4).x + (PointOnAxis.x - Eave2DVertices(4).x) / Math.Abs(PointOnAxis.x - Eave2DVertices(4).x) * EavesDepth
                Else
                    ' Walls facing front or back shift along y instead.
                    Eave2DVertices(1).y = Eave2DVertices(1).y + (PointOnAxis.y - Eave2DVertices(1).y) / Math.Abs(PointOnAxis.y - Eave2DVertices(1).y) * EavesDepth
                    Eave2DVertices(4).y = Eave2DVertices(4).y + (PointOnAxis.y - Eave2DVertices(4).y) / Math.Abs(PointOnAxis.y - Eave2DVertices(4).y) * EavesDepth
                End If
                'Correct eave for roof elevation
                Dim DistToSpace As Double
                ' Cantilever trusses keep the z taken from the gable wall; other roof structures
                ' lower the low edge to meet the roof plane.
                If stories(Surfaces(SurfaceNum).SurfaceLevel).RoofStructure <> Story.RoofStructureType.TrussCantilever Then
                    Dim RoofPitchAngle As Double = Math.Atan(stories(Surfaces(SurfaceNum).SurfaceLevel).RoofPitch)
                    Dim zDist As Double = GetRoofOffsetForNonCantileverRoof(Surfaces(SurfaceNum).SurfaceLevel)
                    Dim Hyp As Double = EavesDepth 'hypoteneuse
                    ' DistToSpace is EavesDepth less the roof offset converted to horizontal
                    ' distance; since tan(atan(pitch)) is pitch, it equals EavesDepth - zDist /
                    ' pitch. With EavesDepth 2, pitch 0.5 and zDist 0.25 it is 2 - 0.5 = 1.5, so
                    ' slots 1 and 2 drop by 0.75.
                    DistToSpace = Hyp - (zDist / Math.Tan(RoofPitchAngle))
                    Eave2DVertices(1).z = Eave2DVertices(1).z - DistToSpace * stories(Surfaces(SurfaceNum).SurfaceLevel).RoofPitch
                    Eave2DVertices(2).z = Eave2DVertices(2).z - DistToSpace * stories(Surfaces(SurfaceNum).SurfaceLevel).RoofPitch

                    If Surfaces(SurfaceNum).SurfaceAzimuth = Surface.WallAz.AzLeft OrElse Surfaces(SurfaceNum).SurfaceAzimuth = Surface.WallAz.AzRight Then
                        ' The sign moves slots 1 and 2 by DistToSpace away from slot 3, which is
                        ' the high endpoint, so the low edge reaches further down the slope.
                        If Eave2DVertices(3).y > Eave2DVertices(2).y Then
                            VertNum2 = -1
                        Else
                            VertNum2 = 1
                        End If
                        Eave2DVertices(1).y = Eave2DVertices(1).y + VertNum2 * DistToSpace
                        Eave2DVertices(2).y = Eave2DVertices(2).y + VertNum2 * DistToSpace
                    Else
                        If Eave2DVertices(3).x > Eave2DVertices(2).x Then
                            VertNum2 = -1
                        Else
                            VertNum2 = 1
                        End If
                        Eave2DVertices(1).x = Eave2DVertices(1).x + VertNum2 * DistToSpace
                        Eave2DVertices(2).x = Eave2DVertices(2).x + VertNum2 * DistToSpace
                    End If
                End If
                With Surfaces(NumSurfaces)
                    ' Slots 1 to 4 fill vertices 0 to 3, and the winding is then made clockwise.
                    For VertCtr = 1 To UBound(Eave2DVertices)
                        Surfaces(NumSurfaces).Vertices(VertCtr - 1) = Eave2DVertices(VertCtr)
                    Next
                    If MathRoutines.MATH_PolygonIsClockwise(Surfaces(NumSurfaces).Vertices) = False Then 'Reverse vertices
                        MathRoutines.MATH_ReversePolygon(Surfaces(NumSurfaces).Vertices)
                    End If
                    ' The eave faces along the slope. For a front or back gable it is Left when
                    ' the high end lies at greater x than the low end and Right otherwise; for
                    ' left or right gables the same test on y picks Back or Front.
                    Select Case Surfaces(SurfaceNum).SurfaceAzimuth
                        Case Surface.WallAz.AzFront, Surface.WallAz.AzBack
                            If Eave2DVertices(3).x > Eave2DVertices(2).x Then .SurfaceAzimuth = Surface.WallAz.AzLeft Else .SurfaceAzimuth = Surface.WallAz.AzRight
                        Case Surface.WallAz.AzRight, Surface.WallAz.AzLeft
                            If Eave2DVertices(3).y > Eave2DVertices(2).y Then .SurfaceAzimuth = Surface.WallAz.AzBack Else .SurfaceAzimuth = Surface.WallAz.AzFront
                    End Select
                    .SurfaceLevel = Surfaces(SurfaceNum).SurfaceLevel
                    ' Tilt in degrees from the story pitch: a pitch of 0.5 gives atan 0.4636 rad,
                    ' about 26.57 degrees.
                    .SurfaceTilt = CSng(Math.Atan(stories(.SurfaceLevel).RoofPitch) * 180 / Math.PI)
                End With
                NumSurfaces = NumSurfaces + 1
            End If
        Next


    End Sub
    ''' <summary>
    ''' Appends one horizontal Eave with tilt 0 from vertices the caller built, copying EaveVertices
    ''' from index 0 into the four preallocated slots. No azimuth is set here.
    ''' </summary>
    Private Sub RenderObject_AddEaveSurfaceSimple(ByRef EaveVertices() As Vertex, ByRef LevelNum As Int16)

        Dim VertCtr As Integer

        Surfaces.Resize(NumSurfaces + 1, True)
        Surfaces(NumSurfaces).NumVertices = 4
        ReDim Surfaces(NumSurfaces).Vertices(0 To 3)
        Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Eave
        With Surfaces(NumSurfaces)
            For VertCtr = 0 To UBound(EaveVertices)
                Surfaces(NumSurfaces).Vertices(VertCtr) = EaveVertices(VertCtr)
            Next
            .SurfaceLevel = LevelNum
            .SurfaceTilt = 0
        End With
        ' Winding is fixed after copying, so the stored polygon is clockwise whatever order the
        ' caller used.
        If MathRoutines.MATH_PolygonIsClockwise(Surfaces(NumSurfaces).Vertices) = False Then 'Reverse vertices
            MathRoutines.MATH_ReversePolygon(Surfaces(NumSurfaces).Vertices)
        End If
        NumSurfaces = NumSurfaces + 1

    End Sub
    ''' <summary>
    ''' Adds the sloped eave under one wall-top edge and, for cantilever trusses, a flat soffit
    ''' beneath it. Slots 1 and 2 form the outer edge: the top edge lowered by VertDist and pushed
    ''' by EavesDepth away from the matching vertices of the opposite edge. Slots 3 and 4 keep the
    ''' original edge, and slot 0 is not used.
    ''' </summary>
    Private Sub RenderObject_AddEaveSoffitSurface(ByRef TopLeftVertex As Vertex, ByRef TopRightVertex As Vertex, _
                                                  ByRef TopLeftVertexOther As Vertex, ByRef TopRightVertexOther As Vertex, _
                                                  ByRef EavesDepth As Single, ByRef VertDist As Single, ByVal LevelNum As Int16, ByRef Azimuth As Surface.WallAz)
        'NOTE: Eave vertices may not be return to input values
        Dim EaveVertices(4) As Vertex
        Dim VertCtr As Integer
        Dim PointOnLine As Vertex
        Dim PointOfIntersectionExists As Boolean
        Dim Length1 As Double
        Dim Length2 As Double

        EaveVertices(1) = TopLeftVertex
        EaveVertices(2) = TopRightVertex
        EaveVertices(3) = TopRightVertex
        EaveVertices(4) = TopLeftVertex

        'Potentially shift down the soffit
        EaveVertices(1).z = EaveVertices(1).z - VertDist
        EaveVertices(2).z = EaveVertices(2).z - VertDist
        'Adjust soffit eaves depth
        If TopLeftVertex.x > TopLeftVertexOther.x Then
            EaveVertices(1).x = EaveVertices(1).x + EavesDepth
        ElseIf TopLeftVertex.x < TopLeftVertexOther.x Then
            EaveVertices(1).x = EaveVertices(1).x - EavesDepth
        End If
        If TopRightVertex.x > TopRightVertexOther.x Then
            EaveVertices(2).x = EaveVertices(2).x + EavesDepth
        ElseIf TopRightVertex.x < TopRightVertexOther.x Then
            EaveVertices(2).x = EaveVertices(2).x - EavesDepth
        End If
        If TopLeftVertex.y > TopLeftVertexOther.y Then
            EaveVertices(1).y = EaveVertices(1).y + EavesDepth
        ElseIf TopLeftVertex.y < TopLeftVertexOther.y Then
            EaveVertices(1).y = EaveVertices(1).y - EavesDepth
        End If
        If TopRightVertex.y > TopRightVertexOther.y Then
            EaveVertices(2).y = EaveVertices(2).y + EavesDepth
        ElseIf TopRightVertex.y < TopRightVertexOther.y Then
            EaveVertices(2).y = EaveVertices(2).y - EavesDepth
        End If
            ' Intersects the side edges 1–4 and 2–3. A result x other than NoData is treated as a
            ' crossing, and the eave is then cut to a triangle at that point.
            PointOnLine = MathRoutines.MATH_GetIntersectionPointOfTwoLines(EaveVertices(1), EaveVertices(4), EaveVertices(2), EaveVertices(3), NoData, True, True)
            If PointOnLine.x <> NoData Then
                PointOfIntersectionExists = True
                Length1 = MathRoutines.MATH_GetLengthOfLine(EaveVertices(1).x, EaveVertices(1).y, PointOnLine.x, PointOnLine.y)
                Length2 = MathRoutines.MATH_GetLengthOfLine(EaveVertices(1).x, EaveVertices(1).y, EaveVertices(4).x, EaveVertices(4).y)
                ' z is interpolated along 1–4 by plan length and rounded to three decimals:
                ' Length1 1, Length2 2, slot 1 z 9 and slot 4 z 10 give 9.5.
                PointOnLine.z = Math.Round(EaveVertices(1).z + (Length1 / Length2) * (EaveVertices(4).z - EaveVertices(1).z), 3)
            End If

        ' The vertex count follows the crossing test: 4 normally, or 3 for the intersection point
        ' plus slots 3 and 4.
        Surfaces.Resize(NumSurfaces + 1, True)
        If Not PointOfIntersectionExists Then
            Surfaces(NumSurfaces).NumVertices = 4
            ReDim Surfaces(NumSurfaces).Vertices(0 To 3)
        Else
            Surfaces(NumSurfaces).NumVertices = 3
            ReDim Surfaces(NumSurfaces).Vertices(0 To 2)
        End If
        Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Eave
        With Surfaces(NumSurfaces)
            If Not PointOfIntersectionExists Then
                For VertCtr = 1 To 4
                    Surfaces(NumSurfaces).Vertices(VertCtr - 1) = EaveVertices(VertCtr)
                Next
            Else
                Surfaces(NumSurfaces).Vertices(0) = PointOnLine
                Surfaces(NumSurfaces).Vertices(1) = EaveVertices(3)
                Surfaces(NumSurfaces).Vertices(2) = EaveVertices(4)
            End If
            .SurfaceLevel = LevelNum
            .SurfaceAzimuth = Azimuth
            .SurfaceTilt = CSng(Math.Atan(stories(.SurfaceLevel).RoofPitch) * 180 / Math.PI)
            If MathRoutines.MATH_PolygonIsClockwise(.Vertices) = False Then 'Reverse vertices
                MathRoutines.MATH_ReversePolygon(.Vertices)
            End If
        End With
        NumSurfaces = NumSurfaces + 1

        ' Cantilever trusses also get a Soffit with the eave's vertices in reverse order, all
        ' flattened to the lowered outer-edge height EaveVertices(1).z.
        If stories(LevelNum).RoofStructure = Story.RoofStructureType.TrussCantilever Then
            'Add a straight soffit
            Surfaces.Resize(NumSurfaces + 1, True)
            If Not PointOfIntersectionExists Then
                Surfaces(NumSurfaces).NumVertices = 4
                ReDim Surfaces(NumSurfaces).Vertices(0 To 3)
            Else
                Surfaces(NumSurfaces).NumVertices = 3
                ReDim Surfaces(NumSurfaces).Vertices(0 To 2)
            End If
            Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Soffit
            With Surfaces(NumSurfaces)
                ' Index NumVertices - VertCtr writes from back to front. In the triangle case
                ' VertCtr 1 takes the intersection point, and 2 and 3 take slots 3 and 4.
                For VertCtr = 1 To Surfaces(NumSurfaces - 1).NumVertices
                    If Not PointOfIntersectionExists Then
                        Surfaces(NumSurfaces).Vertices(Surfaces(NumSurfaces - 1).NumVertices - VertCtr) = EaveVertices(VertCtr)
                    ElseIf VertCtr = 1 Then
                        Surfaces(NumSurfaces).Vertices(Surfaces(NumSurfaces - 1).NumVertices - VertCtr) = PointOnLine
                    Else
                        Surfaces(NumSurfaces).Vertices(Surfaces(NumSurfaces - 1).NumVertices - VertCtr) = EaveVertices(VertCtr + 1)
                    End If
                    Surfaces(NumSurfaces).Vertices(Surfaces(NumSurfaces - 1).NumVertices - VertCtr).z = EaveVertices(1).z
                Next

            End With
            NumSurfaces = NumSurfaces + 1

        End If

    End Sub
    ''' <summary>
    ''' Appends a vertical gable wall with tilt 90, copying the vertices as given and tagging inside
    ''' and outside spaces from the wall helpers. The area is computed before any reversal of the
    ''' winding.
    ''' </summary>
    Private Sub RenderObject_AddWallSurfaceGable(ByRef Vertices() As Vertex, ByVal LevelNum As Int16, ByRef Azimuth As Surface.WallAz, ByRef CheckDirection As Boolean, ByRef HasNoEave As Boolean)

        Dim InsideSpaceNum As UInt16
        Dim OutsideSpaceNum As UInt16
        Dim ReverseDirection As Boolean

        InsideSpaceNum = RenderObject_WallGetInsideSpaceNum(Vertices, LevelNum, Azimuth, True)
        OutsideSpaceNum = RenderObject_WallGetOutsideSpaceNum(Vertices, LevelNum, Azimuth, True)

        Surfaces.Resize(NumSurfaces + 1, True)
        Surfaces(NumSurfaces).NumVertices = UBound(Vertices) + 1
        Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Wall
        Surfaces(NumSurfaces).IsGable = True
        ReDim Preserve Surfaces(NumSurfaces).Vertices(0 To Vertices.Length - 1)
        Array.Copy(Vertices, Surfaces(NumSurfaces).Vertices, Vertices.Length)
        Surfaces(NumSurfaces).SurfaceLevel = LevelNum
        Surfaces(NumSurfaces).SpaceExterior = OutsideSpaceNum
        Surfaces(NumSurfaces).SpaceInterior = InsideSpaceNum
        Surfaces(NumSurfaces).SurfaceAzimuth = Azimuth
        Surfaces(NumSurfaces).SurfaceTilt = 90
        Surfaces(NumSurfaces).RoofNoEave = HasNoEave
        UpdateSurfaceArea(Surfaces(NumSurfaces))

        ' With CheckDirection, front and right walls end up counter-clockwise and back and left
        ' walls clockwise, because the polygon is reversed whenever its current winding disagrees.
        If CheckDirection Then
            ReverseDirection = MathRoutines.MATH_PolygonIsClockwise(Surfaces(NumSurfaces).Vertices)
            If (ReverseDirection AndAlso (Azimuth = Surface.WallAz.AzFront OrElse Azimuth = Surface.WallAz.AzRight)) _
                Or (Not ReverseDirection AndAlso (Azimuth = Surface.WallAz.AzBack OrElse Azimuth = Surface.WallAz.AzLeft)) Then
                MathRoutines.MATH_ReversePolygon(Surfaces(NumSurfaces).Vertices)
            End If
        End If
        NumSurfaces = NumSurfaces + 1

    End Sub
    ''' <summary>
    ''' Appends a Roof surface; input with fewer than 3 vertices is ignored before anything is
    ''' allocated.
    ''' </summary>
    Private Sub RenderObject_AddRoofSurface(ByRef Vertices() As Vertex, ByVal LevelNum As Int16, ByVal BelowSpace As Integer, ByRef Azimuth As Surface.WallAz, ByVal RoofPitch As Double, ByRef HasNoEave As Boolean)

        If UBound(Vertices) + 1 <= 2 Then
            Exit Sub
        End If

        Surfaces.Resize(NumSurfaces + 1, True)
        Surfaces(NumSurfaces).NumVertices = UBound(Vertices) + 1
        Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Roof
        ReDim Surfaces(NumSurfaces).Vertices(0 To Vertices.Length - 1)
        Array.Copy(Vertices, Surfaces(NumSurfaces).Vertices, Vertices.Length)
        Surfaces(NumSurfaces).SurfaceLevel = LevelNum
        Surfaces(NumSurfaces).SpaceBelow = BelowSpace
        ' This is the same fixed space number that GetExteriorSpace gives to empty neighbours
        ' above level 1.
        Surfaces(NumSurfaces).SpaceAbove = 20
        Surfaces(NumSurfaces).SurfaceAzimuth = Azimuth
        Surfaces(NumSurfaces).SurfaceTilt = CSng(Math.Atan(RoofPitch) * 180 / Math.PI)
        Surfaces(NumSurfaces).RoofNoEave = HasNoEave
        ' Cleanup may drop vertices. If fewer than 3 remain, the slot is removed and NumSurfaces
        ' is not advanced, so the next added surface fills that same index.
        RenderObject_CleanUpSurface(Surfaces(NumSurfaces))
        If Surfaces(NumSurfaces).NumVertices < 3 Then
            RemoveSurface(CShort(NumSurfaces))
            Exit Sub
        End If
        ' Winding is made clockwise before the area is updated, so the area matches the cleaned,
        ' final polygon.
        If MathRoutines.MATH_PolygonIsClockwise(Surfaces(NumSurfaces).Vertices) = False Then 'Reverse vertices
            MathRoutines.MATH_ReversePolygon(Surfaces(NumSurfaces).Vertices)
        End If
        UpdateSurfaceArea(Surfaces(NumSurfaces))
        NumSurfaces = NumSurfaces + 1

    End Sub

#End Region

End Class
