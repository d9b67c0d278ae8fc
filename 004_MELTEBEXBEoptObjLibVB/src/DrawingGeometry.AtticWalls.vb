' Roof and attic-wall geometry for the drawing: it finds which space lies under a roof or beside a
' wall, reorders vertex loops, and trims, removes or adds wall surfaces where they meet the roof.
' RenderObject_RoofCutOffAtticWalls is the main path. It intersects each surface with the roof and
' replaces its vertices. It can clip the wall at a level top with
' RenderObject_WallCutOffAtLevelHeight and add fill walls through
' RenderObject_RoofAddExteriorWallAsNeeded. It then reverses facing where needed, recomputes the
' area and drops empty walls. All routines read and edit the shared Surfaces, NumSurfaces and
' spaces collections in place, even while looping over them.
Imports OpenTK
Imports MELTEBEX.BEopt.BEoptCommon
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports MELTEBEX.BEopt.BEoptCommon.MathRoutines
Imports System.Runtime.CompilerServices

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

    ''' <summary>
    ''' Only the plan x and y of TestPoint are used; z is ignored. The point is mapped to grid cell
    ''' indices, and the result is either the value from GetMultiSpaceBelow for that cell or the
    ''' Outside enum value widened to UInt16.
    ''' </summary>
    Private Function RenderObject_GetSpaceNum(ByVal LevelNum As Integer, ByRef TestPoint As Tessellation.Vertex) As UInt16
        Dim iX As Integer
        Dim iY As Integer

        iX = GetXgridCellNumFromPosFeet(TestPoint.x)
        iY = GetYgridCellNumFromPosFeet(TestPoint.y)

        ' Cells with no FloorSpace surface on this level are outside.
        If SurfaceNumForFloorWithCell(Surface.SurfaceTypeEnum.FloorSpace, LevelNum, iX, iY) <> -1 Then
            Return GetMultiSpaceBelow(LevelNum, iX, iY)
        Else
            Return Space.SpaceTypeEnum.Outside
        End If
    End Function

    ''' <summary>
    ''' Finds the space under a roof polygon by first choosing a plan point just inside the polygon,
    ''' then looking it up on LevelNum through RenderObject_GetSpaceNum.
    ''' </summary>
    Private Function RenderObject_RoofGetBelowSpaceNum(ByRef Vertices() As Tessellation.Vertex, ByRef LevelNum As Int16) As UInt16
        Dim Pt As Tessellation.Vertex
        Pt = RenderObject_RoofGetXYpointInSurface(Vertices)
        Return RenderObject_GetSpaceNum(LevelNum, Pt)
    End Function

    ''' <summary>
    ''' Returns the plan midpoint of the first edge that is not zero-length, nudged 0.5 across the
    ''' wall according to its azimuth. For a gable wall, only edges with both ends at the lowest z
    ''' (rounded to 3 decimals) qualify. For example, a front wall edge (0,0)-(10,0) gives (5,-0.5),
    ''' or (5,0.5) when GetPointOutside is set. Any other azimuth gets no nudge, and z is left
    ''' unset.
    ''' </summary>
    Private Function RenderObject_WallGetXYpointInSurface(ByRef Vertices() As Tessellation.Vertex, ByRef WallAzimuth As Surface.WallAz, ByRef GetPointOutside As Boolean, ByRef IsGableWall As Boolean) As Tessellation.Vertex
        Dim i As Integer
        Dim j As Integer
        Dim Pt As Tessellation.Vertex
        Dim Offset As Single
        Dim LowestZcoord As Double

        ' The sign of this half-unit offset selects which side of the wall the point lands on;
        ' GetPointOutside flips it.
        Offset = 0.5

        If GetPointOutside = True Then
            Offset = -Offset
        End If

        If IsGableWall = True Then
            LowestZcoord = GetSurfaceLowestZcoord(Vertices)
        End If

        For i = 0 To UBound(Vertices)
            ' The index wraps to 0 after the last vertex, so the closing edge is also tested.
            j = (i + 1) Mod (UBound(Vertices) + 1)

            If IsGableWall = True Then
                If Not (IsGableWall And Math.Round(Vertices(i).z, 3) = Math.Round(LowestZcoord, 3) And Math.Round(Vertices(j).z, 3) = Math.Round(LowestZcoord, 3)) Then
                    Continue For
                End If
            End If

            If MathRoutines.MATH_PointsEqual(Vertices(i), Vertices(j), False) = False Then
                Pt.x = (Vertices(i).x + Vertices(j).x) / 2
                Pt.y = (Vertices(i).y + Vertices(j).y) / 2
                Exit For
            End If
        Next

        Select Case WallAzimuth
            Case Surface.WallAz.AzFront
                Pt.y -= Offset
            Case Surface.WallAz.AzBack
                Pt.y += Offset
            Case Surface.WallAz.AzLeft
                Pt.x += Offset
            Case Surface.WallAz.AzRight
                Pt.x -= Offset
        End Select

        Return Pt
    End Function

    ''' <summary>
    ''' Tries each edge that is exactly vertical or horizontal in plan, with no rounding. It moves
    ''' that edge's midpoint 0.1 to one side and then the other, and returns the first point that
    ''' MATH_PointIsInsidePolygon2D accepts. For example, edge (0,0)-(10,0) tries (5,0.1) and then
    ''' (5,-0.1). Sloped edges are skipped, so a polygon with no axis-aligned edge falls through to
    ''' the final return.
    ''' </summary>
    Private Function RenderObject_RoofGetXYpointInSurface(ByRef Vertices() As Tessellation.Vertex) As Tessellation.Vertex
        Dim Pt As Tessellation.Vertex
        Dim i As Integer
        Dim j As Integer
        Dim Offset As Single
        Dim FoundLine As Boolean
        Dim edgeAlongX As Boolean
        Dim TempPt As Tessellation.Vertex
        Dim SignChange As Int16

        For i = 0 To UBound(Vertices)
            j = (i + 1) Mod (UBound(Vertices) + 1)

            FoundLine = True
            ' When both x and y are equal (a zero-length edge), this first branch wins and the
            ' edge is treated as running along y.
            If Vertices(i).x = Vertices(j).x Then
                edgeAlongX = False
            ElseIf Vertices(i).y = Vertices(j).y Then
                edgeAlongX = True
            Else
                FoundLine = False
            End If

            If FoundLine = True Then
                For SignChange = 1 To 2
                    TempPt.x = (Vertices(i).x + Vertices(j).x) / 2
                    TempPt.y = (Vertices(i).y + Vertices(j).y) / 2

                    If SignChange = 1 Then
                        Offset = 0.1
                    Else
                        Offset = -0.1
                    End If

                    If edgeAlongX = True Then
                        TempPt.y += Offset
                    Else
                        TempPt.x += Offset
                    End If

                    If MathRoutines.MATH_PointIsInsidePolygon2D(Vertices, TempPt) = True Then
                        Pt = TempPt
                        Return Pt
                    End If

                Next

            End If
        Next

        Return Pt
    End Function

    ''' <summary>
    ''' Rotates the vertex loop so it starts at a vertex whose next vertex has the same rounded z,
    ''' found during a scan for the lowest z. For example, z = [8,0,0,8] sets StartIndex to 1 and
    ''' gives [v1,v2,v3,v0]. Order and winding are kept; only the starting vertex changes.
    ''' </summary>
    Private Function SetVertexOrderForRoof(ByRef Vertices() As Tessellation.Vertex) As Tessellation.Vertex()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim TempVertices() As Tessellation.Vertex
        Dim Ans() As Tessellation.Vertex
        Dim LowZ As Double
        Dim StartIndex As Integer

        ReDim TempVertices(UBound(Vertices))

        ' Starting sentinel for the running lowest z; the <= test lets later vertices at the same
        ' height replace earlier ones.
        LowZ = 10000
        For i = 0 To UBound(Vertices)
            If Math.Round(Vertices(i).z, 3) <= Math.Round(LowZ, 3) Then
                LowZ = Vertices(i).z
                k = (i + 1) Mod (UBound(Vertices) + 1)
                ' StartIndex moves only when the next vertex is level with this one; otherwise it
                ' keeps its earlier value, which starts at 0.
                If Math.Round(Vertices(i).z, 3) = Math.Round(Vertices(k).z, 3) Then
                    StartIndex = i
                End If
            End If
        Next

        j = StartIndex
        For i = 0 To UBound(Vertices)
            TempVertices(i) = Vertices(j)
            j = (j + 1) Mod (UBound(Vertices) + 1)
        Next

        ReDim Ans(TempVertices.Length - 1)
        Array.Copy(TempVertices, Ans, TempVertices.Length)

        Return Ans
    End Function

    ''' <summary>
    ''' Builds a vertex loop by walking the edges named in EdgesPath from index 1 onward, adding
    ''' each edge's far end. Slot 0 holds StartVertex, so EdgesPath(0) never selects an edge. With
    ''' five path entries the result has five vertices, or four when the last one returns to the
    ''' start.
    ''' </summary>
    Private Function RenderObject_SurfaceSplitGetShortPath(ByRef StartVertex As Tessellation.Vertex, ByRef Edges() As EdgeType, ByRef EdgesPath() As Short) As Tessellation.Vertex()
        Dim j As Integer
        Dim TempVertices() As Tessellation.Vertex
        Dim Ans() As Tessellation.Vertex
        Dim TestPt As Tessellation.Vertex

        ReDim TempVertices(UBound(EdgesPath))
        TempVertices(0) = StartVertex

        For j = 1 To UBound(EdgesPath)
            TestPt = DrawingRendering.RoofPointToVertex(Edges(EdgesPath(j))(0))
            ' If the edge's first point matches the previous vertex, its second point is the new
            ' one; otherwise its first point is used.
            If MathRoutines.MATH_PointsEqual(TestPt, TempVertices(j - 1), False) Then
                TempVertices(j) = DrawingRendering.RoofPointToVertex(Edges(EdgesPath(j))(1))
            Else
                TempVertices(j) = DrawingRendering.RoofPointToVertex(Edges(EdgesPath(j))(0))
            End If
        Next
        ' A walk that closes back on the start repeats the first vertex, so the duplicate last
        ' vertex is trimmed.
        If MathRoutines.MATH_PointsEqual(TempVertices(0), TempVertices(UBound(TempVertices)), True) Then
            ReDim Preserve TempVertices(UBound(TempVertices) - 1)
        End If

        ReDim Ans(TempVertices.Length - 1)
        Array.Copy(TempVertices, Ans, TempVertices.Length)

        Return Ans
    End Function

    ''' <summary>
    ''' Returns a two-element index pair: {i, j} for the first edge that the point lies between, {i,
    ''' i} when it equals vertex i, or {-1, -1} if neither is found. At each vertex the between test
    ''' runs before the equality test. A point on the closing edge gives {last, 0}.
    ''' </summary>
    Private Function GetEndPointsOfLineVertexIsOn(ByRef RoofVertices() As Tessellation.Vertex, ByRef TargetPoint As Tessellation.Vertex) As Short()
        Dim i As Integer
        Dim j As Integer

        Dim TempOutput(1) As Short
        TempOutput(0) = -1
        TempOutput(1) = -1

        For i = 0 To UBound(RoofVertices) 'Find a vertex equal to this
            j = (i + 1) Mod (UBound(RoofVertices) + 1)

            If MathRoutines.MATH_PointBetween(TargetPoint, RoofVertices(i), RoofVertices(j)) Then
                TempOutput(0) = i
                TempOutput(1) = j
                Exit For
            ElseIf MathRoutines.MATH_PointsEqual(TargetPoint, RoofVertices(i), True) Then
                TempOutput(0) = i
                TempOutput(1) = i
                Exit For
            End If
        Next i

        Dim Ans(TempOutput.Length - 1) As Short
        Array.Copy(TempOutput, Ans, TempOutput.Length)
        Return Ans

    End Function

    ''' <summary>
    ''' For each FloorForRoof surface, removes the walls on its level that run along the roof's
    ''' outer polygon. A wall qualifies only if its interior is under the roof or flagged cathedral,
    ''' its exterior is Outside, and it is not a gable. Only the wall's first two vertices are
    ''' tested against the outline.
    ''' </summary>
    Private Sub RenderObject_RoofRemovePerimeterAtticWalls()
        Dim i As Integer
        Dim j As Integer
        Dim Edge As New EdgeType
        Dim RoofSurface As Surface

        For i = 0 To Me.NumSurfaces - 1
            ' A VB For loop fixes its end value when it starts, so this check stops the loop once
            ' removals have cut NumSurfaces below i.
            If i > Me.NumSurfaces - 1 Then
                Exit For
            End If
            If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorForRoof Then
                RoofSurface = Surfaces(i)
                For j = 0 To Me.NumSurfaces - 1
                    If j > Me.NumSurfaces - 1 Then
                        Exit For
                    End If
                    If Surfaces(j).SurfaceLevel = RoofSurface.SurfaceLevel AndAlso Surfaces(j).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                        If spaces(Surfaces(j).SpaceInterior).IsUnderRoof OrElse Surfaces(j).TempWallCathedralInterior OrElse Surfaces(j).TempWallCathedralExterior Then
                            'The surface shares the space, so it's within the roof and needs to be processed
                            If spaces(Surfaces(j).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside AndAlso Not Surfaces(j).IsGable Then
                                'Not gable and space outside-> perimeter attic wall
                                Edge(0) = DrawingRendering.VertexToRoofPoint(Surfaces(j).Vertices(0))
                                Edge(1) = DrawingRendering.VertexToRoofPoint(Surfaces(j).Vertices(1))
                                ' Both the roof polygon and the candidate edge are compared as
                                ' roof points, converted with VertexToRoofPoint.
                                If EdgeIsOnOutterPolygon(Edge, RoofSurface) Then
                                    'It's a perimeter wall (has edges on roof polygon), so cut off and
                                    'remove from list
                                    If j < i Then
                                        ' Lowering i when the removed wall came before the roof
                                        ' surface keeps i on the same roof surface for the rest of
                                        ' the scan.
                                        i -= 1
                                    End If
                                    RemoveSurface(j)
                                End If
                            End If
                        End If
                    End If
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Collects the roof's wall edges by calling RenderObject_RoofIntersectWithWalls with the roof
    ''' number and wall number -1, then returns a copy of the cleaned edge list. The single seeded
    ''' element gives the ByRef call an array to grow, and the wall points it returns are discarded.
    ''' </summary>
    Private Function RenderObject_RoofGetEdgesFromSpaceBelow(ByRef RoofNum As Integer) As WallEdgeType()
        Dim Edges() As WallEdgeType
        Dim NewWallPoints() As Tessellation.Vertex
        Dim TempArr() As WallEdgeType

        ReDim TempArr(0)
        TempArr(0) = New WallEdgeType
        ReDim NewWallPoints(0)
        RenderObject_RoofIntersectWithWalls(RoofNum, -1, NewWallPoints, TempArr)

        'Flatten edges
        RenderObject_RoofCleanUpWallEdges(TempArr, RoofNum)

        ReDim Edges(TempArr.Length - 1)
        DrawingRendering.WallEdgeTypeArrayCopy(TempArr, Edges)

        Return Edges
    End Function

    ''' <summary>
    ''' Intersects every surface with the roof (roof number -1) and reshapes each wall that yields a
    ''' real intersection. The end of the For loop is fixed when it starts, so walls appended during
    ''' the loop are not visited, and the bounds check stops it after removals. The steps run in
    ''' order: replace vertices, optionally clip at a level top, add fill walls, clean up, flip
    ''' facing, recompute area, remove if empty.
    ''' </summary>
    Private Sub RenderObject_RoofCutOffAtticWalls()
        Dim SurfaceNum As Integer
        Dim WallPoints() As Tessellation.Vertex
        Dim TempArr() As WallEdgeType
        Dim DidIntersect As Boolean
        Dim LevelTop, LevelBottom As Single

        For SurfaceNum = 0 To NumSurfaces - 1
            If SurfaceNum > NumSurfaces - 1 Then
                Exit For
            End If

            'Intersect Interior with roof
            ReDim WallPoints(0)
            ReDim TempArr(0)
            TempArr(0) = New WallEdgeType
            DidIntersect = RenderObject_RoofIntersectWithWalls(-1, SurfaceNum, WallPoints, TempArr)

            ' A UBound above 1 means at least three points, the fewest that can form a polygon.
            If UBound(WallPoints) > 1 Then
                If DidIntersect = True Then

                    With Surfaces(SurfaceNum)
                        ' NumVertices and the vertex array are replaced together, so both describe
                        ' the intersected outline.
                        .NumVertices = UBound(WallPoints) + 1
                        .Vertices = New Tessellation.Vertex(WallPoints.Length - 1) {}
                        Array.Copy(WallPoints, .Vertices, WallPoints.Length)
                    End With

                    ' Clipping happens when the interior is neither under the roof nor
                    ' cathedral-flagged. It also happens when the exterior is none of these: under
                    ' the roof, cathedral-exterior, floor-only-exterior, or a multifamily space.
                    If (spaces(Surfaces(SurfaceNum).SpaceInterior).IsUnderRoof = False AndAlso Surfaces(SurfaceNum).TempWallCathedralInterior = False) OrElse (spaces(Surfaces(SurfaceNum).SpaceExterior).IsUnderRoof = False AndAlso Not Surfaces(SurfaceNum).TempWallCathedralExterior AndAlso Not Surfaces(SurfaceNum).TempWallFloorOnlyExterior AndAlso Not spaces(Surfaces(SurfaceNum).SpaceExterior).IsMFSpace) Then
                        'Cut off of roof level if exterior space is not under roof
                        GetLevelTopBottom(Surfaces(SurfaceNum).SpaceExterior, Surfaces(SurfaceNum).SurfaceLevel, LevelTop, LevelBottom, True)

                        ' The level top comes from the exterior space's level. Everything above it
                        ' is dropped, and a new vertex is added wherever an edge crosses it.
                        RenderObject_WallCutOffAtLevelHeight(Surfaces(SurfaceNum), LevelTop)

                    End If

                    If Not spaces(Surfaces(SurfaceNum).SpaceExterior).IsMFSpace Then
                        'This is disabled for MF becasue the walls at the roof are covered with the units. If it's a "true gable"
                        'where there is a gable beneath too, that added wall makes (or can make) the walls proper outer walls, when
                        'the space exterior is Outside.
                        RenderObject_RoofAddExteriorWallAsNeeded(SurfaceNum)
                    End If

                    ' Clean-up runs after the clip and the added walls, and before the area is
                    ' recomputed, so the area reflects the final outline.
                    RenderObject_CleanUpSurface(Surfaces(SurfaceNum))

                    If spaces(Surfaces(SurfaceNum).SpaceInterior).IsUnderRoof = True OrElse Surfaces(SurfaceNum).TempWallCathedralInterior = True Then
                        If spaces(Surfaces(SurfaceNum).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside Then
                            'This wall is not a gable wall, make the exterior like ceiling type (ie whether
                            'roofing is mostly at the top or bottom
                            Surfaces(SurfaceNum).SurfaceAzimuth = ReverseAzimuth(Surfaces(SurfaceNum).SurfaceAzimuth)
                            ' Azimuth and vertex order are reversed together, so the outline faces
                            ' the same way as the flipped azimuth.
                            MathRoutines.MATH_ReversePolygon(Surfaces(SurfaceNum).Vertices)
                        End If
                    End If

                    UpdateSurfaceArea(Surfaces(SurfaceNum))

                    ' A wall that ends with zero area, for example one clipped away completely, is
                    ' removed.
                    If Surfaces(SurfaceNum).SurfaceArea = 0 Then
                        RemoveSurface(SurfaceNum)
                    End If

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clips a wall polygon against the horizontal plane z = LevelHeight and keeps the part at or
    ''' below it. A vertex exactly at the height is kept and adds no crossing point. Crossing points
    ''' are interpolated linearly and rounded to 3 decimals. For example, edge (0,0,8)-(10,0,12)
    ''' clipped at 10 gives t = 2/4 = 0.5 and the point (5,0,10).
    ''' </summary>
    Private Sub RenderObject_WallCutOffAtLevelHeight(ByRef WallSurface As Surface, ByRef LevelHeight As Single)
        Dim TempPoints() As Tessellation.Vertex
        Dim i As Integer
        Dim j As Integer
        Dim VertexNum As Integer

        ReDim TempPoints(0)
        VertexNum = -1

        For i = 0 To WallSurface.NumVertices - 1
            If WallSurface.Vertices(i).z <= LevelHeight Then
                VertexNum = VertexNum + 1
                ReDim Preserve TempPoints(VertexNum)
                TempPoints(VertexNum) = WallSurface.Vertices(i)
            End If

            ' Only the first NumVertices entries are used, even though the array may be longer,
            ' and the index wraps to close the loop.
            j = (i + 1) Mod WallSurface.NumVertices
            If (WallSurface.Vertices(i).z < LevelHeight AndAlso WallSurface.Vertices(j).z > LevelHeight) OrElse (WallSurface.Vertices(i).z > LevelHeight AndAlso WallSurface.Vertices(j).z < LevelHeight) Then
                VertexNum = VertexNum + 1
                ReDim Preserve TempPoints(VertexNum)
                TempPoints(VertexNum).z = LevelHeight
                TempPoints(VertexNum).x = Math.Round(WallSurface.Vertices(i).x + (LevelHeight - WallSurface.Vertices(i).z) / (WallSurface.Vertices(j).z - WallSurface.Vertices(i).z) * (WallSurface.Vertices(j).x - WallSurface.Vertices(i).x), 3)
                TempPoints(VertexNum).y = Math.Round(WallSurface.Vertices(i).y + (LevelHeight - WallSurface.Vertices(i).z) / (WallSurface.Vertices(j).z - WallSurface.Vertices(i).z) * (WallSurface.Vertices(j).y - WallSurface.Vertices(i).y), 3)
            End If
        Next i

        ' The result is written over the start of the existing array (grown first when it is too
        ' short), so NumVertices, not the array length, gives the count. If no vertex is at or
        ' below the height, NumVertices becomes 0.
        If TempPoints.Length > WallSurface.Vertices.Length Then
            ReDim Preserve WallSurface.Vertices(TempPoints.Length - 1)
        End If
        Array.Copy(TempPoints, WallSurface.Vertices, TempPoints.Length)
        WallSurface.NumVertices = VertexNum + 1
    End Sub

    ''' <summary>
    ''' Adds fill walls with an Outside exterior between a wall's clipped outline and the top of its
    ''' exterior space's level. This happens only if the wall's first edge lies on the outer polygon
    ''' of a FloorWhole or FloorForRoof surface on the same level, and one side is not under the
    ''' roof. The interior space of each new wall comes from RenderObject_WallGetInsideSpaceNum.
    ''' </summary>
    Private Sub RenderObject_RoofAddExteriorWallAsNeeded(ByVal WallNum As Integer)
        Dim i As Integer
        Dim NewPoints() As Tessellation.Vertex
        Dim TopZ, BottomZ As Single
        Dim WallSurface As Surface
        Dim LeftVertexNum As Integer
        Dim FillStartIndex As Integer
        Dim RightVertexNum As Integer
        Dim FillEndIndex As Integer
        Dim TempPoint As Tessellation.Vertex
        Dim TopVertices As Short()
        Dim j As Integer
        Dim SpaceNum As Integer

        Dim Edge As EdgeType
        Dim OnRoof As Boolean

        Edge = New EdgeType

        WallSurface = Surfaces(WallNum)

        Edge(0) = DrawingRendering.VertexToRoofPoint(WallSurface.Vertices(0))
        Edge(1) = DrawingRendering.VertexToRoofPoint(WallSurface.Vertices(1))

        OnRoof = False
        For i = 0 To Me.NumSurfaces - 1
            If (Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorWhole OrElse Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorForRoof) AndAlso (WallSurface.SurfaceLevel = Surfaces(i).SurfaceLevel) AndAlso EdgeIsOnOutterPolygon(Edge, Surfaces(i)) Then
                OnRoof = True
                Exit For
            End If
        Next i

        If OnRoof AndAlso (Not (spaces(WallSurface.SpaceExterior).IsUnderRoof Or WallSurface.TempWallCathedralExterior) Or Not (spaces(WallSurface.SpaceInterior).IsUnderRoof Or WallSurface.TempWallCathedralInterior)) Then
            'The exterior space is not under the roof,
            '(ie, it is NOT underroof or cathedral)
            'OR interior space is not under the roof
            'Then need to add the extra wall

            GetLevelTopBottom(WallSurface.SpaceExterior, WallSurface.SurfaceLevel, TopZ, BottomZ, False)
            TempPoint = WallSurface.Vertices(1)
            TempPoint.z = TopZ
            ' Slot 0 of the returned array is a placeholder, so a UBound of 1 or 2 means one or
            ' two crossings of TopZ were found; more than two ends the routine with no walls
            ' added.
            TopVertices = RenderObject_RoofGetOrderedVerticesAlongTop(WallSurface, TopZ, TempPoint)

            If UBound(TopVertices) > 0 Then
                If UBound(TopVertices) > 2 Then
                    Exit Sub
                End If

                ' j is vertex 1, or vertex 2 when vertex 2 duplicates vertex 1, so the fill starts
                ' at a distinct end of the first edge.
                j = 0 + 1
                If MathRoutines.MATH_PointsEqual(WallSurface.Vertices(2), WallSurface.Vertices(1), False) Then
                    j = 2
                End If

                'Do left side first
                ReDim NewPoints(1)
                NewPoints(0) = WallSurface.Vertices(j)
                NewPoints(1) = WallSurface.Vertices(j)
                NewPoints(1).z = TopZ

                FillStartIndex = (j + 1) Mod WallSurface.NumVertices

                ' The left piece runs from vertex j up to TopZ, then back down the wall from the
                ' crossing at TopVertices(1) to the vertex after j. For example, with
                ' TopVertices(1)=3 and j=1 it gives [v1, v1 at TopZ, v3, v2].
                For i = TopVertices(1) To FillStartIndex Step -1
                    ReDim Preserve NewPoints(UBound(NewPoints) + 1)
                    NewPoints(1 + TopVertices(1) - i + 1) = WallSurface.Vertices(i)
                Next i
                SpaceNum = RenderObject_WallGetInsideSpaceNum(NewPoints, WallSurface.SurfaceLevel, WallSurface.SurfaceAzimuth, False)
                RenderObject_AddWallSurfaceNonRect(NewPoints, WallSurface.SurfaceLevel, Space.SpaceTypeEnum.Outside, SpaceNum, WallSurface.SurfaceAzimuth)

                'Then do the right side
                If UBound(TopVertices) = 1 Then
                    RightVertexNum = TopVertices(1)
                Else
                    RightVertexNum = TopVertices(1)
                End If

                LeftVertexNum = 0
                ' The other end is vertex 0, or the last vertex when that one duplicates vertex 0.
                If MathRoutines.MATH_PointsEqual(WallSurface.Vertices(0), WallSurface.Vertices(WallSurface.NumVertices - 1), False) Then
                    LeftVertexNum = WallSurface.NumVertices - 1
                End If

                ReDim NewPoints(1)
                NewPoints(0) = WallSurface.Vertices(LeftVertexNum)
                NewPoints(0).z = TopZ
                NewPoints(1) = WallSurface.Vertices(LeftVertexNum)
                ' The right piece runs from that end at TopZ back down the wall, from the vertex
                ' before it to RightVertexNum.
                FillEndIndex = (LeftVertexNum - 1 + WallSurface.NumVertices) Mod WallSurface.NumVertices
                For i = FillEndIndex To RightVertexNum Step -1
                    ReDim Preserve NewPoints(UBound(NewPoints) + 1)
                    NewPoints(1 + FillEndIndex - i + 1) = WallSurface.Vertices(i)
                Next i
                SpaceNum = RenderObject_WallGetInsideSpaceNum(NewPoints, WallSurface.SurfaceLevel, WallSurface.SurfaceAzimuth, False)
                RenderObject_AddWallSurfaceNonRect(NewPoints, WallSurface.SurfaceLevel, Space.SpaceTypeEnum.Outside, SpaceNum, WallSurface.SurfaceAzimuth)
            Else
                j = 0 + 1
                If MathRoutines.MATH_PointsEqual(WallSurface.Vertices(2), WallSurface.Vertices(1), False) Then
                    j = 2
                End If

                LeftVertexNum = 0
                If MathRoutines.MATH_PointsEqual(WallSurface.Vertices(0), WallSurface.Vertices(WallSurface.NumVertices - 1), False) Then
                    LeftVertexNum = WallSurface.NumVertices - 1
                End If

                ' With no crossing at TopZ, one fill wall spans both ends. For six vertices with
                ' j=1 and LeftVertexNum=0, it gives [v1, v1 at TopZ, v0 at TopZ, v0, v5, v4, v3,
                ' v2].
                ReDim NewPoints(3)
                NewPoints(0) = WallSurface.Vertices(j)
                NewPoints(1) = WallSurface.Vertices(j)
                NewPoints(1).z = TopZ
                NewPoints(2) = WallSurface.Vertices(LeftVertexNum)
                NewPoints(2).z = TopZ
                NewPoints(3) = WallSurface.Vertices(LeftVertexNum)

                FillStartIndex = (j + 1) Mod WallSurface.NumVertices
                FillEndIndex = (LeftVertexNum - 1 + WallSurface.NumVertices) Mod WallSurface.NumVertices

                ReDim Preserve NewPoints(3 + (FillEndIndex - FillStartIndex + 1))
                For i = FillEndIndex To FillStartIndex Step -1
                    NewPoints(3 + FillEndIndex - i + 1) = WallSurface.Vertices(i)
                Next i
                SpaceNum = RenderObject_WallGetInsideSpaceNum(NewPoints, WallSurface.SurfaceLevel, WallSurface.SurfaceAzimuth, False)
                RenderObject_AddWallSurfaceNonRect(NewPoints, WallSurface.SurfaceLevel, Space.SpaceTypeEnum.Outside, SpaceNum, WallSurface.SurfaceAzimuth)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Lists the vertex indices where the loop enters or leaves z = LevelTop, tested by exact
    ''' equality. InLevel starts False, so a vertex 0 at the top counts as an entry, and the step
    ''' from the last vertex back to the first is not checked. For z = [0,0,10,10,5] with top 10, it
    ''' records indices 2 and 4.
    ''' </summary>
    Private Function RenderObject_RoofGetOrderedVerticesAlongTop(ByRef WallSurface As Surface, ByRef LevelTop As Single, ByRef FromPoint As Tessellation.Vertex) As Short()
        Dim InLevel As Boolean
        Dim DistanceFromStart() As Short
        Dim TempDist() As Short
        Dim TopVertexNum() As Short
        Dim i As Integer

        ' Both arrays start with one slot (index 0, distance 0) that stays in front of the
        ' recorded entries, which is why callers read from index 1.
        ReDim TopVertexNum(0)
        ReDim TempDist(0)
        InLevel = False
        For i = 0 To WallSurface.NumVertices - 1
            If (WallSurface.Vertices(i).z = LevelTop AndAlso InLevel = False) OrElse (WallSurface.Vertices(i).z <> LevelTop AndAlso InLevel <> False) Then
                'New vertex is in the "top group
                ReDim Preserve TopVertexNum(UBound(TopVertexNum) + 1)
                TopVertexNum(UBound(TopVertexNum)) = i
                ReDim Preserve TempDist(UBound(TempDist) + 1)
                ' The plan distance from FromPoint is converted with CShort, which rounds to a
                ' whole number and throws on values beyond the Short range.
                TempDist(UBound(TempDist)) = CShort(MathRoutines.MATH_GetLengthOfLine(FromPoint.x, FromPoint.y, WallSurface.Vertices(i).x, WallSurface.Vertices(i).y))
            End If
            If WallSurface.Vertices(i).z = LevelTop Then
                InLevel = True
            Else
                InLevel = False
            End If
        Next i

        'Sort
        MathRoutines.MATH_SortArray1D_short(TempDist, True, UBound(TopVertexNum), TopVertexNum)

        ReDim DistanceFromStart(TopVertexNum.Length - 1)
        Array.Copy(TopVertexNum, DistanceFromStart, TopVertexNum.Length)

        Return DistanceFromStart
    End Function
End Class
