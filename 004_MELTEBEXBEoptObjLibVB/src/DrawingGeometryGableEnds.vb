' The ridge-end solvers of the gable roof logic that RenderObject_RoofApplyGableLogic2 calls.
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

    ''' <summary>
    ''' Where the ridge, carried on past its end at CommonVertex, meets the roof outline, at ridge
    ''' height (x is -99999 when it meets none). IsHipEnd tells whether that point lies between the
    ''' far ends of the two angle edges, that is whether both angles run down to one stretch of
    ''' wall. The edges come from RenderObject_RoofGetGableLogicRidgeTwoAngles, so point 0 of each
    ''' is CommonVertex.
    ''' </summary>
    Private Function RenderObject_RoofRidgeEndExtension(ByRef RoofPoly As Surface, ByRef RidgeEdge As EdgeType, ByRef CommonVertex As Vertex, ByRef AngleEdge1 As EdgeType, ByRef AngleEdge2 As EdgeType, ByRef IsHipEnd As Boolean) As Vertex
        Dim Beyond As New EdgeType
        Beyond(0) = VertexToRoofPoint(CommonVertex)
        Beyond(1) = New RoofPoint(2 * Beyond(0).X - RidgeEdge(1).X, 2 * Beyond(0).Y - RidgeEdge(1).Y, Beyond(0).Z)
        Dim Ext As Vertex = RenderObject_RoofGetVertexExtension(RoofPoly.Vertices, Beyond, CommonVertex)
        Ext.z = AngleEdge1(1).Z
        IsHipEnd = Ext.x <> NoData AndAlso MATH_PointBetween(Ext, RoofPointToVertex(AngleEdge1(1)), RoofPointToVertex(AngleEdge2(1)))
        Ext.z = CommonVertex.z
        Return Ext
    End Function

    ''' <summary>
    ''' A hip end (a ridge end whose two angle edges run forward down to one stretch of wall) is
    ''' queued to move out along the ridge to that wall; when the move is applied the end surface
    ''' stands up as a gable. An end whose ridge meets no outline is fixed.
    ''' </summary>
    Private Sub RenderObject_RoofApplyGableLogicRidgeTwoAnglesForward(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface, ByVal AnglesShouldBeOppositeRidge As Boolean, ByRef RetMovePointsQueue(,) As MovePointQueueType, ByRef RetFixedPointsQueue() As Vertex)
        Dim NumEnds As Short, Ridges(0) As EdgeType, Angles(2, 0) As EdgeType, Commons(0) As Vertex, IsHipEnd As Boolean
        RenderObject_RoofGetGableLogicRidgeTwoAngles(StartingRoofNum, RoofPoly, AnglesShouldBeOppositeRidge, NumEnds, Ridges, Angles, Commons)
        For n As Integer = 1 To NumEnds
            Dim NewLocation As Vertex = RenderObject_RoofRidgeEndExtension(RoofPoly, Ridges(n), Commons(n), Angles(1, n), Angles(2, n), IsHipEnd)
            If NewLocation.x = NoData Then
                RenderObject_RoofAddPointsToFixedQueue(RetFixedPointsQueue, Commons(n), Commons(n))
            ElseIf IsHipEnd Then
                RenderObject_RoofAddPointToMoveQueue(RetMovePointsQueue, Commons(n), NewLocation)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A ridge end with two forward angle edges that do not run down to one stretch of wall has a
    ''' short and a long angle (shorter and longer in plan). Its corner is squared off by
    ''' RenderObject_RoofApplyGableLogicGablizeL on the surface holding both angles, with the short
    ''' angle's far end as the back angle vertex. The first NumScenariosToSkip corners it accepts
    ''' are passed over. Returns the surface changed, or 0 when none.
    ''' </summary>
    Private Function RenderObject_RoofApplyGableLogicRidgeTwoAnglesBackward(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface, ByRef NumScenariosToSkip As Short, ByRef RetMovePointsQueue(,) As MovePointQueueType, ByRef RetFixedPointsQueue() As Vertex, ByRef RetAddPointsQueue() As AddPointQueueType, ByRef RetAddSurfaceQueue() As AddSurfaceQueueType, ByRef RetDelSurfaceQueue() As Integer) As Short
        Dim NumEnds, ScenarioNum, SurfaceNum As Short, Ridges(0) As EdgeType, Angles(2, 0) As EdgeType, Commons(0) As Vertex, IsHipEnd As Boolean
        Dim BothAngles(1) As EdgeType
        RenderObject_RoofGetGableLogicRidgeTwoAngles(StartingRoofNum, RoofPoly, True, NumEnds, Ridges, Angles, Commons)
        For n As Integer = 1 To NumEnds
            RenderObject_RoofRidgeEndExtension(RoofPoly, Ridges(n), Commons(n), Angles(1, n), Angles(2, n), IsHipEnd)
            If IsHipEnd Then Continue For
            Dim s As Integer = If(MATH_GetLengthOfLine(Angles(1, n)(0).X, Angles(1, n)(0).Y, Angles(1, n)(1).X, Angles(1, n)(1).Y) <= MATH_GetLengthOfLine(Angles(2, n)(0).X, Angles(2, n)(0).Y, Angles(2, n)(1).X, Angles(2, n)(1).Y), 1, 2)
            Dim ShortEdge As EdgeType = Angles(s, n), LongEdge As EdgeType = Angles(3 - s, n)
            Dim ShortVertex As Vertex = RoofPointToVertex(ShortEdge(1)), LongVertex As Vertex = RoofPointToVertex(LongEdge(1)), RidgeFar As Vertex = RoofPointToVertex(Ridges(n)(1))
            BothAngles(0) = ShortEdge
            BothAngles(1) = LongEdge
            SurfaceNum = GetSurfaceWithAllEdges(BothAngles, StartingRoofNum)
            If RenderObject_RoofApplyGableLogicGablizeL(RetMovePointsQueue, RetAddPointsQueue, RetAddSurfaceQueue, RetDelSurfaceQueue, RetFixedPointsQueue, SurfaceNum, Commons(n), ShortVertex, Ridges(n), Ridges(n), LongVertex, ShortEdge, LongEdge, RoofPoly.Vertices, ShortVertex, RidgeFar, StartingRoofNum, ScenarioNum, NumScenariosToSkip, False) Then
                Return SurfaceNum
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' A ridge end whose two angle edges both run back along the ridge is where valleys meet it,
    ''' and it keeps its place: its vertex goes on the fixed queue, so RenderObject_RoofFixAllLinkedVertices
    ''' drops any queued move of it and the move linked to that. After the backward or the
    ''' opposite-angles solver has changed surface SurfaceNum, only the ends on that surface are
    ''' checked; with -1 all are.
    ''' </summary>
    Private Sub RenderObject_RoofApplyGableLogicRidgeTwoAnglesInside(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface, ByVal AfterBackward As Boolean, ByVal AfterOppositeAngles As Boolean, ByRef RetMovePointsQueue(,) As MovePointQueueType, ByRef RetFixedPointsQueue() As Vertex, ByVal SurfaceNum As Short)
        Dim NumEnds As Short, Ridges(0) As EdgeType, Angles(2, 0) As EdgeType, Commons(0) As Vertex
        RenderObject_RoofGetGableLogicRidgeTwoAngles(StartingRoofNum, RoofPoly, False, NumEnds, Ridges, Angles, Commons)
        For n As Integer = 1 To NumEnds
            Dim Common As Vertex = Commons(n)
            If SurfaceNum = -1 OrElse Surfaces(SurfaceNum).Vertices.Any(Function(v) MATH_PointsEqual(v, Common, True)) Then
                RenderObject_RoofAddPointsToFixedQueue(RetFixedPointsQueue, Commons(n), Commons(n))
            End If
        Next
    End Sub
End Class
