Imports System.Math
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region " Rendering routines "


    '0
    '|\
    '|A\
    '1-----2
    Private Sub RenderObject_RoofApplyGableLogicTriangles(ByRef StartingRoofNum As Integer)
        Dim n, m, k As Short                            'Counters
        Dim HighVertex As Short                         'Vertex number of the highest z value of the triangle
        Dim Vert1, Vert2 As New Vertex                  '2 vertices of the triangle
        Dim SurfaceNumbers(0) As Short                  'Temporary integer array where the numbers of surfaces connected to the vertex will be placed
        Dim VerticesNumbers(0) As Short                 'Temporary integer array where the numbers of vertices inside the array of surfaces connected to the vertex will be placed
        Dim ConnectedSurfacesCount As Short             'Number of surfaces connected to the vertex being tested
        Dim SameAngleLowEdges(2) As Surface.WallAz      'Azimuths to be checked for other triangles with the same vertical azimuth than the original one
        Dim PointIsFormingRidgeTwoPoints As Boolean     'True if the highest point of the triangle is forming a horizontal ridge with its shortest side
        Dim IsRoofGable As Boolean                      'True if both points of the surface are higher than the third point of the surface
        Dim Discarded As Boolean                        'True if the surface must be discarded because its heigth is lower than the height of the roof

        For ConnectedSurfaceNum = StartingRoofNum To NumSurfaces - 1    'For all roof surfaces triangles
            With Surfaces(ConnectedSurfaceNum)                          'Shortcut to surfaces collection
                If .NumVertices = 3 Then                                'This is a triangle
                    HighVertex = GetSurfaceHighestZvertexNum(.Vertices) 'Get vertex with maximum z

                    'Assign vertex
                    Vert1 = .Vertices(HighVertex)
                    ' n and m become the two vertices other than the highest one, in ascending
                    ' order. The Select only covers 0 to 2, which fits the three-vertex check
                    ' above.
                    Select Case HighVertex
                        Case 0
                            n = 1
                            m = 2
                        Case 1
                            n = 0
                            m = 2
                        Case 2
                            n = 0
                            m = 1
                    End Select

                    'Detect Equal vertical vertices only if the vertices share an edge or share a vertex
                    PointIsFormingRidgeTwoPoints = False
                    ' A ridge needs the two low vertices to share z to three decimals and the apex
                    ' to sit within 0.01 of their midpoint in x or in y. Example: low points
                    ' (0,0,3) and (4,0,3) with apex (2,5,6) give |2 - 2| < 0.01, so the test
                    ' passes.
                    If Round(.Vertices(n).z, 3) = Round(.Vertices(m).z, 3) And _
                       (Abs(Vert1.x - (.Vertices(n).x + .Vertices(m).x) / 2) < 0.01 Or _
                        Abs(Vert1.y - (.Vertices(n).y + .Vertices(m).y) / 2) < 0.01) Then
                        PointIsFormingRidgeTwoPoints = True
                    End If

                    'If neighbor is found then
                    If PointIsFormingRidgeTwoPoints Then
                        'Assign Vert2
                        Vert2.x = (.Vertices(n).x + .Vertices(m).x) / 2
                        Vert2.y = (.Vertices(n).y + .Vertices(m).y) / 2
                        Vert2.z = Vert1.z

                        'Check if there are other triangles in the same azimuth
                        GetSurfacesConnectedToVertex(Surfaces, Vert1, StartingRoofNum, ConnectedSurfacesCount, SurfaceNumbers, VerticesNumbers)

                        'Populate Surfaces having the same azimuth than the original surface
                        IsRoofGable = False
                        Discarded = False
                        ' Exactly four surfaces at the apex count as a mirrored pair. That case
                        ' only goes ahead when this triangle faces left or right; otherwise
                        ' nothing is changed for it. Any other count is neither gable nor
                        ' discarded, so every connected surface gets its vertex moved.
                        If ConnectedSurfacesCount = 4 Then 'if the new triangle is its mirror
                            If .SurfaceAzimuth = Surface.WallAz.AzLeft Or .SurfaceAzimuth = Surface.WallAz.AzRight Then

                                IsRoofGable = True

                                ' Surfaces facing the opposite way are left untouched. Surfaces
                                ' facing either adjacent direction receive Vert2 as an extra
                                ' vertex.
                                SameAngleLowEdges(0) = ReverseAzimuth(.SurfaceAzimuth)
                                SameAngleLowEdges(1) = AdjacentAzimuth(.SurfaceAzimuth)
                                SameAngleLowEdges(2) = ReverseAzimuth(SameAngleLowEdges(1))
                            Else
                                Discarded = True
                            End If
                        End If

                        'If everything allows it, triangularize.
                        If Not Discarded Then
                            ' The connected-surface arrays are filled from index 1, and index 0 is
                            ' a placeholder. This loop reuses n and m, so the low-vertex indices
                            ' chosen above no longer hold inside it.
                            For n = 1 To ConnectedSurfacesCount
                                If (IsRoofGable = False OrElse Surfaces(SurfaceNumbers(n)).SurfaceAzimuth <> SameAngleLowEdges(0)) Then
                                    'Adjust surface vertices and the array of vertices
                                    If IsRoofGable And (Surfaces(SurfaceNumbers(n)).SurfaceAzimuth = SameAngleLowEdges(1) Or _
                                                            Surfaces(SurfaceNumbers(n)).SurfaceAzimuth = SameAngleLowEdges(2)) Then
                                        Surfaces(SurfaceNumbers(n)).NumVertices = Surfaces(SurfaceNumbers(n)).NumVertices + 1
                                        ReDim Preserve Surfaces(SurfaceNumbers(n)).Vertices(Surfaces(SurfaceNumbers(n)).NumVertices - 1)

                                        'Determine which vertex is closer to the maximum coordinate
                                        If MATH_GetLengthOfLine(Vert2.x, Vert2.y, Surfaces(SurfaceNumbers(n)).Vertices(0).x, Surfaces(SurfaceNumbers(n)).Vertices(0).y) < _
                                           MATH_GetLengthOfLine(Vert2.x, Vert2.y, Surfaces(SurfaceNumbers(n)).Vertices(1).x, Surfaces(SurfaceNumbers(n)).Vertices(1).y) Then
                                            k = 1
                                        Else
                                            k = 0
                                        End If

                                        'Correct the array
                                        For m = Surfaces(SurfaceNumbers(n)).NumVertices - 1 To VerticesNumbers(n) + k + 1 Step -1
                                            Surfaces(SurfaceNumbers(n)).Vertices(m) = Surfaces(SurfaceNumbers(n)).Vertices(m - 1)
                                        Next

                                        'Correct
                                        Surfaces(SurfaceNumbers(n)).Vertices(VerticesNumbers(n) + k) = Vert2
                                    Else
                                        'Modify the original vertex to keep in the target surfaces
                                        Surfaces(SurfaceNumbers(n)).Vertices(VerticesNumbers(n)) = Vert2
                                    End If
                                End If
                                ' The area is recomputed for every connected surface, including
                                ' those skipped above.
                                UpdateSurfaceArea(Surfaces(SurfaceNumbers(n)))
                            Next

                            'Gablize the edited surface
                            RenderObject_RoofGablizeSurface(Surfaces(ConnectedSurfaceNum))
                        End If
                    End If
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Collects, without duplicates, the sides touching TargetVertex across all surfaces from
    ''' StartingRoofNum on. Each edge is stored with TargetVertex as point 0. RetEdges is 1-based
    ''' with RetEdges(0) left empty, so RetNumEdges always equals UBound(RetEdges).
    ''' </summary>
    Private Sub GetEdgesConnectedToVertex(ByRef TargetVertex As Vertex, ByVal StartingRoofNum As Integer, ByRef RetNumEdges As Short, ByRef RetEdges() As EdgeType)
        Dim n, SideNum As Integer                                   'counters
        Dim NumConnectedSurfaces As Short                           'Number of surfaces connected to the target vertex (2 or 4)
        Dim ConnectedSurfacesNum(0) As Short                        'Numbers of surfaces connected to the target vertex
        Dim ConnectedSurfacesVertexNum(0) As Short                  'Numbers of the vertex inside the surface connected to the target vertex (corresponds to Arr_SurfaceNums())
        Dim VertexNum As Integer                                    'Number of the vertex of the surface being tested
        Dim SideVertexNum As Integer                                'Number of the vertex at the other end of the side being tested
        Dim TempEdge As New EdgeType                                'Edge being tested (made with a side of the surface being tested and the target vertex)
        Dim IsPresent As Boolean                                    'True if tempEdge is already present in retEdges

        RetNumEdges = 0
        ReDim RetEdges(0)

        'Get all surfaces that must be tested
        GetSurfacesConnectedToVertex(Surfaces, TargetVertex, StartingRoofNum, NumConnectedSurfaces, ConnectedSurfacesNum, ConnectedSurfacesVertexNum)


        'Test all potential surfaces against the TEMPEDGE and prepare for insertion in RETSURFACES() if the tempEdge is not already present in RETSURFACES()
        For SurfaceNum = 1 To NumConnectedSurfaces
            'Shortcut to the surface being tested
            With Surfaces(ConnectedSurfacesNum(SurfaceNum))
                For VertexNum = 0 To .NumVertices - 1
                    'Find the vertex of the surface being tested equal to the touching vertex
                    If MATH_PointsEqual(.Vertices(VertexNum), TargetVertex, True) Then
                        'Get the 2 sides of the surface next to the touching vertex
                        For SideNum = 1 To 2
                            If SideNum = 1 Then
                                SideVertexNum = (VertexNum + 1) Mod .NumVertices
                            Else
                                ' Adding NumVertices before Mod keeps the index non-negative,
                                ' since VB Mod keeps the sign of the dividend. Example: vertex 0
                                ' of a 4-vertex surface gives (0 - 1 + 4) Mod 4 = 3.
                                SideVertexNum = (VertexNum - 1 + .NumVertices) Mod .NumVertices
                            End If
                            TempEdge(0) = VertexToRoofPoint(TargetVertex)
                            TempEdge(1) = VertexToRoofPoint(.Vertices(SideVertexNum))

                            'Verify if the edge is already present in retedges array
                            IsPresent = False
                            For n = 1 To RetNumEdges
                                ' Every edge starts at TargetVertex, so matching far points means
                                ' the same side.
                                If MATH_PointsEqual(RoofPointToVertex(TempEdge(1)), RoofPointToVertex(RetEdges(n)(1)), False) Then
                                    'if edge is already present in retedges array then continue
                                    IsPresent = True
                                    Exit For
                                ElseIf LinesOverlap(RoofPointToVertex(TempEdge(0)), RoofPointToVertex(TempEdge(1)), _
                                                    RoofPointToVertex(RetEdges(n)(0)), RoofPointToVertex(RetEdges(n)(1))) Then
                                    'Case where: The given edge exceeds
                                    If MATH_GetLengthOfLine(TempEdge(0).X, TempEdge(0).Y, TempEdge(1).X, TempEdge(1).Y) > _
                                       MATH_GetLengthOfLine(RetEdges(n)(0).X, RetEdges(n)(0).Y, RetEdges(n)(1).X, RetEdges(n)(1).Y) Then
                                        RetEdges(n) = TempEdge.EdgeTypeDeepCopy
                                    End If
                                    IsPresent = True
                                    Exit For
                                End If
                            Next

                            'if edge is not already present in retedges array then add it
                            If Not IsPresent Then
                                RetNumEdges = RetNumEdges + 1
                                ReDim Preserve RetEdges(UBound(RetEdges) + 1)
                                RetEdges(UBound(RetEdges)) = TempEdge.EdgeTypeDeepCopy
                            End If
                        Next

                        'Exit the loop
                        Exit For
                    End If
                Next
            End With
        Next
    End Sub
    ''' <summary>
    ''' Lists each surface from StartingRoofNum on that has a vertex equal to TargetVertex, along
    ''' with the index of that vertex. A surface is listed at most once. Both output arrays are
    ''' 1-based with a placeholder at 0, and RetNumSurfaces equals their upper bound. The scan stops
    ''' at NumSurfaces of this object, so lSurfaces must hold at least that many entries.
    ''' </summary>
    Private Sub GetSurfacesConnectedToVertex(ByRef lSurfaces As SurfaceArrayList, ByRef TargetVertex As Vertex, ByVal StartingRoofNum As Integer, ByRef RetNumSurfaces As Short, ByRef RetSurfaceNums() As Short, ByRef RetSurfaceVnums() As Short)
        Dim SurfaceNum As Integer
        Dim VertexNum As Integer

        ReDim RetSurfaceNums(0)
        ReDim RetSurfaceVnums(0)

        RetNumSurfaces = 0


        For SurfaceNum = StartingRoofNum To NumSurfaces - 1
            'Loop through the vertices of the surfsce and check if the vertex is equal to the touching vertex
            'If equal then stock information about the surface
            For VertexNum = 0 To lSurfaces(SurfaceNum).NumVertices - 1
                If MATH_PointsEqual(lSurfaces(SurfaceNum).Vertices(VertexNum), TargetVertex, True) Then
                    RetNumSurfaces = RetNumSurfaces + 1
                    ReDim Preserve RetSurfaceNums(UBound(RetSurfaceNums) + 1)
                    ' CShort throws OverflowException for surface numbers above 32767.
                    RetSurfaceNums(UBound(RetSurfaceNums)) = CShort(SurfaceNum)
                    ReDim Preserve RetSurfaceVnums(UBound(RetSurfaceVnums) + 1)
                    RetSurfaceVnums(UBound(RetSurfaceVnums)) = CShort(VertexNum)
                    Exit For
                End If
            Next
        Next

    End Sub

#Region "Edge and angle testing routines"
    ''' <summary>
    ''' The comparison is exact, with no tolerance. The edge must be level and run along the x or
    ''' the y axis. A zero-length edge also passes.
    ''' </summary>
    Private Function RenderObject_RoofIsEdgeRidge(ByRef TestEdge As EdgeType) As Boolean
        'This function returns true if the edge TestEdge is a flat line horizontal or vertical
        'and returns False if the edge is forming a 45 or another degree angle

        'Result of the function
        RenderObject_RoofIsEdgeRidge = False

        'Detect if the edge is flat
        'Test if the edge is horizontal or vertical
        If TestEdge(0).Z = TestEdge(1).Z Then
            If TestEdge(0).X = TestEdge(1).X OrElse _
               TestEdge(0).Y = TestEdge(1).Y Then
                RenderObject_RoofIsEdgeRidge = True
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns True when the test edge, taken from the non-common to the common vertex, moves the
    ''' same way as the forward-to-back edge along x or along y. Only the sign of each difference
    ''' counts. Equal coordinates on an axis give no match on that axis.
    ''' </summary>
    Private Function RenderObject_RoofIsEdgeAngleForward(ByRef EdgeBackPoint As Vertex, ByRef EdgeForwardPoint As Vertex, ByRef TestEdgeCommonVertex As Vertex, ByRef TestEdgeNonCommonVertex As Vertex) As Boolean
        'Coordinates of the point that forms an edge come from 2 points. This function determines if the edge is parralel with the edge FORWARDPOINT-BACKPOINT

        RenderObject_RoofIsEdgeAngleForward = False

        If EdgeBackPoint.x > EdgeForwardPoint.x AndAlso _
                   TestEdgeCommonVertex.x > TestEdgeNonCommonVertex.x Then
            'Forward sloping to right
            RenderObject_RoofIsEdgeAngleForward = True
        ElseIf EdgeBackPoint.x < EdgeForwardPoint.x AndAlso _
               TestEdgeCommonVertex.x < TestEdgeNonCommonVertex.x Then
            'Forward sloping to left
            RenderObject_RoofIsEdgeAngleForward = True
        ElseIf EdgeBackPoint.y > EdgeForwardPoint.y AndAlso _
               TestEdgeCommonVertex.y > TestEdgeNonCommonVertex.y Then
            'Forward sloping to bottom
            RenderObject_RoofIsEdgeAngleForward = True
        ElseIf EdgeBackPoint.y < EdgeForwardPoint.y AndAlso _
               TestEdgeCommonVertex.y < TestEdgeNonCommonVertex.y Then
            'Forward sloping to top
            RenderObject_RoofIsEdgeAngleForward = True
        End If
    End Function
    Private Function RenderObject_RoofVertexInsideSurfaceTriangle(ByRef TestVertex As Vertex, ByRef TriangleEdge1 As EdgeType, ByRef TriangleEdge2 As EdgeType, ByRef TriangleApex As Vertex, ByRef RoofPolyVertices() As Vertex) As Boolean
        Dim TriangleVertices(2) As Vertex               'Array of 3 vertices defining the triangle defined by the roof rafter
        Dim TempEdgeExtension1 As Vertex                'First extension of one of the edges of the triangle
        Dim TempEdgeExtension2 As Vertex                'Second extension of one of the edges of the triangle
        Dim TempTestVertex As Vertex                    'Temporary Test vertex to modify Z without modifying the original test vertex
        Dim N As Short                                  'Counter

        ' The triangle is the apex plus the extensions of both rafter edges.
        TempEdgeExtension1 = RenderObject_RoofGetVertexExtension(RoofPolyVertices, TriangleEdge1, TriangleApex)
        TempEdgeExtension2 = RenderObject_RoofGetVertexExtension(RoofPolyVertices, TriangleEdge2, TriangleApex)

        TriangleVertices(0) = TriangleApex
        TriangleVertices(1) = TempEdgeExtension1
        TriangleVertices(2) = TempEdgeExtension2

        ' z is zeroed on the triangle and the test point so the inside test works in plan view
        ' only.
        TempTestVertex = TestVertex
        For N = 0 To 2
            TriangleVertices(N).z = 0
        Next
        TempTestVertex.z = 0

        Return MATH_PointIsInsidePolygon2Dinclusive(TriangleVertices, TempTestVertex)

    End Function
    ''' <summary>
    ''' Returns the first surface at or after StartingSurfaceNum in which every edge of Edges
    ''' overlaps some side, or -1 if there is none. Edges is read from index 0 here, unlike the
    ''' 1-based arrays filled elsewhere.
    ''' </summary>
    Private Function GetSurfaceWithAllEdges(ByRef Edges() As EdgeType, Optional StartingSurfaceNum As Integer = 0) As Short
        Dim n, m, VertexNum, SideA As Integer
        Dim TempEdge As New EdgeType
        Dim SquareIsFound As Boolean

        'Find out if a square is located somewhere in the surfaces around
        GetSurfaceWithAllEdges = -1

        For n = StartingSurfaceNum To Me.NumSurfaces - 1
            For m = 0 To UBound(Edges)

                'Assume that the square is not found.
                SquareIsFound = False

                For VertexNum = 0 To Me.Surfaces(n).NumVertices - 1
                    ' The wrap pairs the last vertex with vertex 0, so the closing side is tested
                    ' too.
                    SideA = (VertexNum + 1) Mod Me.Surfaces(n).NumVertices

                    TempEdge(0) = VertexToRoofPoint(Me.Surfaces(n).Vertices(VertexNum))
                    TempEdge(1) = VertexToRoofPoint(Me.Surfaces(n).Vertices(SideA))

                    If LinesOverlap(RoofPointToVertex(Edges(m)(0)), RoofPointToVertex(Edges(m)(1)), _
                                    Surfaces(n).Vertices(VertexNum), Surfaces(n).Vertices(SideA)) Then
                        SquareIsFound = True
                        Exit For
                    End If
                Next

                'Verify if a side is not found
                If Not SquareIsFound Then
                    Exit For
                End If
            Next

            'If all sides have been found then out'
            If SquareIsFound Then
                GetSurfaceWithAllEdges = n
                Exit For
            End If
        Next

    End Function
#End Region

    ''' <summary>
    ''' Returns the surface handed to RenderObject_RoofApplyGableLogicGablizeL for the first
    ''' configuration it accepts, and stops there. Returns 0 when none is accepted.
    ''' </summary>
    Private Function RenderObject_RoofApplyGableLogicTwoRidgesTwoOppositeAngles(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface, ByRef NumTwoRidgesTwoOppositeAnglesToSkip As Short, ByRef RetMovePointsQueue(,) As MovePointQueueType, ByRef RetFixedPointsQueue() As Vertex, ByRef RetAddPointsQueue() As AddPointQueueType, ByRef RetAddSurfaceQueue() As AddSurfaceQueueType, ByRef RetDelSurfaceQueue() As Integer) As Short
        'Case where:
        'Two opposite corners are doing a ridge. Other 2 opposite corners are doing an angle. 
        'Both angle corners must have edges surrounding another roof edge.

        'Returns the number of the modified surface, or 0 if no change in roof object has been done

        'The situations treated are the following. RIDGEPOINT1 represents the first ridge point tested, RIDGEPOINT2 represents
        'the second ridge point tested. Both ridge points are aligned on a single ridge. ANGLEPOINT1 and ANGLEPOINT2 are opposite 
        'corners doing an angle.

        'Case 1 is executed when:
        'RIDGEPOINT1--------RIDGEPOINT2
        '-----\             /-----
        '      \           /
        '       ANGLEPOINT1 --------------------------    ANGLEPOINT2

        'Case 3 is executed when:

        'RIDGEPOINT1--------RIDGEPOINT2
        '-----\             /-----
        '      \           /
        '       \         /
        '        \       /
        '         \     /
        '          \   /
        '           \ /
        '           /\
        '          /  \
        '         /    \
        '        /      \
        '       /        \
        '      /          \
        '     /            \
        '   ANGLEPOINT1      ANGLEPOINT2

        Dim n, NumTwoRidgesTwoOppositeAngles As Short
        Dim RidgePoints(0) As EdgeType, OppositeRidgePoints(0) As EdgeType, AnglePointCommonRidgePoints(0) As EdgeType, AnglePointNonCommonRidgePoints(0) As EdgeType
        Dim AnglePointNonCommonRidgeVertex(0) As Vertex
        Dim AnglePoint1, AnglePoint2 As Vertex
        Dim TempEdge As New EdgeType
        Dim AnglePoint2InverseRidgePoint As Vertex
        Dim SurfaceCommonEdge(1) As EdgeType

        RenderObject_RoofApplyGableLogicTwoRidgesTwoOppositeAngles = 0

        'Get all the aligned edges available on a given surface (Roof surface)
        RenderObject_RoofGetGableLogicTwoRidgesTwoOppositeAngles(StartingRoofNum, RoofPoly, _
                                                                 NumTwoRidgesTwoOppositeAngles, _
                                                                 RidgePoints, OppositeRidgePoints, _
                                                                 AnglePointCommonRidgePoints, _
                                                                 AnglePointNonCommonRidgePoints, _
                                                                 AnglePointNonCommonRidgeVertex)

        Dim RoofSurfaceWithSquares, UpdatedQueueCount As Short

        'Case 1, 2, 3, 4, when:
        Dim RidgePoint2 As Vertex
        ' The arrays filled above are read from index 1.
        For n = 1 To NumTwoRidgesTwoOppositeAngles
            'Get points from the edges. One point of each edge is the common vertex.
            'The other point is the non common vertex
            If MATH_PointsEqual(AnglePointNonCommonRidgeVertex(n), RoofPointToVertex(AnglePointNonCommonRidgePoints(n)(0)), True) Then
                AnglePoint1 = RoofPointToVertex(AnglePointNonCommonRidgePoints(n)(1))
            Else
                AnglePoint1 = RoofPointToVertex(AnglePointNonCommonRidgePoints(n)(0))
            End If

            If MATH_PointsEqual(AnglePointNonCommonRidgeVertex(n), RoofPointToVertex(AnglePointCommonRidgePoints(n)(0)), True) Then
                AnglePoint2 = RoofPointToVertex(AnglePointCommonRidgePoints(n)(1))
            Else
                AnglePoint2 = RoofPointToVertex(AnglePointCommonRidgePoints(n)(0))
            End If

            If MATH_PointsEqual(AnglePointNonCommonRidgeVertex(n), RoofPointToVertex(RidgePoints(n)(0)), True) Then
                RidgePoint2 = RoofPointToVertex(RidgePoints(n)(1))
            Else
                RidgePoint2 = RoofPointToVertex(RidgePoints(n)(0))
            End If

            'First get the fictitious point extension and the innverse angle point
            AnglePoint2InverseRidgePoint = RenderObject_RoofGetFictitiousFwdAngleVertex(RidgePoints(n), AnglePoint2)

            'This temporary edge has to accomodate the ridgepoint1 FICTITIOUS extended ridgepoint1 edge
            TempEdge(0) = VertexToRoofPoint(AnglePoint2InverseRidgePoint)
            TempEdge(1) = VertexToRoofPoint(AnglePointNonCommonRidgeVertex(n))

            'Get which surface will receive the new quad point
            SurfaceCommonEdge(0) = New EdgeType
            SurfaceCommonEdge(1) = New EdgeType
            SurfaceCommonEdge(0)(0) = AnglePointCommonRidgePoints(n)(0)
            SurfaceCommonEdge(0)(1) = AnglePointCommonRidgePoints(n)(1)
            SurfaceCommonEdge(1)(0) = OppositeRidgePoints(n)(0)
            SurfaceCommonEdge(1)(1) = OppositeRidgePoints(n)(1)

            'Find surface to modify and reference to the modified square
            RoofSurfaceWithSquares = GetSurfaceWithAllEdges(SurfaceCommonEdge, StartingRoofNum)


            'transfer the work to the function
            If RenderObject_RoofApplyGableLogicGablizeL(RetMovePointsQueue, RetAddPointsQueue, RetAddSurfaceQueue, _
                                                        RetDelSurfaceQueue, RetFixedPointsQueue, _
                                                        RoofSurfaceWithSquares, _
                                                        AnglePointNonCommonRidgeVertex(n), _
                                                        AnglePoint2InverseRidgePoint, _
                                                        RidgePoints(n), OppositeRidgePoints(n), AnglePoint2, _
                                                        TempEdge, AnglePointCommonRidgePoints(n), _
                                                        RoofPoly.Vertices, AnglePoint1, RidgePoint2, _
                                                        StartingRoofNum, UpdatedQueueCount, _
                                                        NumTwoRidgesTwoOppositeAnglesToSkip, True) Then

                RenderObject_RoofApplyGableLogicTwoRidgesTwoOppositeAngles = RoofSurfaceWithSquares

                'Get out of the loop
                Exit For
            End If
        Next


    End Function
    ''' <summary>
    ''' Mirrors FwdAngleVertex across the ridge and keeps its z. A ridge with equal X at both ends
    ''' is taken as running along y, and x is reflected. Any other ridge is treated as running along
    ''' x, and y is reflected about its first point. Example: a ridge at X = 10 and x = 14 give 10 -
    ''' (14 - 10) = 6.
    ''' </summary>
    Private Function RenderObject_RoofGetFictitiousFwdAngleVertex(ByRef MainRidgeEdge As EdgeType, ByRef FwdAngleVertex As Vertex) As Vertex
        'Must evaluate a temporary extension of the Forward Angle edge as if it was a horizontal ridge.
        Dim TempVertex As New Vertex
        If MainRidgeEdge(0).X = MainRidgeEdge(1).X Then
            TempVertex.y = FwdAngleVertex.y
            TempVertex.x = MainRidgeEdge(0).X - (FwdAngleVertex.x - MainRidgeEdge(0).X)
        Else
            TempVertex.x = FwdAngleVertex.x
            TempVertex.y = MainRidgeEdge(0).Y - (FwdAngleVertex.y - MainRidgeEdge(0).Y)
        End If
        TempVertex.z = FwdAngleVertex.z
        Return TempVertex

    End Function

#End Region

End Class
