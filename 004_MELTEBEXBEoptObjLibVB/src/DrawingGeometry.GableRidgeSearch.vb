Option Strict Off
Option Explicit On

Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region "Private Subroutines"

    ''' <summary>
    ''' Matches are stored from index 1 up to RetNumRidgeTwoAngles, and slot 0 is left as a
    ''' placeholder. Only vertices with exactly four connected edges, two of them ridges, can match.
    ''' </summary>
    Private Sub RenderObject_RoofGetGableLogicTwoRidgesTwoOppositeAngles(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface, _
                                                                         ByRef RetNumRidgeTwoAngles As Short, ByRef RetMainRidgeEdge() As EdgeType, ByRef RetSecondaryRidgeEdge() As EdgeType, _
                                                                         ByRef RetForwardAngleEdge() As EdgeType, ByRef RetBackAngleEdge() As EdgeType, ByRef RetCommonVertex() As Tessellation.Vertex)

        '-----------------------------------------------------------
        ' Get the two ridge lines which share one common point (opposite two angles)
        ' Returns in RetNumRidgeTwoAngles.  If zero, there were none.
        ' Can tell if ridge lines share one common point by comparing the two angles.
        '   RetMainRidgeEdge(x) and RetSecondaryRidgeEdge(X) are the two ridges
        '   RetForwardAngleEdge(x) and RetBackAngleEdge(x) are the two angles
        'RetCommonVertex(x) is the common vertex

        Dim i, j As Integer
        Dim RoofEdgeNumVertices As Short
        Dim RoofEdgeUsingOneUnit(0) As EdgeType
        Dim PointFoundInVertices As Boolean
        Dim UniqueVertices() As Tessellation.Vertex
        Dim ii As Integer
        Dim NumHouseEdgesEqualsFour As Integer
        Dim EdgesHaveCommonVertex(2) As Short
        Dim FirstAnglePoint(2), SecondAnglePoint(2) As Short
        Dim EdgesShareCommonPoint As Boolean
        Dim PreviousEdgesIsRidgeLine(2) As Boolean
        Dim ii_temp As Integer
        Dim ForwardAngleEdge As EdgeType = New EdgeType
        Dim BackAngleEdge As EdgeType = New EdgeType
        Dim RidgeLine1, RidgeLine2 As EdgeType
        Dim RidgeEndPoint, AnglePoint1, AnglePoint2 As Tessellation.Vertex

        RetNumRidgeTwoAngles = 0

        ' Slot 0 is a placeholder and the search starts at 1. A vertex shared by several surfaces
        ' is analysed only once.
        ReDim UniqueVertices(0)
        ReDim RetMainRidgeEdge(0)
        ReDim RetSecondaryRidgeEdge(0)
        ReDim RetCommonVertex(0)

        For i = StartingRoofNum To NumSurfaces - 1
            With Surfaces(i)
                For j = 0 To .NumVertices - 1
                    'Check if a point is already added
                    PointFoundInVertices = False
                    For ii = 1 To UBound(UniqueVertices)
                        If MATH_PointsEqual(UniqueVertices(ii), .Vertices(j), True) Then
                            PointFoundInVertices = True
                            Exit For
                        End If
                    Next
                    If PointFoundInVertices = False Then
                        ' Only interior vertices are analysed. Vertices on the RoofPoly outline
                        ' are never added to UniqueVertices, so they are tested again each time
                        ' they recur.
                        If VertexIsOnOutterPolygon(.Vertices(j), RoofPoly.Vertices, False) = False Then
                            GetEdgesConnectedToVertex(.Vertices(j), StartingRoofNum, RoofEdgeNumVertices, RoofEdgeUsingOneUnit)
                            'We're looking for two ridge-lines which share one common point (opposite two angles)
                            If RoofEdgeNumVertices = 4 Then
                                NumHouseEdgesEqualsFour = 0
                                For ii = 1 To RoofEdgeNumVertices
                                    If RenderObject_RoofIsEdgeRidge(RoofEdgeUsingOneUnit(ii)) Then
                                        ' A third ridge resets the count to 0 and ends the scan,
                                        ' so the vertex is rejected. The check comes before the
                                        ' increment, so exactly two ridges are needed to pass, and
                                        ' EdgesHaveCommonVertex uses only slots 1 and 2.
                                        If NumHouseEdgesEqualsFour >= 2 Then
                                            NumHouseEdgesEqualsFour = 0
                                            Exit For
                                        End If
                                        NumHouseEdgesEqualsFour = NumHouseEdgesEqualsFour + 1
                                        EdgesHaveCommonVertex(NumHouseEdgesEqualsFour) = ii
                                        ' FirstAnglePoint(n) indexes the end of ridge n that lies
                                        ' at this vertex, and SecondAnglePoint(n) its far end.
                                        If MATH_PointsEqual(.Vertices(j), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)), True) Then
                                            'Get the first point = AnglePoint1(NumHouseEdgesEqualsFour), second point = AnglePoint2(NumHouseEdgesEqualsFour). The common point (which is .Vertices(j)) does not matter
                                            FirstAnglePoint(NumHouseEdgesEqualsFour) = 0
                                            SecondAnglePoint(NumHouseEdgesEqualsFour) = 1
                                        Else
                                            'Get the first point = AnglePoint1(NumHouseEdgesEqualsFour), second point = AnglePoint2(NumHouseEdgesEqualsFour). The common point (which is .Vertices(j) does not matter
                                            FirstAnglePoint(NumHouseEdgesEqualsFour) = 1
                                            SecondAnglePoint(NumHouseEdgesEqualsFour) = 0
                                        End If
                                    End If
                                Next
                                If NumHouseEdgesEqualsFour = 2 Then
                                    ' The ridge whose two ends have equal Y, for example
                                    ' (0,5,0)-(4,5,0), becomes the main ridge. If the first ridge
                                    ' fails this test, the second is taken without checking its Y.
                                    If RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(1))(0).Y = RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(1))(1).Y Then
                                        RidgeLine1 = RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(1)).EdgeTypeDeepCopy()
                                        RidgeLine2 = RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(2)).EdgeTypeDeepCopy()
                                    Else
                                        RidgeLine1 = RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(2)).EdgeTypeDeepCopy()
                                        RidgeLine2 = RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(1)).EdgeTypeDeepCopy()
                                    End If
                                    ' RidgeEndPoint is the far end of the main ridge. Together
                                    ' with the vertex it sets the reference direction for the
                                    ' forward tests.
                                    If MATH_PointsEqual(.Vertices(j), RoofPointToVertex(RidgeLine1(0)), True) Then
                                        RidgeEndPoint = RoofPointToVertex(RidgeLine1(1))
                                    Else
                                        RidgeEndPoint = RoofPointToVertex(RidgeLine1(0))
                                    End If

                                    EdgesShareCommonPoint = False
                                    ii_temp = 0
                                    ' The two non-ridge edges fill slots 1 and 2 of
                                    ' PreviousEdgesIsRidgeLine in edge order.
                                    For ii = 1 To RoofEdgeNumVertices
                                        'Don't include the edges we already checked above (RidgeLine1 and RidgeLine2)
                                        If ii <> EdgesHaveCommonVertex(1) AndAlso ii <> EdgesHaveCommonVertex(2) Then
                                            ii_temp = ii_temp + 1
                                            If MATH_PointsEqual(.Vertices(j), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)), True) Then
                                                ' The edge is passed so that it starts at the common
                                                ' vertex. The reference direction runs from the main
                                                ' ridge's far end to the vertex.
                                                PreviousEdgesIsRidgeLine(ii_temp) = RenderObject_RoofIsEdgeAngleForward(RidgeEndPoint, .Vertices(j), _
                                                                                                                        RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(1)))
                                            Else    'connected from below
                                                PreviousEdgesIsRidgeLine(ii_temp) = RenderObject_RoofIsEdgeAngleForward(RidgeEndPoint, .Vertices(j), _
                                                                                                                        RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(1)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)))
                                            End If
                                            ' If both edges test the same way, one of these
                                            ' variables keeps its value from an earlier vertex.
                                            ' The check below rejects that case before either is
                                            ' used.
                                            If PreviousEdgesIsRidgeLine(ii_temp) = True Then
                                                ForwardAngleEdge = RoofEdgeUsingOneUnit(ii)
                                            Else
                                                BackAngleEdge = RoofEdgeUsingOneUnit(ii)
                                            End If
                                        End If
                                    Next

                                    ' Exactly one of the two remaining edges must test forward and
                                    ' the other back. If both test the same way, the vertex is
                                    ' rejected.
                                    If (PreviousEdgesIsRidgeLine(1) = True And PreviousEdgesIsRidgeLine(2) = False) _
                                        Or (PreviousEdgesIsRidgeLine(1) = False And PreviousEdgesIsRidgeLine(2) = True) Then
                                        EdgesShareCommonPoint = True
                                    End If
                                    If EdgesShareCommonPoint = True Then
                                        'Get the far point of each angle
                                        If MATH_PointsEqual(.Vertices(j), RoofPointToVertex(ForwardAngleEdge(0)), True) Then
                                            AnglePoint1 = RoofPointToVertex(ForwardAngleEdge(1))
                                        Else
                                            AnglePoint1 = RoofPointToVertex(ForwardAngleEdge(0))
                                        End If
                                        If MATH_PointsEqual(.Vertices(j), RoofPointToVertex(BackAngleEdge(0)), True) Then
                                            AnglePoint2 = RoofPointToVertex(BackAngleEdge(1))
                                        Else
                                            AnglePoint2 = RoofPointToVertex(BackAngleEdge(0))
                                        End If

                                        ' Pairs whose angle edges end at the same Y are not
                                        ' reported.
                                        If AnglePoint2.y <> AnglePoint1.y Then
                                            RetNumRidgeTwoAngles = RetNumRidgeTwoAngles + 1
                                            'Increase the array size:
                                            ReDim Preserve RetMainRidgeEdge(RetNumRidgeTwoAngles)
                                            ReDim Preserve RetSecondaryRidgeEdge(RetNumRidgeTwoAngles)
                                            ReDim Preserve RetForwardAngleEdge(RetNumRidgeTwoAngles)
                                            ReDim Preserve RetBackAngleEdge(RetNumRidgeTwoAngles)
                                            ReDim Preserve RetCommonVertex(RetNumRidgeTwoAngles)
                                            'Copy over the info
                                            RetMainRidgeEdge(RetNumRidgeTwoAngles) = RidgeLine1.EdgeTypeDeepCopy()
                                            RetSecondaryRidgeEdge(RetNumRidgeTwoAngles) = RidgeLine2.EdgeTypeDeepCopy()
                                            RetForwardAngleEdge(RetNumRidgeTwoAngles) = ForwardAngleEdge.EdgeTypeDeepCopy()
                                            RetBackAngleEdge(RetNumRidgeTwoAngles) = BackAngleEdge.EdgeTypeDeepCopy()
                                            ' This is the first ridge's stored end at the vertex,
                                            ' not .Vertices(j) itself. The two are equal only
                                            ' within MATH_PointsEqual's tolerance.
                                            RetCommonVertex(RetNumRidgeTwoAngles) = RoofPointToVertex(RoofEdgeUsingOneUnit(EdgesHaveCommonVertex(1))(FirstAnglePoint(1)))
                                        End If

                                    End If
                                End If
                            End If
                            ReDim Preserve UniqueVertices(UBound(UniqueVertices) + 1)
                            UniqueVertices(UBound(UniqueVertices)) = .Vertices(j)
                        End If
                    End If
                Next
            End With
        Next

    End Sub

    Private Sub RenderObject_RoofGetGableLogicRidgeTwoAngles(ByVal StartingRoofNum As Integer, ByRef RoofPoly As Surface, ByRef AnglesShouldBeOppositeRidge As Boolean, _
                                                             ByRef RetNumRidgeTwoAngles As Short, ByRef RetRidgeEdge() As EdgeType, ByRef RetAngleEdges(,) As EdgeType, ByRef RetCommonVertex() As Tessellation.Vertex)

        '-----------------------------------------------------------
        ' Get the ridge line with two angle lines (coming into a common point/rafter point).
        '   RetRidgeEdge(X) is the ridge that contains the two angles
        '   RetAngleEdges are the two angles that lie on the ridge
        '   AnglesShouldBeOppositeRidge = Return two sets of ridges with opposite angles
        '                               = Return one set of ridges with angles on the same side
        ' Returns in RetNumRidgeTwoAngles.  If zero, there were none.
        'RetCommonVertex(X) is the common vertex

        Dim i, j As Integer
        Dim RoofEdgeNumVertices As Short
        Dim RoofEdgeUsingOneUnit(0) As EdgeType
        Dim PointFoundInVertices As Boolean
        Dim UniqueVertices() As Tessellation.Vertex
        Dim ii As Integer
        Dim CommonDirectionRidgeLineExists As Boolean
        Dim RidgeLineIndex As Integer
        Dim FirstAnglePoint As Integer
        Dim SecondAnglePoint As Integer
        Dim iii As Integer
        Dim EdgeIsAngleForward As Boolean
        Dim TwoAnglesAreAbreast As Boolean

        RetNumRidgeTwoAngles = 0

        ReDim UniqueVertices(0)
        ReDim RetRidgeEdge(0)
        ' ReDim Preserve can resize only the last dimension. So the match number is the second
        ' index, and the angle slot (1 or 2) is the first.
        ReDim RetAngleEdges(2, 0)
        ReDim RetCommonVertex(0)

        For i = StartingRoofNum To NumSurfaces() - 1
            With Surfaces(i)
                For j = 0 To .NumVertices - 1
                    'Check if a point is already added
                    PointFoundInVertices = False
                    For ii = 1 To UBound(UniqueVertices)
                        If MATH_PointsEqual(UniqueVertices(ii), .Vertices(j), True) Then
                            PointFoundInVertices = True
                            Exit For
                        End If
                    Next
                    If PointFoundInVertices = False Then
                        If VertexIsOnOutterPolygon(.Vertices(j), RoofPoly.Vertices, False) = False Then
                            GetEdgesConnectedToVertex(.Vertices(j), StartingRoofNum, RoofEdgeNumVertices, RoofEdgeUsingOneUnit)
                            'We're looking for a ridgeline which is going in one direction, has two angles in another direction (both in the same direction)
                            'We need to find the angle that is in the opposite direction of the two angles
                            If RoofEdgeNumVertices = 3 Then
                                CommonDirectionRidgeLineExists = False
                                For ii = 1 To RoofEdgeNumVertices
                                    If RenderObject_RoofIsEdgeRidge(RoofEdgeUsingOneUnit(ii)) Then
                                        ' A second ridge at the vertex rules out the one-ridge
                                        ' case, so the vertex is dropped.
                                        If CommonDirectionRidgeLineExists = True Then
                                            'Then it's not possible to have this situation with one ridge line with two angles, there must be two ridge lines in this situation
                                            CommonDirectionRidgeLineExists = False
                                            Exit For
                                        End If
                                        CommonDirectionRidgeLineExists = True
                                        RidgeLineIndex = ii
                                        'Save the ridge line (if the end point of ridge line is the common point with the angle)
                                        If MATH_PointsEqual(.Vertices(j), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)), True) Then
                                            ' FirstAnglePoint is the index of the ridge's end at
                                            ' this vertex. SecondAnglePoint is its far end.
                                            FirstAnglePoint = 0
                                            SecondAnglePoint = 1
                                        Else
                                            FirstAnglePoint = 1
                                            SecondAnglePoint = 0
                                        End If
                                    End If
                                Next
                                'Get the ridge line if the two angles are traveling in the same direction
                                If CommonDirectionRidgeLineExists = True Then
                                    TwoAnglesAreAbreast = True
                                    For ii = 1 To RoofEdgeNumVertices
                                        If ii <> RidgeLineIndex Then
                                            ' Each angle edge is oriented to start at the common
                                            ' vertex. Forward is judged against the direction from
                                            ' the ridge's far end toward that vertex.
                                            If MATH_PointsEqual(RoofPointToVertex(RoofEdgeUsingOneUnit(RidgeLineIndex)(FirstAnglePoint)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)), True) Then
                                                EdgeIsAngleForward = RenderObject_RoofIsEdgeAngleForward(RoofPointToVertex(RoofEdgeUsingOneUnit(RidgeLineIndex)(SecondAnglePoint)), RoofPointToVertex(RoofEdgeUsingOneUnit(RidgeLineIndex)(FirstAnglePoint)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(1)))
                                            Else
                                                EdgeIsAngleForward = RenderObject_RoofIsEdgeAngleForward(RoofPointToVertex(RoofEdgeUsingOneUnit(RidgeLineIndex)(SecondAnglePoint)), RoofPointToVertex(RoofEdgeUsingOneUnit(RidgeLineIndex)(FirstAnglePoint)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(1)), RoofPointToVertex(RoofEdgeUsingOneUnit(ii)(0)))
                                            End If
                                            ' With AnglesShouldBeOppositeRidge True, both
                                            ' non-ridge edges must test forward. With it False,
                                            ' both must test not forward. One edge failing rejects
                                            ' the vertex.
                                            If (AnglesShouldBeOppositeRidge = True And EdgeIsAngleForward = False) Or (AnglesShouldBeOppositeRidge = False And EdgeIsAngleForward = True) Then
                                                TwoAnglesAreAbreast = False
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If TwoAnglesAreAbreast = True Then
                                        RetNumRidgeTwoAngles = RetNumRidgeTwoAngles + 1
                                        'Increase the array size:
                                        ReDim Preserve RetRidgeEdge(RetNumRidgeTwoAngles)
                                        ReDim Preserve RetAngleEdges(2, RetNumRidgeTwoAngles)
                                        ReDim Preserve RetCommonVertex(RetNumRidgeTwoAngles)
                                        'Copy over the info
                                        RetRidgeEdge(RetNumRidgeTwoAngles) = RoofEdgeUsingOneUnit(RidgeLineIndex)
                                        ' iii fills angle slots 1 and 2 in the order the edges
                                        ' were returned.
                                        iii = 0
                                        For ii = 1 To RoofEdgeNumVertices
                                            If ii <> RidgeLineIndex Then
                                                iii = iii + 1
                                                RetAngleEdges(iii, RetNumRidgeTwoAngles) = RoofEdgeUsingOneUnit(ii)
                                            End If
                                        Next
                                        RetCommonVertex(RetNumRidgeTwoAngles) = RoofPointToVertex(RoofEdgeUsingOneUnit(RidgeLineIndex)(FirstAnglePoint))
                                    End If
                                End If
                            End If
                            ReDim Preserve UniqueVertices(UBound(UniqueVertices) + 1)
                            UniqueVertices(UBound(UniqueVertices)) = .Vertices(j)
                        End If
                    End If
                Next
            End With
        Next

    End Sub

    ''' <summary>
    ''' Fixedness spreads through linked move pairs. With fixed A and pairs (A,B) and (B,C), B
    ''' becomes fixed, then C, and both pairs leave MovePointsQueue. Pairs never reached from a
    ''' fixed point stay queued.
    ''' </summary>
    Private Sub RenderObject_RoofFixAllLinkedVertices(ByRef FixedPointsQueue() As Tessellation.Vertex, ByRef MovePointsQueue(,) As MovePointQueueType, ByRef AddPointsQueue() As AddPointQueueType, _
                                                       ByRef AddSurfacesQueue() As AddSurfaceQueueType, ByRef DelSurfacesQueue() As Integer)

        '-----------------------------------------------------------
        'Take in a set of fixed points (Q) and move a set of moving points (R), adding the fixed point if the distance between the two are large enough (only go to a single unit)
        'Fix up all the moving points based on the moving and fixed point linked to it.
        'For through any single surface, it just needs one moving point and one fixed point

        Dim PointFixed() As Tessellation.Vertex
        Dim PointFixedDone As Boolean
        Dim i, j, k As Integer

        'Assign arrays then keep going
        ReDim PointFixed(FixedPointsQueue.Length() - 1)
        ' PointFixed keeps only the fixed points passed in. The trimming of the add queues below
        ' uses these, not the points added by propagation.
        Array.Copy(FixedPointsQueue, PointFixed, FixedPointsQueue.Length)

        'Modify the MovePointQueue points to be the same point as a variable direct copy of the FixedPointsQueue
        PointFixedDone = True
        ' Each match changes both queues, so the scan restarts from the first fixed point. The
        ' loop ends after a full pass with no match. It always ends, because every match removes
        ' one pair.
        Do While PointFixedDone = True
            PointFixedDone = False
            For i = 1 To UBound(FixedPointsQueue)
                For j = 1 To UBound(MovePointsQueue, 2)
                    If MATH_PointsEqual(FixedPointsQueue(i), RoofPointToVertex(MovePointsQueue(0, j).Qedge(0)), True) Then
                        PointFixedDone = True
                        'Add VariableDirectCopy(MovePointQueue(j)) to VariableDirectCopy(FixedPointQueue(i))
                        ReDim Preserve FixedPointsQueue(UBound(FixedPointsQueue) + 1)
                        ' Only Qedge(0) of each row is compared. The opposite row's point is the
                        ' one that becomes fixed.
                        FixedPointsQueue(UBound(FixedPointsQueue)) = RoofPointToVertex(MovePointsQueue(1, j).Qedge(0))
                    ElseIf MATH_PointsEqual(FixedPointsQueue(i), RoofPointToVertex(MovePointsQueue(1, j).Qedge(0)), True) Then
                        PointFixedDone = True
                        'Add VariableDirectCopy(MovePointQueue(j)) to VariableDirectCopy(FixedPointQueue(i))
                        ReDim Preserve FixedPointsQueue(UBound(FixedPointsQueue) + 1)
                        FixedPointsQueue(UBound(FixedPointsQueue)) = RoofPointToVertex(MovePointsQueue(0, j).Qedge(0))
                    End If
                    If PointFixedDone = True Then
                        'Reduce the Array Size
                        For k = j To UBound(MovePointsQueue, 2) - 1
                            MovePointsQueue(0, k) = MovePointsQueue(0, k + 1)
                            MovePointsQueue(1, k) = MovePointsQueue(1, k + 1)
                        Next
                        ' Only the pair dimension shrinks. Rows 0 and 1 are the two linked points
                        ' of each pair.
                        ReDim Preserve MovePointsQueue(1, UBound(MovePointsQueue, 2) - 1)
                        Exit For
                    End If
                Next
                If PointFixedDone = True Then Exit For
            Next
        Loop

        'If the number of Array elements = 1, return the empty arrays
        If UBound(MovePointsQueue, 2) = 0 Then
            ReDim AddPointsQueue(0)
            ReDim AddSurfacesQueue(0)
            ReDim DelSurfacesQueue(0)
            Exit Sub
        End If

        'Reduce the AddPointsQueue
        For i = 1 To UBound(PointFixed)
            ' At most one add-point entry is removed per fixed point, because the loop exits after
            ' the first edge that starts or ends at it.
            For j = 1 To UBound(AddPointsQueue)
                PointFixedDone = False
                If MATH_PointsEqual(PointFixed(i), RoofPointToVertex(AddPointsQueue(j).Qedge(0)), True) Then
                    PointFixedDone = True
                ElseIf MATH_PointsEqual(PointFixed(i), RoofPointToVertex(AddPointsQueue(j).Qedge(1)), True) Then
                    PointFixedDone = True
                End If
                If PointFixedDone = True Then
                    For k = j To UBound(AddPointsQueue) - 1
                        AddPointsQueue(k) = AddPointsQueue(k + 1)
                    Next
                    ReDim Preserve AddPointsQueue(UBound(AddPointsQueue) - 1)
                    Exit For
                End If
            Next
        Next

        'Reduce the AddSurfacesQueue
        For i = 1 To UBound(PointFixed)
            For j = 1 To UBound(AddSurfacesQueue)
                ' The For bound was fixed when the loop began. After removals shrink the array,
                ' this guard stops reads past its end.
                If j > UBound(AddSurfacesQueue) Then Exit For
                'Remove the surface if it touches any fixed point
                If MATH_PointsEqual(PointFixed(i), AddSurfacesQueue(j).QcommonVertex, True) Then
                    For k = j To UBound(AddSurfacesQueue) - 1
                        AddSurfacesQueue(k) = AddSurfacesQueue(k + 1)
                    Next
                    ReDim Preserve AddSurfacesQueue(UBound(AddSurfacesQueue) - 1)
                    j = j - 1
                End If
            Next
        Next

    End Sub

    Private Sub RenderObject_RoofAddSurfaceToDelQueue(ByRef DelSurfaceQueue() As Integer, ByRef SurfaceNum As Short)

        ' Appends without checking for duplicates. Slot 0 stays a placeholder.
        ReDim Preserve DelSurfaceQueue(UBound(DelSurfaceQueue) + 1)
        DelSurfaceQueue(UBound(DelSurfaceQueue)) = SurfaceNum

    End Sub

    Private Sub RenderObject_RoofAddSurfaceToAddQueue(ByRef AddSurfaceQueue() As AddSurfaceQueueType, ByRef Vertices() As Tessellation.Vertex, ByRef SurfaceNum As Short, ByRef GablizeSurface As Boolean, ByRef CommonVertex As Tessellation.Vertex)

        'Adds a surface to the AddSruface Queue

        'Replace the Vertices of the current Surface and assign it to a new object in the Queue
        ReDim Preserve AddSurfaceQueue(UBound(AddSurfaceQueue) + 1)
        ' The surface is cloned from Surfaces(SurfaceNum) so it keeps that surface's other
        ' settings. Only its vertices are replaced below.
        AddSurfaceQueue(UBound(AddSurfaceQueue)).Qsurface = Surfaces(SurfaceNum).DeepClone()

        'Set the common vertex
        AddSurfaceQueue(UBound(AddSurfaceQueue)).QcommonVertex = CommonVertex

        With AddSurfaceQueue(UBound(AddSurfaceQueue)).Qsurface
            ' Vertices is 0-based here, unlike the queues. An upper bound of 3 gives 4 vertices,
            ' all copied.
            .NumVertices = UBound(Vertices) + 1
            ReDim .Vertices(.NumVertices - 1)
            Array.Copy(Vertices, .Vertices, Vertices.Length)
        End With

        'Gablize the surface if necessary
        If GablizeSurface = True Then
            RenderObject_RoofGablizeSurface(AddSurfaceQueue(UBound(AddSurfaceQueue)).Qsurface)
        Else
            ' A surface that is not gablized is forced to clockwise order.
            If MATH_PolygonIsClockwise(AddSurfaceQueue(UBound(AddSurfaceQueue)).Qsurface.Vertices) = False Then MATH_ReversePolygon(AddSurfaceQueue(UBound(AddSurfaceQueue)).Qsurface.Vertices)
        End If

    End Sub

    Private Sub RenderObject_RoofAddPointToAddQueue(ByRef AddPointsQueue() As AddPointQueueType, ByRef EdgePoint1 As Tessellation.Vertex, ByRef EdgePoint2 As Tessellation.Vertex, ByRef NewPoint As Tessellation.Vertex)

        ReDim Preserve AddPointsQueue(UBound(AddPointsQueue) + 1)
        ' The new slot may have no edge yet, so one is created before both of its ends are
        ' written.
        If AddPointsQueue(UBound(AddPointsQueue)).Qedge Is Nothing Then AddPointsQueue(UBound(AddPointsQueue)).Qedge = New EdgeType
        With AddPointsQueue(UBound(AddPointsQueue))
            .Qedge(0) = VertexToRoofPoint(EdgePoint1)
            .Qedge(1) = VertexToRoofPoint(EdgePoint2)
            .Qpoint = NewPoint
        End With

    End Sub
    Private Sub RenderObject_RoofAddPointToMoveQueue(ByRef MovePointsQueue(,) As MovePointQueueType, ByRef FromPoint As Tessellation.Vertex, ByRef ToPoint As Tessellation.Vertex, Optional ByRef ApplyOnlyToSurfaceNum As Short = -1)

        'Instantiate this variable - these values will be ignored by the sub if they are outside of the surface range
        Dim PointVertex As Tessellation.Vertex
        PointVertex.x = -99999
        PointVertex.y = -99999
        PointVertex.z = -99999
        ' The same sentinel vertex is passed as both points of the second pair, so only FromPoint
        ' to ToPoint is a real move. ApplyOnlyToSurfaceNum is passed on unchanged.
        RenderObject_RoofAddPointsToMoveQueue(MovePointsQueue, FromPoint, ToPoint, PointVertex, PointVertex, ApplyOnlyToSurfaceNum)

    End Sub

#End Region

End Class
