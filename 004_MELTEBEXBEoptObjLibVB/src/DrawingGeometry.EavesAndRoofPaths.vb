Imports MELTEBEX.BEopt.BEoptCommon
Imports System.Math

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region " Properties and Enums "

#End Region

    Private Sub RenderObject_RoofCalcZcoords(ByVal StartingRoofNum As Integer)
        Dim RoofCount, VertexNum As Integer
        Dim XYdist As Single

        For RoofCount = StartingRoofNum To NumSurfaces - 1
            With Surfaces(RoofCount)
                If .SurfaceType = Surface.SurfaceTypeEnum.Roof OrElse (.SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso .IsGable) Then
                    For VertexNum = 0 To .NumVertices - 1
                        'get the dimension of the roof or gable (side) that needs a vertex
                        XYdist = 0
                        ' Front and back roofs slope along y, others along x. z is the z
                        ' of vertex 0 plus distance × pitch, rounded to 3 decimals; a vertex 12
                        ' from vertex 0 at pitch 0.5 sits 6 higher.
                        If .SurfaceType = Surface.SurfaceTypeEnum.Roof Then
                            If .SurfaceAzimuth = Surface.WallAz.AzBack OrElse .SurfaceAzimuth = Surface.WallAz.AzFront Then
                                XYdist = Abs(.Vertices(VertexNum).y - .Vertices(0).y)
                            Else
                                XYdist = Abs(.Vertices(VertexNum).x - .Vertices(0).x)
                            End If
                        ElseIf VertexNum = 2 Then 'Only need to add vertex to the gable (the distances parallel to the z-axis. Need the 3rd vertex (listed counter-clockwise (the middle of the three corner vertices) to be of quantity
                            ' On a gable only vertex 2 is lifted. Every other gable vertex gets
                            ' distance 0 and so takes the z of vertex 0. The distance runs across
                            ' the wall: along x for front-facing walls, along y otherwise.
                            If .SurfaceAzimuth = Surface.WallAz.AzBack OrElse .SurfaceAzimuth = Surface.WallAz.AzFront Then
                                'is length
                                XYdist = Abs(.Vertices(VertexNum).x - .Vertices(0).x)
                            Else 'is width
                                XYdist = Abs(.Vertices(VertexNum).y - .Vertices(0).y)
                            End If
                        End If
                        .Vertices(VertexNum).z = Math.Round(.Vertices(0).z + XYdist * CSng(stories(.SurfaceLevel).RoofPitch.Value), 3)
                    Next
                    ' Area depends on the new z values, so it is recalculated only after every
                    ' vertex is set.
                    UpdateSurfaceArea(Surfaces(RoofCount)) 'Now that the Z coords are called, the surface area can be recalculatedd
                End If
            End With
        Next
    End Sub

    Private Sub RenderObject_GetSurfacesNeighbors()
        Dim XOffset, YOffset As Single
        Dim OffsetCount As Short
        Dim i, VertexNum As Integer
        Dim Xmin, Xmax, Ymin, Ymax, Zmin, Zmax As Single
        Dim CreateNeighborSurface As Boolean

        ' The bounding box is taken once, before any clone is added, so every neighbour is placed
        ' relative to the original building.
        DwgRenderer.REN_GetBoundingCoordinates(NumSurfaces, Surfaces, Xmin, Xmax, Ymin, Ymax, Zmin, Zmax, True)

        ' The For limit is evaluated once, so clones appended in this loop are never cloned again.
        For i = 0 To NumSurfaces - 1
            CreateNeighborSurface = False
            With Surfaces(i)
                ' Only surfaces above level 1, or whose space above is a slab, are considered. A
                ' surface touching any space with IsMFSpace set is copied whatever its type.
                If .SurfaceLevel > 1 OrElse spaces(.SpaceAbove).SpaceType = Space.SpaceTypeEnum.Slab Then
                    If spaces(.SpaceInterior).IsMFSpace Or spaces(.SpaceExterior).IsMFSpace Or spaces(.SpaceAbove).IsMFSpace Or spaces(.SpaceBelow).IsMFSpace Then
                        CreateNeighborSurface = True
                    ElseIf (.SurfaceType = Surface.SurfaceTypeEnum.Wall And (spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside Or spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.Ground Or spaces(.SpaceExterior).IsShading)) _
                    Or (.SurfaceType = Surface.SurfaceTypeEnum.FloorSim And (spaces(.SpaceBelow).SpaceType = Space.SpaceTypeEnum.Ground Or spaces(.SpaceAbove).IsFloorOnly)) _
                    Or .SurfaceType = Surface.SurfaceTypeEnum.Roof _
                    Or .SurfaceType = Surface.SurfaceTypeEnum.Eave _
                    Or (.SurfaceType = Surface.SurfaceTypeEnum.Ceiling And spaces(.SpaceAbove).SpaceType = Space.SpaceTypeEnum.Outside) Then
                        CreateNeighborSurface = True
                    End If
                End If
            End With
            If CreateNeighborSurface Then
                For OffsetCount = 1 To 4
                    XOffset = 0 : YOffset = 0
                    If OffsetCount = 1 Then
                        XOffset = RightNeighborOffsetX
                    ElseIf OffsetCount = 2 Then
                        XOffset = -LeftNeighborOffsetX
                    ElseIf OffsetCount = 3 Then
                        YOffset = FrontNeighborOffsetX
                    ElseIf OffsetCount = 4 Then
                        YOffset = -BackNeighborOffsetX
                    End If
                    ' A zero offset places no neighbour on that side; each qualifying surface gets
                    ' up to four copies.
                    If XOffset <> 0 OrElse YOffset <> 0 Then
                        Surfaces.Resize(NumSurfaces + 1, True)
                        Surfaces(NumSurfaces) = Surfaces(i).DeepClone

                        Surfaces(NumSurfaces).IsNeighborSurface = True
                        For VertexNum = 0 To Surfaces(NumSurfaces).NumVertices - 1
                            ' The shift is the gap plus the building's extent, so the gap lies
                            ' between the two bounding boxes. With Xmin 0, Xmax 40 and
                            ' RightNeighborOffsetX 10, every x grows by 50.
                            If XOffset > 0 Then
                                Surfaces(NumSurfaces).Vertices(VertexNum).x = Surfaces(NumSurfaces).Vertices(VertexNum).x + XOffset + (Xmax - Xmin)
                            ElseIf XOffset < 0 Then
                                Surfaces(NumSurfaces).Vertices(VertexNum).x = Surfaces(NumSurfaces).Vertices(VertexNum).x + XOffset - (Xmax - Xmin)
                            End If

                            If YOffset > 0 Then
                                Surfaces(NumSurfaces).Vertices(VertexNum).y = Surfaces(NumSurfaces).Vertices(VertexNum).y + YOffset + (Ymax - Ymin)
                            ElseIf YOffset < 0 Then
                                Surfaces(NumSurfaces).Vertices(VertexNum).y = Surfaces(NumSurfaces).Vertices(VertexNum).y + YOffset - (Ymax - Ymin)
                            End If
                        Next
                        ' Types not listed here keep their own type on the copy.
                        If Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                            Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.NeighborWall
                        ElseIf Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.FloorSim Then
                            Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.NeighborFloorSim
                        ElseIf Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Roof Then
                            Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.NeighborRoof
                        ElseIf Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Eave Then
                            Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.NeighborEave
                        ElseIf Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Ceiling Then
                            Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.NeighborCeiling
                        End If
                        NumSurfaces += 1
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub RenderObject_RaiseRoofAndExpandGablesForEaves()
        Dim Offset As Double
        Dim SurfaceNum, VertexNum, BefVertex, AftVertex As Integer
        Dim TopVertex As Int16
        Dim LowestZcoord As Single
        Dim GableRoofPitchA As Double

        ' Nothing is changed when EavesDepth is zero or negative.
        If EavesDepth > 0 Then
            For SurfaceNum = 0 To NumSurfaces - 1
                With Surfaces(SurfaceNum)
                    If stories(.SurfaceLevel).RoofPitch.HasValue Then
                        If stories(.SurfaceLevel).RoofStructure = Story.RoofStructureType.TrussCantilever Then
                            ' The roof rises by the slope over the eave depth. Depth 2 at pitch
                            ' 0.5 raises it by 1, so the plane extended 2 outward comes back down
                            ' to the original height.
                            Offset = CSng(EavesDepth * stories(.SurfaceLevel).RoofPitch)
                        Else
                            Offset = GetRoofOffsetForNonCantileverRoof(.SurfaceLevel)
                        End If
                    End If

                    ' Surfaces flagged RoofNoEave keep their geometry.
                    If .SurfaceType = Surface.SurfaceTypeEnum.Roof AndAlso Not .RoofNoEave Then
                        For VertexNum = 0 To .NumVertices - 1
                            .Vertices(VertexNum).z = Math.Round(.Vertices(VertexNum).z + Offset, 3)
                        Next

                    ElseIf .SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso .IsGable AndAlso Not .RoofNoEave Then
                        ' The lowest vertices next to the top vertex are the base corners of the
                        ' gable. They move outward along the wall, away from the top vertex, by
                        ' Offset / pitch; every other vertex is raised by Offset. With Offset 1
                        ' and pitch 0.5, each base corner moves 2 outward and the top rises 1. For
                        ' a cantilevered roof this distance equals EavesDepth.
                        TopVertex = GetSurfaceHighestZvertexNum(.Vertices)
                        LowestZcoord = GetSurfaceLowestZcoord(.Vertices)
                        GableRoofPitchA = Offset / stories(.SurfaceLevel).RoofPitch.Value
                        For VertexNum = 0 To .NumVertices - 1
                            If .Vertices(VertexNum).z = LowestZcoord Then
                                BefVertex = (VertexNum - 1 + .NumVertices) Mod .NumVertices
                                AftVertex = (VertexNum + 1) Mod .NumVertices
                                If BefVertex = TopVertex OrElse AftVertex = TopVertex Then
                                    If .Vertices(VertexNum).x = .Vertices(TopVertex).x Then
                                        If .Vertices(VertexNum).y > .Vertices(TopVertex).y Then
                                            .Vertices(VertexNum).y += GableRoofPitchA
                                        Else
                                            .Vertices(VertexNum).y -= GableRoofPitchA
                                        End If
                                    Else
                                        If .Vertices(VertexNum).x > .Vertices(TopVertex).x Then
                                            .Vertices(VertexNum).x += GableRoofPitchA
                                        Else
                                            .Vertices(VertexNum).x -= GableRoofPitchA
                                        End If
                                    End If

                                End If
                            Else
                                .Vertices(VertexNum).z = Math.Round(.Vertices(VertexNum).z + Offset, 3)
                            End If
                        Next
                    End If
                End With
            Next
        End If
    End Sub

    Private Function GetRoofOffsetForNonCantileverRoof(SurfaceLevel As Int32) As Double
        'start with the height distance for a cantilever roof
        Dim RoofAngle As Double = Atan(stories(SurfaceLevel).RoofPitch.Value)
        ' At pitch 0.5 the angle is about 26.57° and cos is about 0.894, so 0.6042 / 0.894 −
        ' 0.4583 ≈ 0.217. Negative results are clamped to 0 on the next line.
        Dim HorizOffset As Double = 0.6041666666666666 / Cos(RoofAngle) - 0.4583333333333333
        HorizOffset = Math.Max(0.0, HorizOffset)
        ' Tan(Atan(pitch)) is the pitch, so the result is capped at the cantilever offset
        ' EavesDepth × pitch. With EavesDepth 0.1 and pitch 0.5, the cap 0.05 replaces 0.217. A
        ' flat roof always gives 0.
        If (EavesDepth * Tan(RoofAngle)) - HorizOffset < 0 Then
            HorizOffset = EavesDepth * Tan(RoofAngle)
        End If
        Return HorizOffset
    End Function



    Private Sub RenderObject_GetSurfacesEavesSoffits()
        Dim Offset As Single
        Dim CurrentSurfaceCount, CurrentVertexCount As Integer
        Dim VertexAftNum As Int16
        Dim VertexAftAftNum As Int16
        Dim VertexBefNum As Int16
        Dim LowestZCoord As Double
        Dim ExposedEdges() As EdgeType
        Dim EdgeCount As Integer
        Dim SoffitNewVertex1, SoffitNewVertex2 As Tessellation.Vertex


        If EavesDepth > 0 Then
            'for rectilinear buildings
            For CurrentSurfaceCount = 0 To NumSurfaces - 1
                With Surfaces(CurrentSurfaceCount).DeepClone
                    ' Only roofs whose first two vertices are level to 3 decimals get soffits.
                    ' Offset uses EavesDepth × pitch whatever the roof structure.
                    If .SurfaceType = Surface.SurfaceTypeEnum.Roof And Math.Round(.Vertices(0).z, 3) = Math.Round(.Vertices(1).z, 3) And Not .RoofNoEave Then
                        Offset = EavesDepth * stories(.SurfaceLevel).RoofPitch
                        LowestZCoord = GetSurfaceLowestZcoord(.Vertices)

                        For CurrentVertexCount = 0 To .NumVertices - 1
                            VertexAftNum = (CurrentVertexCount + 1) Mod .NumVertices
                            VertexAftAftNum = (VertexAftNum + 1) Mod .NumVertices
                            VertexBefNum = (CurrentVertexCount - 1 + .NumVertices) Mod .NumVertices
                            ' An eave edge is level and at the roof's lowest z; comparisons are
                            ' rounded to 3 decimals.
                            If (Math.Round(.Vertices(CurrentVertexCount).z, 3) = Math.Round(.Vertices(VertexAftNum).z, 3)) And (Math.Round(.Vertices(CurrentVertexCount).z, 3) = Math.Round(LowestZCoord, 3)) Then 'start the eave surface looping
                                If RoofEdgeOnOutterPolygon(.Vertices(CurrentVertexCount), .Vertices(VertexAftNum), .SurfaceLevel) Then
                                    If Not RoofEdgeOverlapsWallEdge(.Vertices(CurrentVertexCount), .Vertices(VertexAftNum)) Then


                                        ' When the whole edge is clear of walls, the soffit spans
                                        ' it, with the roof vertices before and after as its other
                                        ' two points.
                                        RenderObject_AddEaveSoffitSurface(.Vertices(CurrentVertexCount), .Vertices(VertexAftNum), .Vertices(VertexBefNum), .Vertices(VertexAftAftNum), EavesDepth, Offset, .SurfaceLevel, .SurfaceAzimuth)
                                    Else
                                        ExposedEdges = RoofSurfaceGetExposedEdges(.Vertices(CurrentVertexCount), .Vertices(VertexAftNum))
                                        ' ExposedEdges is read from index 1; entry 0 is not used.
                                        For EdgeCount = 1 To UBound(ExposedEdges)
                                            ' An exposed piece ending on a roof corner reuses the
                                            ' neighbouring roof vertex. A piece ending mid-edge
                                            ' takes that neighbour with its coordinate along the
                                            ' edge set to the piece's end.
                                            If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(ExposedEdges(EdgeCount)(0)), .Vertices(CurrentVertexCount), True) Then
                                                SoffitNewVertex1 = .Vertices(VertexBefNum)
                                            ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(ExposedEdges(EdgeCount)(0)), .Vertices(VertexAftNum), True) Then
                                                SoffitNewVertex1 = .Vertices(VertexAftAftNum)
                                            Else
                                                SoffitNewVertex1 = .Vertices(VertexBefNum)
                                                'move this vertex away from the overlapping roof edge just a little bit ever so much (geometry errors)
                                                If Math.Round(ExposedEdges(EdgeCount)(0).X, 3) = Math.Round(ExposedEdges(EdgeCount)(1).X, 3) Then
                                                    'Roof edge is parallel to y-axis; this must be a front or back eave
                                                    SoffitNewVertex1.y = ExposedEdges(EdgeCount)(0).Y
                                                ElseIf Math.Round(ExposedEdges(EdgeCount)(0).Y, 3) = Math.Round(ExposedEdges(EdgeCount)(1).Y, 3) Then
                                                    'Roof edge is parallel to x-axis; this must be a left or right eave
                                                    SoffitNewVertex1.x = ExposedEdges(EdgeCount)(0).X
                                                End If
                                            End If

                                            'now do the same for the second vertex of the edge
                                            If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(ExposedEdges(EdgeCount)(1)), .Vertices(CurrentVertexCount), True) Then
                                                SoffitNewVertex2 = .Vertices(VertexBefNum)
                                            ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(ExposedEdges(EdgeCount)(1)), .Vertices(VertexAftNum), True) Then
                                                SoffitNewVertex2 = .Vertices(VertexAftAftNum)
                                            Else
                                                SoffitNewVertex2 = .Vertices(VertexAftAftNum)
                                                'move this vertex away from the overlapping roof edge just a little bit ever so much (geometry errors)
                                                If Math.Round(ExposedEdges(EdgeCount)(0).X, 3) = Math.Round(ExposedEdges(EdgeCount)(1).X, 3) Then
                                                    'Roof edge is parallel to y-axis; this must be a front or back eave
                                                    SoffitNewVertex2.y = ExposedEdges(EdgeCount)(1).Y
                                                ElseIf Math.Round(ExposedEdges(EdgeCount)(0).Y, 3) = Math.Round(ExposedEdges(EdgeCount)(1).Y, 3) Then
                                                    'Roof edge is parallel to x-axis; this must be a left or right eave
                                                    SoffitNewVertex2.x = ExposedEdges(EdgeCount)(1).X
                                                End If
                                            End If

                                            RenderObject_AddEaveSoffitSurface(DrawingRendering.RoofPointToVertex(ExposedEdges(EdgeCount)(0)), DrawingRendering.RoofPointToVertex(ExposedEdges(EdgeCount)(1)), SoffitNewVertex1, SoffitNewVertex2, EavesDepth, Offset, .SurfaceLevel, .SurfaceAzimuth)
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End With
                ' Stops if the surface count has dropped below the current index, since the For
                ' limit was fixed at entry.
                If CurrentSurfaceCount > NumSurfaces - 1 Then
                    Exit For
                End If
            Next

            For CurrentSurfaceCount = 0 To NumSurfaces - 1
                If Surfaces(CurrentSurfaceCount).SurfaceType = Surface.SurfaceTypeEnum.Wall And Surfaces(CurrentSurfaceCount).IsGable And Not Surfaces(CurrentSurfaceCount).RoofNoEave Then
                    RenderObject_AddEaveSurfaceForGable(CurrentSurfaceCount)
                End If
            Next

            ' Areas are recalculated last, after every raise and addition, for roofs, gable walls
            ' and eaves without RoofNoEave.
            For CurrentSurfaceCount = 0 To NumSurfaces - 1
                With Surfaces(CurrentSurfaceCount)
                    If (.SurfaceType = Surface.SurfaceTypeEnum.Roof Or (.SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso .IsGable) Or .SurfaceType = Surface.SurfaceTypeEnum.Eave) AndAlso Not .RoofNoEave Then
                        UpdateSurfaceArea(Surfaces(CurrentSurfaceCount))
                    End If
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Try to find the ordered path from one Edge to another. This path will be used to create the polygon of the roof surface
    ''' </summary>
    Private Function RenderObject_RoofTryToCreateSurfaceFromEdges(ByRef Edges() As EdgeType, ByRef RoofPoly As Surface, ByRef StartVertex As Int16, ByRef EndVertex As Int16, ByRef SurfaceVertices(,) As Int16, ByRef VertexHasRoofSurfaceX() As Boolean, ByRef VertexHasRoofSurfaceY() As Boolean, ByRef RoofSurfacesHaveNoEaves As Boolean) As Boolean
        RenderObject_RoofTryToCreateSurfaceFromEdges = False
        Dim StartEdge, EndEdge As Integer
        Dim StartEdgeVertexHasEndV, StartEdgeVertexHasStartV, EndEdgeVertexHasEndV, EndEdgeVertexHasStartV As Int16
        Dim EdgeCount As Integer 'just a counter
        Dim ReturnEdgesPath(0) As Int16 'declare an array to allow the ReDim accordingly
        Dim RoofPolyVertexPoints() As Tessellation.Vertex 'roofpoly.Vertices
        Dim VertexCount As Integer 'counter for roofpolyvertexpoints
        Dim SurfaceAzimuth As Surface.WallAz
        Dim PathFound As Boolean
        Dim EPolyVert As Int16
        Dim belowSpaceNum As Integer

        StartEdge = -1
        For EdgeCount = 0 To UBound(Edges)
            If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeCount)(0)), RoofPoly.Vertices(StartVertex), False) Then
                StartEdge = EdgeCount
                StartEdgeVertexHasEndV = 0
                StartEdgeVertexHasStartV = 1
                Exit For
            ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeCount)(1)), RoofPoly.Vertices(StartVertex), False) Then
                StartEdge = EdgeCount
                StartEdgeVertexHasEndV = 1
                StartEdgeVertexHasStartV = 0
                Exit For
            End If
        Next

        ' The end edge may be the start edge only when the end vertex sits on its other endpoint;
        ' the same endpoint is never used for both corners.
        EndEdge = -1
        For EdgeCount = 0 To UBound(Edges)
            If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeCount)(0)), RoofPoly.Vertices(EndVertex), False) AndAlso (EdgeCount <> StartEdge OrElse StartEdgeVertexHasEndV <> 0) Then
                EndEdge = EdgeCount
                EndEdgeVertexHasEndV = 0
                EndEdgeVertexHasStartV = 1
                Exit For
            ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeCount)(1)), RoofPoly.Vertices(EndVertex), False) AndAlso (EdgeCount <> StartEdge OrElse StartEdgeVertexHasEndV <> 1) Then
                EndEdge = EdgeCount
                EndEdgeVertexHasEndV = 1
                EndEdgeVertexHasStartV = 0
                Exit For
            End If
        Next


        ' If either corner has no touching edge, nothing is added and the function returns False.
        If StartEdge <> -1 AndAlso EndEdge <> -1 Then 'then obviously there is an appropriate Edge SO then call a find path function AND IF Edge edges CAN'T FIND A PATH TO FIT THEN EXIT THIS CODE!!!

            ' The azimuth comes from the direction the start edge runs away from its corner. For
            ' corners sharing x, toward smaller x gives AzRight and toward larger x gives AzLeft.
            ' When x is equal, larger y gives AzLeft and smaller y gives AzRight.
            If RoofPoly.Vertices(StartVertex).x = RoofPoly.Vertices(EndVertex).x Then ' start vertex and end vertex have the same x-coordinate, then the edge path goes along a y-parallel edge
                If Edges(StartEdge)(StartEdgeVertexHasStartV).X < Edges(StartEdge)(StartEdgeVertexHasEndV).X Then
                    SurfaceAzimuth = Surface.WallAz.AzRight
                ElseIf Edges(StartEdge)(StartEdgeVertexHasStartV).X > Edges(StartEdge)(StartEdgeVertexHasEndV).X Then
                    SurfaceAzimuth = Surface.WallAz.AzLeft
                ElseIf Edges(StartEdge)(StartEdgeVertexHasStartV).Y > Edges(StartEdge)(StartEdgeVertexHasEndV).Y Then
                    SurfaceAzimuth = Surface.WallAz.AzLeft
                ElseIf Edges(StartEdge)(StartEdgeVertexHasStartV).Y < Edges(StartEdge)(StartEdgeVertexHasEndV).Y Then
                    SurfaceAzimuth = Surface.WallAz.AzRight
                End If

            Else
                ' For corners not sharing x, toward smaller y gives AzFront and toward larger y
                ' gives AzBack. When y is equal, larger x gives AzFront and smaller x gives
                ' AzBack.
                If Edges(StartEdge)(StartEdgeVertexHasStartV).Y < Edges(StartEdge)(StartEdgeVertexHasEndV).Y Then
                    SurfaceAzimuth = Surface.WallAz.AzFront
                ElseIf Edges(StartEdge)(StartEdgeVertexHasStartV).Y > Edges(StartEdge)(StartEdgeVertexHasEndV).Y Then
                    SurfaceAzimuth = Surface.WallAz.AzBack
                ElseIf Edges(StartEdge)(StartEdgeVertexHasStartV).X > Edges(StartEdge)(StartEdgeVertexHasEndV).X Then
                    SurfaceAzimuth = Surface.WallAz.AzFront
                ElseIf Edges(StartEdge)(StartEdgeVertexHasStartV).X < Edges(StartEdge)(StartEdgeVertexHasEndV).X Then
                    SurfaceAzimuth = Surface.WallAz.AzBack
                End If

            End If
            ' When the far ends of the two corner edges meet, the surface is a triangle and the
            ' path is just those two edges.
            If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(StartEdge)(StartEdgeVertexHasStartV)), DrawingRendering.RoofPointToVertex(Edges(EndEdge)(EndEdgeVertexHasStartV)), False) Then
                PathFound = True
                ReDim ReturnEdgesPath(2)
                ReturnEdgesPath(1) = StartEdge
                ReturnEdgesPath(2) = EndEdge
            Else
                PathFound = GetPathEdgesForRoof(Edges, StartEdge, StartEdgeVertexHasStartV, EndEdge, EndEdgeVertexHasStartV, RoofPoly.Vertices, ReturnEdgesPath)
            End If

            If PathFound Then
                ' Vertex order is the start corner, then the end corner, then the far end of each
                ' path edge walking back from the end edge, finishing at the far end of the start
                ' edge. A path of n edges gives n+1 vertices. A triangle's third vertex is written
                ' by the loop and again by the last assignment, with the same point.
                ReDim RoofPolyVertexPoints(UBound(ReturnEdgesPath)) 'initialize this array to the number of vertices
                RoofPolyVertexPoints(0) = DrawingRendering.RoofPointToVertex(Edges(StartEdge)(StartEdgeVertexHasEndV))
                ' Only the two corners take their z from the roof polygon; the other vertices keep
                ' the z that RoofPointToVertex gives.
                RoofPolyVertexPoints(0).z = RoofPoly.Vertices(StartVertex).z
                RoofPolyVertexPoints(1) = DrawingRendering.RoofPointToVertex(Edges(EndEdge)(EndEdgeVertexHasEndV))
                RoofPolyVertexPoints(1).z = RoofPoly.Vertices(EndVertex).z
                VertexCount = 1
                For EdgeCount = UBound(ReturnEdgesPath) To 2 Step -1 'this ReturnEdgesPath array begins at 1 so only go to 2 and not zero
                    VertexCount += 1
                    'use the return path to create the other vertex locations
                    If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(ReturnEdgesPath(EdgeCount))(0)), RoofPolyVertexPoints(VertexCount - 1), False) Then 'start vertex of Edge
                        EPolyVert = 1
                    ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(ReturnEdgesPath(EdgeCount))(1)), RoofPolyVertexPoints(VertexCount - 1), False) Then 'end vertex of Edge
                        EPolyVert = 0
                    End If
                    RoofPolyVertexPoints(VertexCount) = DrawingRendering.RoofPointToVertex(Edges(ReturnEdgesPath(EdgeCount))(EPolyVert))
                Next
                RoofPolyVertexPoints(UBound(ReturnEdgesPath)) = DrawingRendering.RoofPointToVertex(Edges(StartEdge)(StartEdgeVertexHasStartV))
                belowSpaceNum = RoofPoly.SpaceAbove

                ' For a multi-space above, the space is looked up from the roof polygon's first
                ' horizontal grid cell.
                If spaces(belowSpaceNum).IsMultiSpace Then
                    belowSpaceNum = GetMultiSpaceBelow(RoofPoly.SurfaceLevel, RoofPoly.HorizGridCells(0).X, RoofPoly.HorizGridCells(0).y)
                End If

                RenderObject_AddRoofSurface(RoofPolyVertexPoints, RoofPoly.SurfaceLevel, belowSpaceNum, SurfaceAzimuth, stories(RoofPoly.SurfaceLevel).RoofPitch.Value, RoofSurfacesHaveNoEaves)


                ' ReDim Preserve can only grow the last dimension, so each recorded pair is a
                ' column: row 1 holds the start vertex, row 2 the end vertex, and row 0 is unused.
                ReDim Preserve SurfaceVertices(2, UBound(SurfaceVertices, 2) + 1)
                SurfaceVertices(1, UBound(SurfaceVertices, 2)) = StartVertex
                SurfaceVertices(2, UBound(SurfaceVertices, 2)) = EndVertex
                ' Marks each corner as already having a surface along a y-parallel edge (Y) or an
                ' x-parallel edge (X); a pair sharing neither coordinate marks nothing.
                If RoofPoly.Vertices(StartVertex).x = RoofPoly.Vertices(EndVertex).x Then
                    VertexHasRoofSurfaceY(StartVertex) = True
                    VertexHasRoofSurfaceY(EndVertex) = True
                ElseIf RoofPoly.Vertices(StartVertex).y = RoofPoly.Vertices(EndVertex).y Then
                    VertexHasRoofSurfaceX(StartVertex) = True
                    VertexHasRoofSurfaceX(EndVertex) = True
                End If
                RenderObject_RoofTryToCreateSurfaceFromEdges = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True if a surface was already added for the two vertices
    ''' </summary>
    Private Function SurfaceAlreadyAdded(ByRef Vertex1 As Int16, ByRef Vertex2 As Int16, ByRef SurfaceVertices(,) As Int16) As Boolean
        SurfaceAlreadyAdded = False
        Dim SurVerCounter As Integer
        ' The order of the two vertices does not matter.
        For SurVerCounter = 0 To UBound(SurfaceVertices, 2)
            If (SurfaceVertices(1, SurVerCounter) = Vertex1 AndAlso SurfaceVertices(2, SurVerCounter) = Vertex2) OrElse (SurfaceVertices(1, SurVerCounter) = Vertex2 AndAlso SurfaceVertices(2, SurVerCounter) = Vertex1) Then
                Return True
            End If
        Next
    End Function


    ''' <summary>
    ''' Returns a list with the order of Edges to get from the start to end edge. This path is the list of edges to go around for the proper path of the roof surface
    ''' </summary>
    Private Function GetPathEdgesForRoof(ByRef Edges() As EdgeType, ByRef StartEdge As Integer, ByVal StartEdgeVertexOther As Integer, ByRef EndEdge As Integer, ByVal EndEdgeVertexOther As Integer, ByRef RoofPolyVertices() As Tessellation.Vertex, ByRef ReturnEdgesPath() As Int16) As Boolean 'Get the series of Edges that surround a roof surface (including outer edge and inner stair edges)

        GetPathEdgesForRoof = False


        Dim EdgeCount As Integer 'just a counter
        Dim EdgesAvail(0) As Int16 'a dynamic array of edges from which the ReturnEdgesPath is created
        Dim EdgeNum1 As Int16
        Dim EdgeVertexHasV1 As Int16
        Dim EdgesAvailCount, IDX As Integer 'counters
        Dim EdgeAdvance As Boolean
        Dim EdgeAlreadyAdded As Boolean
        Dim PathEdgeCount As Int16
        Dim PESPoint() As Int16
        Dim ConcernedVertexHasV1() As Int16
        Dim PathFound As Boolean

        'first get edges avail initially to meet the end Edge
        For EdgeCount = 0 To UBound(Edges)
            'first, only use Edge that is not used by the staring or ending Edge and start only at a corner edge
            If RoofPolyVertexFromEdgeNum(RoofPolyVertices, Edges(EdgeCount)) = -1 Then
                ReDim Preserve EdgesAvail(UBound(EdgesAvail) + 1)
                EdgesAvail(UBound(EdgesAvail)) = EdgeCount
            End If
        Next

        ' Sized for the start edge, every candidate and the end edge; it is trimmed to the real
        ' length once a path is found.
        ReDim ReturnEdgesPath(UBound(EdgesAvail) + 2)
        ReturnEdgesPath(1) = StartEdge 'first initial value

        'second, get edges avail and and path from the start to End Edge
        PathEdgeCount = 1
        ReDim ConcernedVertexHasV1(UBound(EdgesAvail))
        ConcernedVertexHasV1(1) = StartEdgeVertexOther
        ReDim PESPoint(UBound(EdgesAvail))

        'THE FOLLOWING LOOPS ARE JUST A RECREATION OF THE SEMI RECURSIVE LOOP THAT'S IT'S CONCEPT IS THAT THAT LOOP HAS NO SET END AND THE CODE JUST KEEPS ATTEMPTING TO FIND A PATH TO THE END EDGE WITH THOSE EDGES AVAILABLE IN THE ARRAY OF EDGES. THE EDGES THAT ARE MOVED ALONG ARE KEPT TRACK OF VIA A (PES() ARRAY). BECAUSE OF THE FIRST EDGE THAT IS MOVED ALONG MAY HAVE TWO OPTIONS, THE FIRST EDGE THAT MEETS THIS ESSENTIAL GOOD REQUIREMENT IS SELECTED. IF/WHEN AN APPROACH IS TAKEN TO SEE IF IT CAN FIND A PATH AND IT CAN FIND NO MORE EDGES TO ADVANCE IN THE LOOP, IT ZEROS OUT THE LAST (PES()) AND MOVES BACK ONE STEP AND TREID TO ADVANCE IN THAT LOOP AGAIN WHERE THE UNWANTED ENDLESS RECURSIVE LOOP IF IT CAST NO EDGES THAT THE FIRST PES CAN GO TO, IT TRIES TO ADVANCE IT FORWARD AND IT CAN'T SO BACK IT GOES ONE IN THE RECURSIVE LOOP UNTILL THE NEXT LOOP CAUSES PES = 0 THEN THE END.
        Do Until PathFound 'for simulating a recursive loop
            EdgeAdvance = False
            For EdgesAvailCount = PESPoint(PathEdgeCount) + 1 To UBound(EdgesAvail) 'cycle though all available edges to test if the path is un nessary edges
                EdgeAdvance = False 'initialize
                EdgeNum1 = EdgesAvail(EdgesAvailCount) 'just test each one of the EdgesAvail for each ReturnEdgesPath eventually get initial values
                PESPoint(PathEdgeCount) = EdgesAvailCount
                'first, make sure this Edge it not already used in this path
                EdgeAlreadyAdded = False
                For IDX = 1 To PathEdgeCount
                    If EdgeNum1 = ReturnEdgesPath(IDX) Then
                        EdgeAlreadyAdded = True
                        Exit For
                    End If
                Next

                If Not EdgeAlreadyAdded Then
                    'next, does either end of this Edge contain the present required vertex point
                    If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeNum1)(0)), DrawingRendering.RoofPointToVertex(Edges(ReturnEdgesPath(PathEdgeCount))(ConcernedVertexHasV1(PathEdgeCount))), False) Then
                        EdgeVertexHasV1 = 1
                        EdgeAdvance = True
                    ElseIf MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeNum1)(1)), DrawingRendering.RoofPointToVertex(Edges(ReturnEdgesPath(PathEdgeCount))(ConcernedVertexHasV1(PathEdgeCount))), False) Then
                        EdgeVertexHasV1 = 0
                        EdgeAdvance = True
                    End If

                    'after all possibilities, check if this Edge contains the required vertex point and if so add Edge and stop checking the EdgesAvail list to get to the vertex
                    If EdgeAdvance Then
                        PathEdgeCount = PathEdgeCount + 1 'increment this counter to make the ReturnEdgesPath Array larger by one after this If/Then condition
                        If PathEdgeCount <= UBound(EdgesAvail) Then
                            ConcernedVertexHasV1(PathEdgeCount) = EdgeVertexHasV1 'the new node (so put it on the end of this Path)
                        End If
                        ReturnEdgesPath(PathEdgeCount) = EdgeNum1
                        'check if this new Edge has both vertex points found of the required two end points of the path
                        If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(Edges(EdgeNum1)(EdgeVertexHasV1)), DrawingRendering.RoofPointToVertex(Edges(EndEdge)(EndEdgeVertexOther)), False) Then 'PATH IS FOUND!!!!!!
                            'if so , add the final end edge and exit all these loops with a success (the final required edge one point is already added which is the required edge point that has begun this Path of edge = corner edge = roof polygon corner vertex)
                            PathEdgeCount = PathEdgeCount + 1
                            ReDim Preserve ReturnEdgesPath(PathEdgeCount)
                            ReturnEdgesPath(PathEdgeCount) = EndEdge
                            GetPathEdgesForRoof = True
                            GoTo LoopEnds
                        End If
                        Exit For 'because PathEdgeCount has changed  
                    End If
                End If
            Next

            'decrement by the path by one edge in the loop functionally obviousing back up one node in the recursive loop
            If PathEdgeCount > UBound(EdgesAvail) Then
                PathEdgeCount = PathEdgeCount - 1
            ElseIf Not EdgeAdvance Then
                ' Nothing at this depth connected, so its resume point is cleared and the next
                ' visit tries every candidate again; then back up.
                PESPoint(PathEdgeCount) = 0 'zero all remaining points in this PES() array
                PathEdgeCount = PathEdgeCount - 1
            End If

            'if PES zeros out then we can't find a path and this will end the recursive loop with GetPathEdgesForRoof still = false
            If PathEdgeCount = 0 Then
                PathFound = True
                Exit Do
            End If
        Loop

LoopEnds:

    End Function
    ''' <summary>
    ''' Returns the Roof Polygon Vertex that belongs to the Edge
    ''' </summary>
    Private Function RoofPolyVertexFromEdgeNum(ByRef RoofPolyVertices() As Tessellation.Vertex, ByRef Edge As EdgeType) As Int16
        Dim EdgeCount As Int16
        RoofPolyVertexFromEdgeNum = -1
        ' Returns the first polygon vertex matching either endpoint, or -1 when the edge touches
        ' none.
        For EdgeCount = 0 To UBound(RoofPolyVertices)
            If MathRoutines.MATH_PointsEqual(RoofPolyVertices(EdgeCount), DrawingRendering.RoofPointToVertex(Edge(0)), False) OrElse MathRoutines.MATH_PointsEqual(RoofPolyVertices(EdgeCount), DrawingRendering.RoofPointToVertex(Edge(1)), False) Then
                Return EdgeCount
            End If
        Next
    End Function


#Region "Miscellaneous"

    ''' <summary>
    ''' Clears only the window settings; EavesDepth and the neighbour offsets keep their values.
    ''' </summary>
    Public Sub ResetRenderingOptions()

        WindowAreaSqftBack = 0
        WindowAreaSqftFront = 0
        WindowAreaSqftLeft = 0
        WindowAreaSqftRight = 0
        WindowAreaFractionOfWallArea = 0
        WindowAreaFractionOfTotalBack = 0
        WindowAreaFractionOfTotalFront = 0
        WindowAreaFractionOfTotalLeft = 0
        WindowAreaFractionOfTotalRight = 0
        WindowAreaWallRatioFront = 0
        WindowAreaWallRatioBack = 0
        WindowAreaWallRatioLeft = 0
        WindowAreaWallRatioRight = 0
    End Sub

#End Region

End Class
