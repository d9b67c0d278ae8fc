' Converts an L-shaped roof corner into a gable, and records each change in caller-supplied queues
' instead of editing surfaces directly. RenderObject_RoofApplyGableLogicGablizeL is the driver. It
' uses RenderObject_RoofGetVertexExtension to project the two forward angle edges from the common
' vertex out to the roof outline. RenderObject_RoofSurfaceCanBeGablized then tests whether the
' projected gable fits, and RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward_CreateSurface
' traces each replacement outline around the surface being gablized. Point moves, point additions,
' new surfaces and the deletion of the old surface all go to the ByRef queues for later
' application; when the gable does not fit, the corner points go to the fixed-points queue
' instead.
Partial Public Class DrawingGeometry
    Inherits BEoptCommon.DBProjectObject

#Region "Rendering - Render Object - Roof"

#Region "Rendering - Render Object - Roof - Apply Non-Standard Corners Logic"

#Region "Rendering - Render Object - Roof - Apply Gable Logic"

    ''' <summary>
    ''' Returns True only when a gable was queued for this corner. A corner that fits but falls
    ''' within the first NumScenariosToSkip fitting corners returns False and queues nothing. A
    ''' corner that does not fit returns False and pins CommonVertex and ShortFwdAngleEdgeVertex in
    ''' the fixed-points queue. ScenarioNum is ByRef, so the count of fitting corners carries over
    ''' between calls.
    ''' </summary>
    Private Function RenderObject_RoofApplyGableLogicGablizeL( _
                    ByRef RetMovePointsQueue(,) As MovePointQueueType, _
                    ByRef RetAddPointsQueue() As AddPointQueueType, _
                    ByRef RetAddSurfaceQueue() As AddSurfaceQueueType, _
                    ByRef RetDelSurfaceQueue() As Integer, _
                    ByRef RetFixedPointsQueue() As BEoptCommon.Tessellation.Vertex, _
                    ByRef SurfaceNumToBeGablized As Short, _
                    ByRef CommonVertex As BEoptCommon.Tessellation.Vertex, _
                    ByRef ShortFwdAngleEdgeVertex As BEoptCommon.Tessellation.Vertex, _
                    ByRef MainRidgeEdge As EdgeType, _
                    ByRef SecondaryRidgeEdge As EdgeType, _
                    ByRef LongFwdAngleEdgeVertex As BEoptCommon.Tessellation.Vertex, _
                    ByRef ShortFwdAngleEdge As EdgeType, _
                    ByRef LongFwdAngleEdge As EdgeType, _
                    ByRef RoofPolyVertices() As BEoptCommon.Tessellation.Vertex, _
                    ByRef BackAngleVertex As BEoptCommon.Tessellation.Vertex, _
                    ByRef MainRidgeNonCommonVertex As BEoptCommon.Tessellation.Vertex, _
                    ByVal StartingRoofNum As Integer, _
                    ByRef ScenarioNum As Short, _
                    ByRef NumScenariosToSkip As Short, _
                    ByRef IsTwoRidgesTwoOppositeAngles As Boolean) As Boolean

        Dim RetVar As Boolean
        Dim i As Short
        Dim SurfaceVertices() As BEoptCommon.Tessellation.Vertex
        Dim NewSecondaryRidgeEdgePt1 As BEoptCommon.Tessellation.Vertex
        Dim NewSecondaryRidgeEdgePt2 As BEoptCommon.Tessellation.Vertex
        Dim MainRidgeEdgeNonCommonPoint1 As BEoptCommon.Tessellation.Vertex
        Dim LFAEExt As BEoptCommon.Tessellation.Vertex
        Dim NewPoint As BEoptCommon.Tessellation.Vertex
        Dim NewLongFwdAngleEdge As BEoptCommon.Tessellation.Vertex
        Dim NewShortFwdAngleEdge As BEoptCommon.Tessellation.Vertex
        Dim TempEdges(1) As EdgeType
        Dim SurfaceNum As Short
        ' Set when the long forward angle vertex lies inside the roof and one of its three
        ' connected edges is a ridge; it later chooses between moving that vertex and adding an
        ' extra surface for it.
        Dim IntegratedRidgeOnLFAE As Boolean
        Dim IntegratedRidgeRoofPt As BEoptCommon.Tessellation.Vertex
        Dim IntegratedRidgeMainRidgeEdgeOnLFAE As New EdgeType
        Dim NumConnRidgesOnLFAE As Short
        Dim MainRidgeEdgeTypeArr(0) As EdgeType

        RetVar = False
        IntegratedRidgeOnLFAE = False

        ' Only an interior long forward angle vertex can carry a ridge of its own; a vertex on the
        ' outer polygon skips the search and keeps IntegratedRidgeOnLFAE False.
        If Not VertexIsOnOutterPolygon(LongFwdAngleEdgeVertex, RoofPolyVertices, False) Then
            GetEdgesConnectedToVertex(LongFwdAngleEdgeVertex, StartingRoofNum, _
                                      NumConnRidgesOnLFAE, MainRidgeEdgeTypeArr)
            ' Only a vertex joined by exactly three edges is examined. The scan reads entries 1 to
            ' 3 of the array filled by GetEdgesConnectedToVertex and stops at the first ridge edge
            ' found.
            If NumConnRidgesOnLFAE = 3 Then
                For i = 1 To 3
                    If RenderObject_RoofIsEdgeRidge(MainRidgeEdgeTypeArr(i)) Then
                        IntegratedRidgeOnLFAE = True
                        IntegratedRidgeMainRidgeEdgeOnLFAE = MainRidgeEdgeTypeArr(i)
                        ' Keeps the ridge endpoint that is not the long forward angle vertex,
                        ' whichever end of the edge that vertex sits on.
                        If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(MainRidgeEdgeTypeArr(i)(0)), LongFwdAngleEdgeVertex, True) Then
                            IntegratedRidgeRoofPt = DrawingRendering.RoofPointToVertex(MainRidgeEdgeTypeArr(i)(1))
                        Else
                            IntegratedRidgeRoofPt = DrawingRendering.RoofPointToVertex(MainRidgeEdgeTypeArr(i)(0))
                        End If
                        Exit For
                    End If
                Next i
            End If
        End If

        ' New Secondary Ridge Edge
        MainRidgeEdgeNonCommonPoint1 = RenderObject_RoofGetVertexExtension(RoofPolyVertices, ShortFwdAngleEdge, CommonVertex)
        ' Projects each forward angle edge from the common vertex to the roof outline. Both
        ' projected points take the height of the first roof polygon vertex rather than the height
        ' returned by the intersection.
        MainRidgeEdgeNonCommonPoint1.z = RoofPolyVertices(0).z
        LFAEExt = RenderObject_RoofGetVertexExtension(RoofPolyVertices, LongFwdAngleEdge, CommonVertex)
        LFAEExt.z = RoofPolyVertices(0).z

        ' The X values are rounded to 3 decimals so tiny floating differences still count as a
        ' constant-X main ridge. In that case the new secondary ridge runs at constant Y through
        ' the short-edge projection. Example: CommonVertex (5,10), LFAE vertex (2,10), projection
        ' (8,14) gives Pt1 (5,14) and Pt2 (2,14). Otherwise the roles of x and y swap.
        If (Math.Round(MainRidgeEdge(0).X, 3) = Math.Round(MainRidgeEdge(1).X, 3)) Then
            NewSecondaryRidgeEdgePt1.x = CommonVertex.x
            NewSecondaryRidgeEdgePt1.y = MainRidgeEdgeNonCommonPoint1.y
            NewSecondaryRidgeEdgePt2.x = LongFwdAngleEdgeVertex.x
            NewSecondaryRidgeEdgePt2.y = MainRidgeEdgeNonCommonPoint1.y
        Else
            NewSecondaryRidgeEdgePt1.x = MainRidgeEdgeNonCommonPoint1.x
            NewSecondaryRidgeEdgePt1.y = CommonVertex.y
            NewSecondaryRidgeEdgePt2.x = MainRidgeEdgeNonCommonPoint1.x
            NewSecondaryRidgeEdgePt2.y = LongFwdAngleEdgeVertex.y
        End If
        ' Each end of the new secondary ridge keeps the height of the vertex it replaces.
        NewSecondaryRidgeEdgePt1.z = CommonVertex.z
        NewSecondaryRidgeEdgePt2.z = LongFwdAngleEdgeVertex.z

        ' Check to see if it can be squared-off
        If RenderObject_RoofSurfaceCanBeGablized(SurfaceNumToBeGablized, BackAngleVertex, DrawingRendering.RoofPointToVertex(SecondaryRidgeEdge(0)), MainRidgeEdgeNonCommonPoint1, LFAEExt, LongFwdAngleEdgeVertex, NewSecondaryRidgeEdgePt1, IntegratedRidgeOnLFAE, IntegratedRidgeRoofPt) Then

            ' Every fitting corner is counted, including skipped ones, so a caller can advance
            ' through successive candidates by raising NumScenariosToSkip.
            ScenarioNum += 1S
            If ScenarioNum <= NumScenariosToSkip Then
                ' Skip this scenario
            Else
                ' Get the surface with both edges
                If IsTwoRidgesTwoOppositeAngles Then
                    ' The two edges from CommonVertex, one to the long forward angle vertex and
                    ' one to the main ridge's other end, identify the neighbouring surface. The
                    ' move at the next step is tied to that surface number; without two ridges it
                    ' is left at -1.
                    TempEdges(0) = New EdgeType
                    TempEdges(1) = New EdgeType
                    TempEdges(0)(0) = DrawingRendering.VertexToRoofPoint(CommonVertex)
                    TempEdges(0)(1) = DrawingRendering.VertexToRoofPoint(LongFwdAngleEdgeVertex)
                    TempEdges(1)(0) = DrawingRendering.VertexToRoofPoint(CommonVertex)
                    TempEdges(1)(1) = DrawingRendering.VertexToRoofPoint(MainRidgeNonCommonVertex)
                    SurfaceNum = GetSurfaceWithAllEdges(TempEdges, StartingRoofNum)
                Else
                    SurfaceNum = -1S
                End If

                ' Move Points Queue
                RenderObject_RoofAddPointToMoveQueue(RetMovePointsQueue, CommonVertex, NewSecondaryRidgeEdgePt1, SurfaceNum) ' Move Common Vertex to new Location

                ' Add Points Queue
                If Not IsTwoRidgesTwoOppositeAngles Then
                    ' With a single ridge, the short-edge projection is queued as a new point
                    ' against the CommonVertex/ShortFwdAngleEdgeVertex pair, so the outline gains
                    ' the new ridge end.
                    RenderObject_RoofAddPointToAddQueue(RetAddPointsQueue, CommonVertex, ShortFwdAngleEdgeVertex, MainRidgeEdgeNonCommonPoint1) ' Add new Ridge Point
                End If

                ' When the long forward angle vertex carries a ridge and EdgesInOppositeDirections
                ' is False for it and the main ridge, the vertex is slid onto the line of its
                ' projection instead of getting an extra surface. The orientation of that ridge
                ' picks which coordinate is taken from LFAEExt.
                If IntegratedRidgeOnLFAE AndAlso Not EdgesInOppositeDirections(MainRidgeEdge, IntegratedRidgeMainRidgeEdgeOnLFAE) Then
                    If (Math.Round(IntegratedRidgeMainRidgeEdgeOnLFAE(0).X, 3) = Math.Round(IntegratedRidgeMainRidgeEdgeOnLFAE(1).X, 3)) Then
                        NewPoint.x = LongFwdAngleEdgeVertex.x
                        NewPoint.y = LFAEExt.y
                    Else
                        NewPoint.x = LFAEExt.x
                        NewPoint.y = LongFwdAngleEdgeVertex.y
                    End If
                    NewPoint.z = LongFwdAngleEdgeVertex.z
                    RenderObject_RoofAddPointToMoveQueue(RetMovePointsQueue, LongFwdAngleEdgeVertex, NewPoint, -1S) 'Move Long Fwd Angle Edge
                End If

                ' Create Surface
                ReDim SurfaceVertices(1)
                SurfaceVertices(0) = NewSecondaryRidgeEdgePt1
                SurfaceVertices(1) = NewSecondaryRidgeEdgePt2
                ' The gabled face starts with the two new ridge ends. The trace begins at
                ' CommonVertex and walks away from the long forward angle vertex, adds LFAEExt
                ' when passed, and stops at the short-edge projection. Only vertices inside the
                ' triangle of the two forward angle edges are kept.
                RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward_CreateSurface( _
                            SurfaceNumToBeGablized, CommonVertex, LongFwdAngleEdgeVertex, _
                            CommonVertex, LFAEExt, MainRidgeEdgeNonCommonPoint1, SurfaceVertices, _
                            True, ShortFwdAngleEdge, LongFwdAngleEdge, _
                            RoofPolyVertices, RetAddSurfaceQueue)

                ' Create New Surface
                ReDim SurfaceVertices(0)
                ' The second face is traced without the triangle filter. With a single ridge it
                ' starts at ShortFwdAngleEdgeVertex and walks away from CommonVertex. With two
                ' opposite ridges it starts at CommonVertex and walks away from the long forward
                ' angle vertex.
                If Not IsTwoRidgesTwoOppositeAngles Then
                    SurfaceVertices(0) = ShortFwdAngleEdgeVertex
                    NewShortFwdAngleEdge = CommonVertex
                Else
                    SurfaceVertices(0) = CommonVertex
                    NewShortFwdAngleEdge = LongFwdAngleEdgeVertex
                End If
                NewLongFwdAngleEdge = SurfaceVertices(0)
                RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward_CreateSurface( _
                        SurfaceNumToBeGablized, CommonVertex, NewLongFwdAngleEdge, NewShortFwdAngleEdge, _
                        LFAEExt, MainRidgeEdgeNonCommonPoint1, SurfaceVertices, False, _
                        ShortFwdAngleEdge, LongFwdAngleEdge, _
                        RoofPolyVertices, RetAddSurfaceQueue)


                ' When EdgesInOppositeDirections is True for that ridge and the main ridge, a
                ' further face is traced from the long forward angle vertex, away from
                ' CommonVertex, ending at LFAEExt. LFAEExt is then queued as a new point, instead
                ' of the move done above.
                If IntegratedRidgeOnLFAE AndAlso EdgesInOppositeDirections(MainRidgeEdge, IntegratedRidgeMainRidgeEdgeOnLFAE) Then
                    ReDim SurfaceVertices(0)
                    SurfaceVertices(0) = LongFwdAngleEdgeVertex
                    RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward_CreateSurface( _
                            SurfaceNumToBeGablized, CommonVertex, LongFwdAngleEdgeVertex, CommonVertex, _
                            MainRidgeEdgeNonCommonPoint1, LFAEExt, SurfaceVertices, False, _
                            ShortFwdAngleEdge, LongFwdAngleEdge, _
                            RoofPolyVertices, RetAddSurfaceQueue)

                    RenderObject_RoofAddPointToAddQueue(RetAddPointsQueue, CommonVertex, LongFwdAngleEdgeVertex, LFAEExt) ' Add new Ridge Point

                End If

                ' Cap Polygon, if needed
                If IsTwoRidgesTwoOppositeAngles Then
                    ' TempEdges(1) already exists here because this branch and the earlier lookup
                    ' share the same IsTwoRidgesTwoOppositeAngles condition.
                    TempEdges(0) = MainRidgeEdge
                    TempEdges(1)(0) = DrawingRendering.VertexToRoofPoint(CommonVertex)
                    TempEdges(1)(1) = DrawingRendering.VertexToRoofPoint(BackAngleVertex)
                    ' The surface holding both the main ridge and the CommonVertex/BackAngleVertex
                    ' edge gets a closing triangle made of CommonVertex, the short-edge projection
                    ' and the new common-vertex location. Nothing is added when no such surface
                    ' exists.
                    SurfaceNum = GetSurfaceWithAllEdges(TempEdges, StartingRoofNum) ' Find Surface with both edges
                    If SurfaceNum <> -1 Then
                        ReDim SurfaceVertices(2)
                        SurfaceVertices(0) = CommonVertex
                        SurfaceVertices(1) = MainRidgeEdgeNonCommonPoint1
                        SurfaceVertices(2) = NewSecondaryRidgeEdgePt1
                        RenderObject_RoofAddSurfaceToAddQueue(RetAddSurfaceQueue, SurfaceVertices, SurfaceNum, False, CommonVertex)
                    End If
                End If

                ' The original surface is queued for deletion only after all of its replacement
                ' faces have been queued.
                RenderObject_RoofAddSurfaceToDelQueue(RetDelSurfaceQueue, SurfaceNumToBeGablized)

                RetVar = True
            End If
        Else
            ' A corner that does not fit has its two points marked fixed.
            RenderObject_RoofAddPointsToFixedQueue(RetFixedPointsQueue, CommonVertex, ShortFwdAngleEdgeVertex)
        End If

        Return RetVar

    End Function

    ''' <summary>
    ''' Exact comparisons with no rounding. Returns True only when one edge has constant X and the
    ''' other constant Y. Example: (0,0)-(0,5) with (1,2)-(4,2) gives True, while two constant-X
    ''' edges give False. A zero-length edge matches any axis-aligned partner.
    ''' </summary>
    Private Function EdgesInOppositeDirections(ByRef Edge1 As EdgeType, ByRef Edge2 As EdgeType) As Boolean
        Dim ReturnVal As Boolean = False

        If Edge1(0).X = Edge1(1).X AndAlso _
           Edge2(0).Y = Edge2(1).Y Then
            ReturnVal = True
        ElseIf Edge1(0).Y = Edge1(1).Y AndAlso _
               Edge2(0).X = Edge2(1).X Then
            ReturnVal = True
        End If

        Return ReturnVal
    End Function

    ''' <summary>
    ''' Walks the vertices of the surface being gablized, collecting an outline into SurfaceVertices
    ''' after whatever it already holds. The surface is queued only when EndVertex is reached within
    ''' 200 steps.
    ''' </summary>
    Private Sub RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward_CreateSurface(ByRef SurfaceNumToBeGablized As Short, _
                                                                                    ByRef CommonVertex As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef FirstVertexForDirection As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef RelativeVertexForDirection As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef IntermediateVertex As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef EndVertex As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef SurfaceVertices() As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef GablizeSurface As Boolean, _
                                                                                    ByRef TriangleEdge1 As EdgeType, _
                                                                                    ByRef TriangleEdge2 As EdgeType, _
                                                                                    ByRef RoofPolyVertices() As BEoptCommon.Tessellation.Vertex, _
                                                                                    ByRef RetAddSurfaceQueue() As AddSurfaceQueueType)

        Dim J As Integer, k As Integer, L As Integer, u As Integer
        Dim i As Short

        With Surfaces.Item(SurfaceNumToBeGablized)
            For J = 0 To .NumVertices - 1
                ' The step direction is set so the walk moves away from
                ' RelativeVertexForDirection. Example: vertices A,B,C,D with the walk starting at
                ' B and the relative vertex at C (next) give i = -1, so the walk visits A, then D.
                If MathRoutines.MATH_PointsEqual(.Vertices(J), FirstVertexForDirection, False) Then
                    If MathRoutines.MATH_PointsEqual(.Vertices((J + 1) Mod .NumVertices), RelativeVertexForDirection, False) Then
                        i = -1
                    ElseIf MathRoutines.MATH_PointsEqual(.Vertices((J - 1 + .NumVertices) Mod .NumVertices), RelativeVertexForDirection, False) Then
                        i = 1
                    End If
                    Exit For
                End If
            Next J

            k = J

            For L = 0 To 199
                ' u is the vertex just left and J the one reached, so each step tests the segment
                ' u-J.
                J = (J + i + .NumVertices) Mod .NumVertices
                u = (J - i + .NumVertices) Mod .NumVertices

                ' Points between line
                If Not MathRoutines.MATH_PointBetween(IntermediateVertex, .Vertices(u), .Vertices(J)) AndAlso _
                   Not MathRoutines.MATH_PointsEqual(IntermediateVertex, .Vertices(J), False) Then
                Else

                    ' Add Vertex
                    ReDim Preserve SurfaceVertices(UBound(SurfaceVertices) + 1)
                    SurfaceVertices(UBound(SurfaceVertices)) = IntermediateVertex

                End If

                ' Reaching EndVertex appends it and ends the walk early, which leaves L below 200
                ' and lets the surface be queued.
                If Not MathRoutines.MATH_PointBetween(EndVertex, .Vertices(u), .Vertices(J)) AndAlso _
                   Not MathRoutines.MATH_PointsEqual(EndVertex, .Vertices(J), False) Then
                Else

                    ' Add Vertex
                    ReDim Preserve SurfaceVertices(UBound(SurfaceVertices) + 1)
                    SurfaceVertices(UBound(SurfaceVertices)) = EndVertex

                    Exit For

                End If

                ' For the gabled face, only visited vertices inside the triangle of the two angle
                ' edges at CommonVertex are kept. Otherwise every visited vertex is kept.
                If GablizeSurface Then
                    If RenderObject_RoofVertexInsideSurfaceTriangle(.Vertices(J), TriangleEdge1, TriangleEdge2, _
                                     CommonVertex, RoofPolyVertices) Then
                        ReDim Preserve SurfaceVertices(UBound(SurfaceVertices) + 1)
                        SurfaceVertices(UBound(SurfaceVertices)) = .Vertices(J)
                    End If
                Else
                    ReDim Preserve SurfaceVertices(UBound(SurfaceVertices) + 1)
                    SurfaceVertices(UBound(SurfaceVertices)) = .Vertices(J)
                End If

            Next L
        End With

        ' After a full 200-step loop without meeting EndVertex, L equals 200 and no surface is
        ' queued.
        If L <> 200 Then

            If GablizeSurface Then
                ' Only the gabled face is reordered before queuing; the other faces keep their
                ' traced order.
                SurfaceVertices = SetVertexOrderForRoof(SurfaceVertices)
            End If

            RenderObject_RoofAddSurfaceToAddQueue(RetAddSurfaceQueue, SurfaceVertices, SurfaceNumToBeGablized, GablizeSurface, CommonVertex)

        End If

    End Sub

    ''' <summary>
    ''' Returns False for surface -1, or when either projected angle edge does not reach exactly as
    ''' far from the secondary ridge vertex as the back angle vertex does.
    ''' </summary>
    Private Function RenderObject_RoofSurfaceCanBeGablized(ByRef SurfaceNum As Short, _
                                                           ByRef BackAngleVertex As BEoptCommon.Tessellation.Vertex, _
                                                           ByRef SecondaryRidgeVertex As BEoptCommon.Tessellation.Vertex, _
                                                           ByRef ShortAngleEdgeExtensionToPerimeter As BEoptCommon.Tessellation.Vertex, _
                                                           ByRef LongFwdAngleEdgeExtensionToPerimeter As BEoptCommon.Tessellation.Vertex, _
                                                           ByRef LongFwdAngleEdgeVertex As BEoptCommon.Tessellation.Vertex, _
                                                           ByRef CommonVertexNewLocation As BEoptCommon.Tessellation.Vertex, _
                                                           ByRef LongFwdAngleAttachedToRidge As Boolean, _
                                                           ByRef LongFwdAngleRidgePt As BEoptCommon.Tessellation.Vertex) As Boolean
        Dim ReturnVar As Boolean
        Dim Length As Single

        ReturnVar = True

        ' Check surface num
        If SurfaceNum = -1 Then
            Return False
        End If

        ' Check to see if it fits
        With Surfaces.Item(SurfaceNum)
            ' Front-facing surfaces, or azimuth 0, are measured along y; all others along x.
            ' Example: back angle y = 10 and ridge y = 4 give Length 6, so projections at y = -2
            ' pass and y = -1 fails. The comparison is exact, with no tolerance.
            If .SurfaceAzimuth = Surface.WallAz.AzFront OrElse CType(.SurfaceAzimuth, Integer) = 0 Then
                Length = CSng(Math.Abs(BackAngleVertex.y - SecondaryRidgeVertex.y))
                If Math.Abs(ShortAngleEdgeExtensionToPerimeter.y - SecondaryRidgeVertex.y) <> Length OrElse _
                   Math.Abs(LongFwdAngleEdgeExtensionToPerimeter.y - SecondaryRidgeVertex.y) <> Length Then
                    Return False
                End If
            Else
                Length = CSng(Math.Abs(BackAngleVertex.x - SecondaryRidgeVertex.x))
                If Math.Abs(ShortAngleEdgeExtensionToPerimeter.x - SecondaryRidgeVertex.x) <> Length OrElse _
                   Math.Abs(LongFwdAngleEdgeExtensionToPerimeter.x - SecondaryRidgeVertex.x) <> Length Then
                    Return False
                End If
            End If
        End With


        ' When the long forward angle vertex carries a ridge, the common vertex's new location
        ' must not pass that ridge's far end. The check is made along x when the ridge point
        ' differs from the vertex in x, otherwise along y. If the two points coincide, no check is
        ' made.
        If LongFwdAngleAttachedToRidge Then
            If LongFwdAngleRidgePt.x > LongFwdAngleEdgeVertex.x Then
                If CommonVertexNewLocation.x > LongFwdAngleRidgePt.x Then
                    ReturnVar = False
                End If
            ElseIf LongFwdAngleRidgePt.x < LongFwdAngleEdgeVertex.x Then
                If CommonVertexNewLocation.x < LongFwdAngleRidgePt.x Then
                    ReturnVar = False
                End If
            Else
                If LongFwdAngleRidgePt.y > LongFwdAngleEdgeVertex.y Then
                    If CommonVertexNewLocation.y > LongFwdAngleRidgePt.y Then
                        ReturnVar = False
                    End If
                ElseIf LongFwdAngleRidgePt.y < LongFwdAngleEdgeVertex.y Then
                    If CommonVertexNewLocation.y < LongFwdAngleRidgePt.y Then
                        ReturnVar = False
                    End If
                End If
            End If
        End If

        Return ReturnVar
    End Function

    ''' <summary>
    ''' Returns the point where the ray from CommonVertex through the other end of AngleEdge first
    ''' meets the roof outline. When nothing is hit, only x is set, to NoData.
    ''' </summary>
    Private Function RenderObject_RoofGetVertexExtension(ByRef RoofVertices() As BEoptCommon.Tessellation.Vertex, _
                                                         ByRef AngleEdge As EdgeType, _
                                                         ByRef CommonVertex As BEoptCommon.Tessellation.Vertex) As BEoptCommon.Tessellation.Vertex
        Dim CloseVertex As BEoptCommon.Tessellation.Vertex
        Dim ExtendAngleEdge As New EdgeType
        Dim J As Integer, k As Integer
        Dim IntersectionPoint As BEoptCommon.Tessellation.Vertex
        Dim SourceAngleEdgeVerticeIndex As Short
        Dim Dist As Single, MinDist As Single

        ' Intersections 99999 or more from CommonVertex are never chosen.
        MinDist = 99999.0F
        CloseVertex.x = NoData

        ' Whichever end of AngleEdge does not match CommonVertex becomes the direction point.
        If MathRoutines.MATH_PointsEqual(DrawingRendering.RoofPointToVertex(AngleEdge(0)), CommonVertex, True) Then
            SourceAngleEdgeVerticeIndex = 1
        Else
            SourceAngleEdgeVerticeIndex = 0
        End If

        ' Extend Angle Edge
        ExtendAngleEdge(0) = DrawingRendering.VertexToRoofPoint(CommonVertex)
        ' The segment is stretched to 1000 times the edge length beyond the far end. Example: C =
        ' (0,0), P = (1,2) gives an end of (1001,2002), long enough to cross the outline.
        ExtendAngleEdge(1).X = CSng(AngleEdge(SourceAngleEdgeVerticeIndex).X + (AngleEdge(SourceAngleEdgeVerticeIndex).X - CommonVertex.x) * 1000.0#)
        ExtendAngleEdge(1).Y = CSng(AngleEdge(SourceAngleEdgeVerticeIndex).Y + (AngleEdge(SourceAngleEdgeVerticeIndex).Y - CommonVertex.y) * 1000.0#)

        ' Apply Angle Edge extension to the first surface intersected by it, starting from the common vertex
        For J = 0 To UBound(RoofVertices)
            ' k wraps to 0 after the last vertex, so the closing edge of the outline is also
            ' tested.
            k = (J + 1) Mod (UBound(RoofVertices) + 1)
            IntersectionPoint = MathRoutines.MATH_GetIntersectionPointOfTwoLines(DrawingRendering.RoofPointToVertex(ExtendAngleEdge(0)), DrawingRendering.RoofPointToVertex(ExtendAngleEdge(1)), RoofVertices(J), RoofVertices(k), NoData, True, True)

            If IntersectionPoint.x <> NoData Then
                Dist = CSng(MathRoutines.MATH_GetLengthOfLine(CommonVertex.x, CommonVertex.y, IntersectionPoint.x, IntersectionPoint.y))
                ' The nearest intersection to CommonVertex wins, so the first outline edge crossed
                ' is used.
                If Dist < MinDist Then
                    CloseVertex = IntersectionPoint
                    MinDist = Dist
                End If
            End If
        Next J

        Return CloseVertex

    End Function

#End Region ' Rendering - Render Object - Roof - Apply Gable Logic

#End Region ' Rendering - Render Object - Roof - Apply Non-Standard Corners Logic

#End Region ' Rendering - Render Object - Roof


End Class
