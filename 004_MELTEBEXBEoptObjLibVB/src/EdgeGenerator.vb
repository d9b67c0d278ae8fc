''' <summary>
''' Traces line segments for an axis-aligned polygon by shrinking it inward 0.1 per pass, with each
''' vertex moving diagonally, and recording each vertex's path and the lines where vertices meet.
''' Polygons sit on a 1-based stack and only the top one moves. After each pass, GetCurrentEventType
''' finds either a zero-length edge, where ProcessEdgeEvent merges vertices or pops a finished
''' polygon, or a vertex touching another edge, where ProcessSplitEvent cuts off and pushes a new
''' polygon. VerticesOrig holds where each vertex's current trace began and is reset once AddEdge
''' emits that trace. Every vertex change must be followed by UpdatePolygonStepDirections.
''' </summary>
Friend Class EdgeGenerator
    Implements IEdgeGenerator

    ''' <summary>
    ''' Returns the segments for roofVertices, treated as a closed ring in which the last vertex
    ''' joins the first. Example: a 10 by 10 square shrinks to its centre after 50 passes and yields
    ''' four segments, one from each corner to (5,5).
    ''' </summary>
    Private Function IEdgeGenerator_GetRoofEdges(ByVal roofVertices() As RoofPoint) As EdgeType() Implements IEdgeGenerator.GetRoofEdges
        ' Edges always carries one trailing empty slot; AddEdge fills it and then appends the next
        ' one, and the slot is trimmed before returning.
        Dim Edges(0) As EdgeType
        Edges(0) = New EdgeType


        Dim NumPolygons As Integer
        ' AllPolygons is used from index 1 and slot 0 stays unused, so NumPolygons is both the
        ' count and the index of the top polygon.
        Dim AllPolygons(1) As Polygon

        NumPolygons = 1

        AllPolygons(1) = New Polygon()
        AllPolygons(1).NumVertices = roofVertices.GetUpperBound(0) + 1
        ' Vertices and VerticesOrig start as separate copies of the input, so moving Vertices
        ' leaves the starting points and the caller's points untouched.
        AllPolygons(1).Vertices = CopyArray(roofVertices)
        AllPolygons(1).VerticesOrig = CopyArray(roofVertices)
        ' Drops straight-through points, puts the ring in the orientation PolygonIsClockwise
        ' accepts, and fills StepX/StepY before the first move.
        UpdatePolygonStepDirections(AllPolygons(1), True)

        ' Runs until every polygon on the stack has collapsed; each pass advances only the top
        ' polygon by one step.
        Do While NumPolygons > 0

            Dim CurrPoly As Polygon = AllPolygons(NumPolygons)
            Dim k As Integer
            With CurrPoly
                For k = 0 To .NumVertices - 1
                    ' Each vertex moves 0.1 along its step direction, so a vertex at (0,10) with
                    ' step (1,-1) goes to (0.1,9.9). Rounding to one decimal keeps coordinates on
                    ' a 0.1 grid, so the exact equality tests in the event checks can match.
                    .Vertices(k).X = Math.Round(.Vertices(k).X + 0.1 * .StepX(k), 1)
                    .Vertices(k).Y = Math.Round(.Vertices(k).Y + 0.1 * .StepY(k), 1)
                Next k
            End With


            Dim CurrEvent As CurrEvent
            ' Handles every event present after this move before moving again. Handlers may push
            ' or pop polygons, so each check re-reads the current top, and after a split the newly
            ' pushed polygon is processed first.
            Do
                CurrEvent = GetCurrentEventType(AllPolygons(NumPolygons))

                If CurrEvent.EventType = EventTypeEnum.EdgeEvent Then
                    ProcessEdgeEvent(AllPolygons, NumPolygons, Edges, CurrEvent)
                ElseIf CurrEvent.EventType = EventTypeEnum.SplitEvent Then
                    ProcessSplitEvent(AllPolygons, NumPolygons, Edges, CurrEvent)
                ElseIf CurrEvent.EventType = EventTypeEnum.NoEvent Then
                    ' Nothing coincides at this step, so control returns to the outer loop to move
                    ' the top polygon again.
                    Exit Do
                End If

            Loop While NumPolygons <> 0

            Dim i As Integer
            ' Prunes straight-through points that merges or splits may have left in any polygon on
            ' the stack.
            For i = 1 To NumPolygons
                RemoveExtraneousPoints(AllPolygons(i))
            Next i

        Loop

        ' Removes the trailing empty slot; when no segment was added, UBound is 0 and the result
        ' becomes an empty array.
        ReDim Preserve Edges(UBound(Edges) - 1)

        Return Edges

    End Function

    ''' <summary>
    ''' Steps depend on the incoming segment (previous to current) and the direction of the outgoing
    ''' one (current to next). Example: after reversal the square is (0,10),(10,10),(10,0),(0,0);
    ''' vertex (0,10) has its previous vertex "above" it (smaller Y) and its next to the right, so
    ''' it gets (1,-1) and moves inward.
    ''' </summary>
    Private Sub UpdatePolygonStepDirections(ByRef currPoly As Polygon, ByVal RemoveExtraneousPts As Boolean)

        ' ProcessEdgeEvent passes False because it performs its own targeted removal just before
        ' calling.
        If RemoveExtraneousPts Then RemoveExtraneousPoints(currPoly)

        ' ReversePolygon flips Vertices and VerticesOrig together, so each trace start stays
        ' paired with its vertex.
        If PolygonIsClockwise(currPoly) = False Then ReversePolygon(currPoly)

        ' These arrays are sized one past the last vertex, and entries never assigned below stay
        ' 0, so a vertex whose neighbours match no test does not move.
        ReDim currPoly.StepX(currPoly.NumVertices)
        ReDim currPoly.StepY(currPoly.NumVertices)
        Dim numVert As Integer = currPoly.NumVertices

        Dim vertexIndexNext As Integer
        Dim vertexIndexPrev As Integer
        Dim vertexIndexCurr As Integer

        For vertexIndexCurr = 0 To numVert - 1
            ' Adding numVert before Mod keeps the index non-negative, so vertex 0 wraps to the
            ' last vertex.
            vertexIndexPrev = ((vertexIndexCurr - 1 + numVert) Mod numVert)
            vertexIndexNext = ((vertexIndexCurr + 1) Mod numVert)

            ' Left/right of the previous vertex is tested first, so a horizontal incoming run is
            ' classified by X, and only then above/below. The inner tests then look at the next
            ' vertex on the other axis. Here "above" means a smaller Y.
            If VertexIsToRight(currPoly, vertexIndexCurr, vertexIndexPrev) Then
                If VertexIsAbove(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = -1
                    currPoly.StepY(vertexIndexCurr) = 1
                ElseIf VertexIsBelow(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = 1
                    currPoly.StepY(vertexIndexCurr) = 1
                End If
            ElseIf VertexIsToLeft(currPoly, vertexIndexCurr, vertexIndexPrev) Then
                If VertexIsAbove(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = -1
                    currPoly.StepY(vertexIndexCurr) = -1
                ElseIf VertexIsBelow(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = 1
                    currPoly.StepY(vertexIndexCurr) = -1
                End If
            ElseIf VertexIsAbove(currPoly, vertexIndexCurr, vertexIndexPrev) Then
                If VertexIsToRight(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = 1
                    currPoly.StepY(vertexIndexCurr) = -1
                ElseIf VertexIsToLeft(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = 1
                    currPoly.StepY(vertexIndexCurr) = 1
                End If
            ElseIf VertexIsBelow(currPoly, vertexIndexCurr, vertexIndexPrev) Then
                If VertexIsToRight(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = -1
                    currPoly.StepY(vertexIndexCurr) = -1
                ElseIf VertexIsToLeft(currPoly, vertexIndexCurr, vertexIndexNext) Then
                    currPoly.StepX(vertexIndexCurr) = -1
                    currPoly.StepY(vertexIndexCurr) = 1
                End If
            End If
        Next vertexIndexCurr
    End Sub

    ''' <summary>
    ''' Reports whether the vertex lies strictly inside a horizontal or vertical span from vertex n
    ''' to vertex n+2. When the vertex duplicates a neighbour, the span widens to n..n+3 so the
    ''' duplicate does not hide the flanking point. Example: in (0,0),(5,0),(10,0),(10,10),(0,10),
    ''' vertex 1 at (5,0) lies inside the span from index 0 to index 2, so the result is True.
    ''' </summary>
    Private Function EdgeThroughVertex(ByVal currPoly As Polygon, ByVal VertexNum As Integer) As Boolean

        Dim vertexIndexNext As Integer
        Dim IndexIncrement As Integer

        If currPoly.Vertices(VertexNum).IsEqual(currPoly.Vertices((VertexNum + 1) Mod currPoly.NumVertices)) OrElse _
           currPoly.Vertices(VertexNum).IsEqual(currPoly.Vertices(((VertexNum - 1 + currPoly.NumVertices) Mod currPoly.NumVertices))) Then
            IndexIncrement = 3
        Else
            IndexIncrement = 2
        End If

        For vertexIndexNext = 0 To currPoly.NumVertices - 1
            Dim vertexIndexFar As Integer
            vertexIndexFar = ((vertexIndexNext + IndexIncrement) Mod currPoly.NumVertices)

            ' Spans that start or end at the vertex itself are skipped, and the strict test
            ' (False) rejects spans that only touch it at an end.
            If vertexIndexNext <> VertexNum AndAlso vertexIndexFar <> VertexNum Then
                If VertexLiesOnEdge(currPoly.Vertices(VertexNum), currPoly.Vertices(vertexIndexNext), currPoly.Vertices(vertexIndexFar), False) Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' For every ring position at the vertex's coordinates, finds the nearest differing point
    ''' forward and backward and counts the segments that are vertical (same X, NumDown) versus not
    ''' (NumUp). Returns True when all counted segments are of one kind. For (5,0) between (0,0) and
    ''' (10,0), both neighbours differ in X, so NumUp is 2, NumDown is 0 and the result is True.
    ''' </summary>
    Private Function AllEdgesThroughVertexInSameDirection(ByVal currPoly As Polygon, ByVal VertexNum As Integer) As Boolean

        Dim iPrev As Integer
        Dim iNext As Integer
        Dim NumDown As Integer
        Dim NumUp As Integer

        For i As Integer = 0 To currPoly.NumVertices - 1
            If currPoly.Vertices(VertexNum).IsEqual(currPoly.Vertices(i)) Then
                iPrev = i
                ' iPrev walks forward and iNext walks backward. Positions equal to the point are
                ' skipped, so duplicates left by merging are not counted as segments.
                Do While currPoly.Vertices(iPrev).IsEqual(currPoly.Vertices(i))
                    iPrev = (iPrev + 1) Mod currPoly.NumVertices
                Loop
                iNext = i
                Do While currPoly.Vertices(iNext).IsEqual(currPoly.Vertices(i))
                    iNext = (iNext - 1 + currPoly.NumVertices) Mod currPoly.NumVertices
                Loop

                ' Only X equality is checked, so any segment that is not vertical counts toward
                ' NumUp.
                If currPoly.Vertices(i).X = currPoly.Vertices(iPrev).X Then
                    NumDown += 1
                Else
                    NumUp += 1
                End If
                If currPoly.Vertices(i).X = currPoly.Vertices(iNext).X Then
                    NumDown += 1
                Else
                    NumUp += 1
                End If

            End If
        Next


        ' Mixed counts mean the point turns a corner and must be kept.
        If NumDown = 0 OrElse NumUp = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Collects every index that passes both tests and removes them in one call, so indices stay
    ''' valid while scanning.
    ''' </summary>
    Private Sub RemoveExtraneousPoints(ByRef currPoly As Polygon)

        ' Slot 0 is unused, matching the 1-based list RemoveVertices expects; a UBound above 0
        ' means at least one index was collected.
        Dim vertexRemove(0) As Integer

        For i As Integer = 0 To currPoly.NumVertices - 1
            If EdgeThroughVertex(currPoly, i) AndAlso AllEdgesThroughVertexInSameDirection(currPoly, i) Then
                ReDim Preserve vertexRemove(UBound(vertexRemove) + 1)
                vertexRemove(UBound(vertexRemove)) = i
            End If
        Next

        If UBound(vertexRemove) > 0 Then
            RemoveVertices(currPoly, vertexRemove)
        End If

    End Sub

    ''' <summary>
    ''' Takes the cross product at each vertex (segment in, segment out) and counts positive turns
    ''' minus negative ones, ignoring straight ones. For a simple axis-aligned ring that difference
    ''' is +4 or -4, so its sign gives the orientation. The square (0,0),(10,0),(10,10),(0,10) gives
    ''' four positive turns, so the function returns False and the ring gets reversed.
    ''' </summary>
    Private Function PolygonIsClockwise(ByVal currPoly As Polygon) As Boolean

        Dim vertexIndexMid As Integer
        Dim vertexIndexFar As Integer
        Dim n As Integer


        For vertexIndexNext As Integer = 0 To currPoly.NumVertices - 1
            vertexIndexMid = ((vertexIndexNext + 1) Mod currPoly.NumVertices)
            vertexIndexFar = ((vertexIndexNext + 2) Mod currPoly.NumVertices)

            Dim crossProduct As Double
            crossProduct = (currPoly.Vertices(vertexIndexMid).X - currPoly.Vertices(vertexIndexNext).X) * _
                            (currPoly.Vertices(vertexIndexFar).Y - currPoly.Vertices(vertexIndexMid).Y)
            crossProduct = crossProduct - (currPoly.Vertices(vertexIndexMid).Y - currPoly.Vertices(vertexIndexNext).Y) * _
                            (currPoly.Vertices(vertexIndexFar).X - currPoly.Vertices(vertexIndexMid).X)

            If crossProduct < 0 Then
                n -= 1
            ElseIf crossProduct > 0 Then
                n += 1
            End If
        Next

        ' A count of zero, for example from a degenerate ring, is treated as already in the
        ' accepted orientation.
        If n > 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reads from copies of both arrays while writing in place, so no element is overwritten before
    ''' it is read. StepX/StepY are not touched, so steps must be rebuilt afterwards, as
    ''' UpdatePolygonStepDirections does.
    ''' </summary>
    Private Sub ReversePolygon(ByRef CurrPoly As Polygon)

        Dim i As Integer
        Dim verticesOrig(CurrPoly.NumVertices - 1) As RoofPoint
        Dim vertices(CurrPoly.NumVertices - 1) As RoofPoint

        vertices = CopyArray(CurrPoly.Vertices)
        verticesOrig = CopyArray(CurrPoly.VerticesOrig)

        For i = 0 To CurrPoly.NumVertices - 1
            CurrPoly.Vertices(i) = CopyRoofPoint(vertices(CurrPoly.NumVertices - i - 1))
            CurrPoly.VerticesOrig(i) = CopyRoofPoint(verticesOrig(CurrPoly.NumVertices - i - 1))
        Next

    End Sub

    ''' <summary>
    ''' These four helpers each compare a single coordinate with a strict test, so equal coordinates
    ''' answer False on both sides; "above" means compareVertex has the smaller Y.
    ''' </summary>
    Private Function VertexIsToRight(ByVal currPoly As Polygon, ByVal currVertex As Integer, ByVal compareVertex As Integer) As Boolean
        Return (currPoly.Vertices(compareVertex).X > currPoly.Vertices(currVertex).X)
    End Function

    Private Function VertexIsToLeft(ByVal currPoly As Polygon, ByVal currVertex As Integer, ByVal compareVertex As Integer) As Boolean
        Return (currPoly.Vertices(compareVertex).X < currPoly.Vertices(currVertex).X)
    End Function

    Private Function VertexIsAbove(ByVal currPoly As Polygon, ByVal currVertex As Integer, ByVal compareVertex As Integer) As Boolean
        Return (currPoly.Vertices(compareVertex).Y < currPoly.Vertices(currVertex).Y)
    End Function

    Private Function VertexIsBelow(ByVal currPoly As Polygon, ByVal currVertex As Integer, ByVal compareVertex As Integer) As Boolean
        Return (currPoly.Vertices(compareVertex).Y > currPoly.Vertices(currVertex).Y)
    End Function

    ''' <summary>
    ''' Zero-length edges take priority, and the first adjacent pair at the same point is returned
    ''' as an edge event. Otherwise vertices are tested in order for a split, and the scan stops at
    ''' the first confirmed hit. With no hit, ReturnCurrEvent stays NoEvent unless a fallback
    ''' candidate was stored while its type was 0.
    ''' </summary>
    Private Function GetCurrentEventType(ByRef currPoly As Polygon) As CurrEvent

        Dim j As Integer
        Dim ReturnCurrEvent As New CurrEvent
        ReturnCurrEvent.EventType = EventTypeEnum.NoEvent

        For i As Integer = 0 To currPoly.NumVertices - 1
            j = (i + 1) Mod currPoly.NumVertices
            If MathRoutines.MATH_GetLengthOfLine(currPoly.Vertices(i).X, currPoly.Vertices(i).Y, _
                                                 currPoly.Vertices(j).X, currPoly.Vertices(j).Y) = 0 Then
                ReturnCurrEvent.EventType = EventTypeEnum.EdgeEvent
                ReturnCurrEvent.EdgeEventStartingVertexNum = i
                Return ReturnCurrEvent
            End If

        Next

        For i As Integer = 0 To currPoly.NumVertices - 1
            If CheckSplitEventForVertex(i, currPoly, ReturnCurrEvent, True) Then
                Exit For
            End If
        Next

        Return ReturnCurrEvent

    End Function

    ''' <summary>
    ''' Looks for an edge that is not indexed next to the vertex and that the vertex touches,
    ''' endpoints included. A touch strictly inside the edge, or a touch at an endpoint that passes
    ''' the side test, returns True. With updateCurrEvent False it only answers the question and
    ''' leaves returnCurrEvent alone, which is how ProcessSplitEvent probes other vertices.
    ''' </summary>
    Private Function CheckSplitEventForVertex(ByVal VertexNum As Integer, ByVal currPoly As Polygon, ByRef returnCurrEvent As CurrEvent, ByVal updateCurrEvent As Boolean) As Boolean

        Dim j As Integer
        Dim vertexOnEdgeAndOnOtherSide As Boolean
        Dim foundEvent As New CurrEvent

        For EdgeVertex1 As Integer = 0 To currPoly.NumVertices - 1
            j = (EdgeVertex1 + 1) Mod currPoly.NumVertices

            If EdgeVertex1 <> VertexNum AndAlso j <> VertexNum Then
                If VertexLiesOnEdge(currPoly.Vertices(VertexNum), currPoly.Vertices(EdgeVertex1), currPoly.Vertices(j), True) Then
                    ' Vertex is on an edge.
                    If updateCurrEvent Then
                        ' foundEvent names the touching vertex, one of its neighbours, and the two
                        ' ends of the touched edge.
                        foundEvent.EventType = EventTypeEnum.SplitEvent
                        foundEvent.SplitEventVertexNum = VertexNum

                        ' Get the "other" vertex (the one not on the edge).
                        Dim nextVertex As Integer = (VertexNum + 1) Mod currPoly.NumVertices
                        Dim prevVertex As Integer = (VertexNum - 1 + currPoly.NumVertices) Mod currPoly.NumVertices

                        ' The chosen neighbour is the one whose segment from the vertex runs on
                        ' the same axis as the touched edge: for a vertical edge, the next vertex
                        ' if it shares X, otherwise the previous vertex.
                        If currPoly.Vertices(EdgeVertex1).X = currPoly.Vertices(j).X Then
                            ' Vertical line so we look in y.
                            If nextVertex <> VertexNum AndAlso currPoly.Vertices(nextVertex).X = currPoly.Vertices(VertexNum).X Then
                                foundEvent.SplitEventVertexNumOther = nextVertex
                            Else
                                foundEvent.SplitEventVertexNumOther = prevVertex
                            End If
                        Else
                            If nextVertex <> VertexNum AndAlso currPoly.Vertices(nextVertex).Y = currPoly.Vertices(VertexNum).Y Then
                                foundEvent.SplitEventVertexNumOther = nextVertex
                            Else
                                foundEvent.SplitEventVertexNumOther = prevVertex
                            End If
                        End If

                        foundEvent.SplitEventEdgeStartingVertexNum = EdgeVertex1
                        foundEvent.SplitEventEdgeEndingVertexNum = j

                        ' Stores the first candidate as a fallback only while no event type is set
                        ' (value 0), so later endpoint touches that fail the side test cannot
                        ' replace it.
                        If returnCurrEvent.EventType = 0 Then returnCurrEvent = foundEvent

                    End If

                    vertexOnEdgeAndOnOtherSide = False
                    ' For a touch at an endpoint, MATH_PointOnSameSide is called with the edge's
                    ' far end and the chosen neighbour; a False result sets the flag, so the
                    ' candidate is skipped and the scan moves on to the next edge.
                    If currPoly.Vertices(VertexNum).IsEqual(currPoly.Vertices(EdgeVertex1)) Then
                        ' If same vertex on both vertices, only a split event if the two vertices on the end
                        ' of the edge DO NOT lie on same side.
                        If Not MathRoutines.MATH_PointOnSameSide(currPoly.Vertices(VertexNum), currPoly.Vertices(j), currPoly.Vertices(foundEvent.SplitEventVertexNumOther)) Then
                            vertexOnEdgeAndOnOtherSide = True
                        End If
                    ElseIf currPoly.Vertices(VertexNum).IsEqual(currPoly.Vertices(j)) Then
                        ' If same vertex on both vertices, only a split event if the two vertices on the end
                        ' of the edge DO NOT lie on same side.
                        If Not MathRoutines.MATH_PointOnSameSide(currPoly.Vertices(VertexNum), currPoly.Vertices(EdgeVertex1), currPoly.Vertices(foundEvent.SplitEventVertexNumOther)) Then
                            vertexOnEdgeAndOnOtherSide = True
                        End If
                    End If

                    ' A touch strictly inside an edge reaches this point with the flag still
                    ' False, so it is accepted at once.
                    If Not vertexOnEdgeAndOnOtherSide Then
                        If updateCurrEvent Then returnCurrEvent = foundEvent
                        Return True
                    End If
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' True when any vertex other than the two given lies strictly inside the horizontal or
    ''' vertical segment between them; diagonal segments never match.
    ''' </summary>
    Private Function AnyOtherVertexLiesAlongEdge(ByVal currPoly As Polygon, ByVal Vnum1 As Integer, ByVal Vnum2 As Integer) As Boolean

        For i As Integer = 0 To currPoly.NumVertices - 1
            If i <> Vnum1 AndAlso i <> Vnum2 Then
                If VertexLiesOnEdge(currPoly.Vertices(i), currPoly.Vertices(Vnum1), currPoly.Vertices(Vnum2), False) Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Cuts the top polygon in two at the touch point. It chooses vertexNearDir, the vertex the
    ''' touching vertex is joined to, and vertexFarDir, where the cut-off ring begins. It then emits
    ''' segments, restarts traces, walks the ring into a new pushed polygon, removes the walked
    ''' vertices from the old one, and rebuilds steps for both. The cases are: a touch inside the
    ''' edge, a touch at an end that passes the side test, and a touch at the start or at the end
    ''' otherwise.
    ''' </summary>
    Private Sub ProcessSplitEvent(ByRef AllPolygons() As Polygon, ByRef NumPolygons As Integer, ByRef Edges() As EdgeType, ByRef SplitEvent As CurrEvent)

        Dim currPoly As Polygon = AllPolygons(NumPolygons)
        Dim vertexStart As Integer = SplitEvent.SplitEventVertexNum
        Dim vertexOther As Integer = SplitEvent.SplitEventVertexNumOther
        Dim vertexEdgeStart As Integer = SplitEvent.SplitEventEdgeStartingVertexNum
        Dim vertexEdgeEnd As Integer = SplitEvent.SplitEventEdgeEndingVertexNum
        Dim vertexNearDir As Integer
        Dim vertexFarDir As Integer

        ' Touch strictly inside the edge: the vertex sits at neither end of it.
        If Not currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeStart)) AndAlso _
           Not currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeEnd)) Then

            ' The edge end that itself touches another edge becomes the join. When both ends do,
            ' an extra vertex lying between the touching vertex and the edge start sends the join
            ' to the edge end instead. If neither end touches, the chosen neighbour is used, and
            ' the far side is whichever edge end MATH_IsBetweenPoints accepts.
            If CheckSplitEventForVertex(vertexEdgeStart, currPoly, SplitEvent, False) AndAlso _
               CheckSplitEventForVertex(vertexEdgeEnd, currPoly, SplitEvent, False) Then

                'Careful corner/edge intersection
                If AnyOtherVertexLiesAlongEdge(currPoly, vertexStart, vertexEdgeStart) Then
                    vertexNearDir = vertexEdgeEnd
                    vertexFarDir = vertexEdgeStart
                Else
                    vertexNearDir = vertexEdgeStart
                    vertexFarDir = vertexEdgeEnd
                End If
            ElseIf CheckSplitEventForVertex(vertexEdgeStart, currPoly, SplitEvent, False) Then
                vertexNearDir = vertexEdgeStart
                vertexFarDir = vertexEdgeEnd
            ElseIf CheckSplitEventForVertex(vertexEdgeEnd, currPoly, SplitEvent, False) Then
                vertexNearDir = vertexEdgeEnd
                vertexFarDir = vertexEdgeStart
            ElseIf CheckSplitEventForVertex(vertexOther, currPoly, SplitEvent, False) Then
                vertexNearDir = vertexOther
                If MathRoutines.MATH_IsBetweenPoints(currPoly.Vertices(vertexStart), currPoly.Vertices(vertexEdgeStart), currPoly.Vertices(vertexOther)) Then
                    vertexFarDir = vertexEdgeStart
                ElseIf MathRoutines.MATH_IsBetweenPoints(currPoly.Vertices(vertexStart), currPoly.Vertices(vertexEdgeEnd), currPoly.Vertices(vertexOther)) Then
                    vertexFarDir = vertexEdgeEnd
                End If
            Else
                ' Raised when none of the cases apply; nothing shown catches it, so it leaves
                ' GetRoofEdges.
                Throw New Exception("Couldn't handle split event.")
            End If

            ' Joins the touching vertex's current position to the chosen edge end.
            AddEdge(Edges, currPoly.Vertices(vertexStart), currPoly.Vertices(vertexNearDir))


        ElseIf currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeStart)) AndAlso _
            MathRoutines.MATH_PointOnSameSide(currPoly.Vertices(vertexStart), currPoly.Vertices(vertexOther), currPoly.Vertices(vertexEdgeEnd)) OrElse _
               currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeEnd)) AndAlso _
               MathRoutines.MATH_PointOnSameSide(currPoly.Vertices(vertexStart), currPoly.Vertices(vertexOther), currPoly.Vertices(vertexEdgeStart)) Then


            ' For a touch at an edge end that passes the side test, the join goes to the chosen
            ' neighbour.
            vertexNearDir = vertexOther

            ' When the touching vertex and its neighbour sit on the two ends of the edge, in
            ' either order, the traces of both edge ends are emitted.
            If currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeStart)) AndAlso currPoly.Vertices(vertexOther).IsEqual(currPoly.Vertices(vertexEdgeEnd)) OrElse _
               currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeEnd)) AndAlso currPoly.Vertices(vertexOther).IsEqual(currPoly.Vertices(vertexEdgeStart)) Then

                vertexFarDir = vertexEdgeEnd
                AddEdge(Edges, currPoly.Vertices(vertexEdgeStart), currPoly.VerticesOrig(vertexEdgeStart))
                AddEdge(Edges, currPoly.Vertices(vertexEdgeEnd), currPoly.VerticesOrig(vertexEdgeEnd))

            Else

                If currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeStart)) Then
                    vertexFarDir = vertexEdgeEnd
                    AddEdge(Edges, currPoly.Vertices(vertexEdgeStart), currPoly.VerticesOrig(vertexEdgeStart))
                Else
                    vertexFarDir = vertexEdgeStart
                    AddEdge(Edges, currPoly.Vertices(vertexEdgeEnd), currPoly.VerticesOrig(vertexEdgeEnd))
                End If

                ' Here the trace of the coinciding edge end has been emitted, and the join goes to
                ' whichever of the neighbour and the edge's other end is nearer. Example: with the
                ' neighbour 3 away and the other end 2 away, the two swap, so the join goes to the
                ' other end and the neighbour starts the cut-off ring.
                Dim distOrig As Double = MathRoutines.MATH_GetLengthOfLine(currPoly.Vertices(vertexStart).X, currPoly.Vertices(vertexStart).Y, currPoly.Vertices(vertexNearDir).X, currPoly.Vertices(vertexNearDir).Y)
                Dim distAlt As Double = MathRoutines.MATH_GetLengthOfLine(currPoly.Vertices(vertexStart).X, currPoly.Vertices(vertexStart).Y, currPoly.Vertices(vertexFarDir).X, currPoly.Vertices(vertexFarDir).Y)

                If distAlt < distOrig Then
                    Dim vtemp As Integer = vertexNearDir
                    vertexNearDir = vertexFarDir
                    vertexFarDir = vtemp
                End If
            End If

            AddEdge(Edges, currPoly.Vertices(vertexStart), currPoly.Vertices(vertexNearDir))


        ElseIf currPoly.Vertices(vertexStart).IsEqual(currPoly.Vertices(vertexEdgeStart)) Then

            ' Touch at the start that fails the side test: the start is the join, and no extra
            ' segment is emitted in this branch.
            vertexNearDir = vertexEdgeStart
            vertexFarDir = vertexEdgeEnd

        Else

            vertexNearDir = vertexEdgeEnd
            vertexFarDir = vertexEdgeStart

        End If

        ' Emits the traces of the touching vertex and its join partner, then restarts both at
        ' their current positions so their later traces begin here.
        AddEdge(Edges, currPoly.Vertices(vertexStart), currPoly.VerticesOrig(vertexStart))
        AddEdge(Edges, currPoly.Vertices(vertexNearDir), currPoly.VerticesOrig(vertexNearDir))
        currPoly.VerticesOrig(vertexStart) = CopyRoofPoint(currPoly.Vertices(vertexStart))
        currPoly.VerticesOrig(vertexNearDir) = CopyRoofPoint(currPoly.Vertices(vertexNearDir))

        ' The new polygon becomes the top of the stack, so the caller's event loop turns to it
        ' next.
        NumPolygons += 1
        ReDim Preserve AllPolygons(NumPolygons)
        AllPolygons(NumPolygons) = New Polygon

        Dim i As Integer = vertexFarDir
        ' The walk normally goes forward from vertexFarDir. When the next vertex forward sits at
        ' the position of the join or of the touching vertex, the walk goes backward instead;
        ' otherwise it would stop after a single vertex.
        Dim vertexPrevDir As Integer = (i + 1) Mod currPoly.NumVertices
        Dim vertexPrevReverse As Boolean = False
        If currPoly.Vertices(vertexPrevDir).IsEqual(currPoly.Vertices(vertexNearDir)) OrElse _
           currPoly.Vertices(vertexPrevDir).IsEqual(currPoly.Vertices(vertexStart)) Then
            vertexPrevReverse = True
        End If

        ' Slot 0 is unused, as RemoveVertices expects.
        Dim VerticesRemove(0) As Integer
        ' Copies the position and trace start of each walked index into the new polygon and queues
        ' that index for removal from the old one.
        Do
            With AllPolygons(NumPolygons)
                .NumVertices += 1
                ReDim Preserve .Vertices(.NumVertices - 1)
                ReDim Preserve .VerticesOrig(.NumVertices - 1)
                .Vertices(.NumVertices - 1) = CopyRoofPoint(currPoly.Vertices(i))
                .VerticesOrig(.NumVertices - 1) = CopyRoofPoint(currPoly.VerticesOrig(i))
            End With
            ReDim Preserve VerticesRemove(UBound(VerticesRemove) + 1)

            VerticesRemove(UBound(VerticesRemove)) = i
            If vertexPrevReverse Then
                i = (i - 1 + currPoly.NumVertices) Mod currPoly.NumVertices
            Else
                i = (i + 1) Mod currPoly.NumVertices
            End If
        Loop Until (i = vertexNearDir) OrElse (i = vertexStart)


        ' The stopping index, vertexNearDir or vertexStart, is also copied and removed.
        With AllPolygons(NumPolygons)
            .NumVertices += 1
            ReDim Preserve .Vertices(.NumVertices - 1)
            ReDim Preserve .VerticesOrig(.NumVertices - 1)
            .Vertices(.NumVertices - 1) = CopyRoofPoint(currPoly.Vertices(i))
            .VerticesOrig(.NumVertices - 1) = CopyRoofPoint(currPoly.VerticesOrig(i))
        End With

        ReDim Preserve VerticesRemove(UBound(VerticesRemove) + 1)
        VerticesRemove(UBound(VerticesRemove)) = i
        RemoveVertices(currPoly, VerticesRemove)


        ' Both rings changed shape, so both are pruned, reoriented and given fresh steps before
        ' the next move.
        UpdatePolygonStepDirections(currPoly, True)
        UpdatePolygonStepDirections(AllPolygons(NumPolygons), True)

    End Sub

    ''' <summary>
    ''' Handles only segments whose ends both share X (vertical) or both share Y (horizontal) with
    ''' the point; anything else returns False, and the ends may come in either order.
    ''' CanBeEdgeVertex picks inclusive or strict bounds: (0,0) on (0,0)-(10,0) is True only when
    ''' inclusive, while (5,0) is True either way.
    ''' </summary>
    Private Function VertexLiesOnEdge(ByVal currVertex As RoofPoint, ByVal EdgeVertex1 As RoofPoint, ByVal EdgeVertex2 As RoofPoint, ByVal CanBeEdgeVertex As Boolean) As Boolean

        If currVertex.X = EdgeVertex1.X AndAlso currVertex.X = EdgeVertex2.X Then
            ' Vertical line so look at y values.
            If CanBeEdgeVertex Then
                If currVertex.Y >= EdgeVertex1.Y AndAlso currVertex.Y <= EdgeVertex2.Y OrElse _
                   currVertex.Y >= EdgeVertex2.Y AndAlso currVertex.Y <= EdgeVertex1.Y Then
                    Return True
                End If
            Else
                If currVertex.Y > EdgeVertex1.Y AndAlso currVertex.Y < EdgeVertex2.Y OrElse _
                   currVertex.Y > EdgeVertex2.Y AndAlso currVertex.Y < EdgeVertex1.Y Then
                    Return True
                End If
            End If
        ElseIf currVertex.Y = EdgeVertex1.Y AndAlso currVertex.Y = EdgeVertex2.Y Then
            ' Horizontal line so look at x values
            If CanBeEdgeVertex Then
                If currVertex.X >= EdgeVertex1.X AndAlso currVertex.X <= EdgeVertex2.X OrElse _
                   currVertex.X >= EdgeVertex2.X AndAlso currVertex.X <= EdgeVertex1.X Then
                    Return True
                End If
            Else
                If currVertex.X > EdgeVertex1.X AndAlso currVertex.X < EdgeVertex2.X OrElse _
                   currVertex.X > EdgeVertex2.X AndAlso currVertex.X < EdgeVertex1.X Then
                    Return True
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Handles the edge from vertexEdgeStart to the next vertex after it has shrunk to a point. The
    ''' shorter neighbouring segment decides which outer neighbour is joined to that point and has
    ''' its trace emitted; equal lengths handle both neighbours. The two collapsed vertices emit
    ''' their traces and are removed, and an equal-length collapse that leaves two vertices ends the
    ''' polygon and pops it off the stack.
    ''' </summary>
    Private Sub ProcessEdgeEvent(ByRef AllPolygons() As Polygon, ByRef NumPolygons As Integer, ByRef Edges() As EdgeType, ByRef EdgeEvent As CurrEvent)

        Dim currPoly As Polygon = AllPolygons(NumPolygons)
        Dim vertexEdgeStart As Integer = EdgeEvent.EdgeEventStartingVertexNum
        Dim vertexEdgeEnd As Integer = (vertexEdgeStart + 1) Mod currPoly.NumVertices
        Dim vertexRemove2 As Integer = (vertexEdgeEnd + 1) Mod currPoly.NumVertices
        Dim vertexRemove1 As Integer = (vertexEdgeStart - 1 + currPoly.NumVertices) Mod currPoly.NumVertices

        ' Both lengths are measured from the collapse point; vertexRemove1 comes before the edge
        ' and vertexRemove2 after it.
        Dim Length1 As Double = MathRoutines.MATH_GetLengthOfLine(currPoly.Vertices(vertexEdgeStart).X, currPoly.Vertices(vertexEdgeStart).Y, _
                                                     currPoly.Vertices(vertexRemove1).X, currPoly.Vertices(vertexRemove1).Y)
        Dim Length2 As Double = MathRoutines.MATH_GetLengthOfLine(currPoly.Vertices(vertexEdgeStart).X, currPoly.Vertices(vertexEdgeStart).Y, _
                                             currPoly.Vertices(vertexRemove2).X, currPoly.Vertices(vertexRemove2).Y)


        If Length1 < Length2 Then

            AddEdge(Edges, currPoly.Vertices(vertexEdgeStart), currPoly.Vertices(vertexRemove1))
            AddEdge(Edges, currPoly.Vertices(vertexRemove1), currPoly.VerticesOrig(vertexRemove1))
            currPoly.VerticesOrig(vertexRemove1) = CopyRoofPoint(currPoly.Vertices(vertexRemove1))

        ElseIf Length1 > Length2 Then

            AddEdge(Edges, currPoly.Vertices(vertexEdgeStart), currPoly.Vertices(vertexRemove2))
            AddEdge(Edges, currPoly.Vertices(vertexRemove2), currPoly.VerticesOrig(vertexRemove2))
            currPoly.VerticesOrig(vertexRemove2) = CopyRoofPoint(currPoly.Vertices(vertexRemove2))

        ElseIf Length1 = Length2 Then

            ' On a tie, only vertexRemove2 gets a segment from the collapse point; vertexRemove1
            ' emits just its own trace.
            AddEdge(Edges, currPoly.Vertices(vertexEdgeStart), currPoly.Vertices(vertexRemove2))
            AddEdge(Edges, currPoly.Vertices(vertexRemove2), currPoly.VerticesOrig(vertexRemove2))
            AddEdge(Edges, currPoly.Vertices(vertexRemove1), currPoly.VerticesOrig(vertexRemove1))
            currPoly.VerticesOrig(vertexRemove2) = CopyRoofPoint(currPoly.Vertices(vertexRemove2))
            currPoly.VerticesOrig(vertexRemove1) = CopyRoofPoint(currPoly.Vertices(vertexRemove1))

        End If

        ' Neighbour positions are saved before removal so the scans below can skip points sitting
        ' at those coordinates.
        Dim vertexLostX As RoofPoint = CopyRoofPoint(currPoly.Vertices(vertexRemove2))
        Dim vertexLostY As RoofPoint = CopyRoofPoint(currPoly.Vertices(vertexRemove1))
        ' Slot 0 is unused; the two collapsed vertices are listed at indices 1 and 2.
        Dim VerticesRemove(2) As Integer
        VerticesRemove(1) = vertexEdgeStart
        VerticesRemove(2) = vertexEdgeEnd

        AddEdge(Edges, currPoly.VerticesOrig(vertexEdgeStart), currPoly.Vertices(vertexEdgeStart))
        AddEdge(Edges, currPoly.VerticesOrig(vertexEdgeEnd), currPoly.Vertices(vertexEdgeEnd))
        RemoveVertices(currPoly, VerticesRemove)
        ' Shifts the neighbour indices to match the shortened arrays: each removed index below a
        ' neighbour moves it down by one. With six vertices, start 2 and end 3, vertexRemove2 goes
        ' from 4 to 3 to 2, which is old vertex 4's new position.
        If vertexRemove2 > vertexEdgeEnd Then vertexRemove2 = vertexRemove2 - 1
        If vertexRemove2 > vertexEdgeStart Then vertexRemove2 = vertexRemove2 - 1
        If vertexRemove1 > vertexEdgeEnd Then vertexRemove1 = vertexRemove1 - 1
        If vertexRemove1 > vertexEdgeStart Then vertexRemove1 = vertexRemove1 - 1

        Dim vertexOnEdgeAndOppositeSide As Boolean

        ReDim VerticesRemove(0)
        ' A tie that leaves two vertices means the polygon has fully collapsed, so their remaining
        ' traces are emitted and the stack drops its top slot.
        If Length1 = Length2 AndAlso currPoly.NumVertices = 2 Then
            ' Polygon no longer exists.
            AddEdge(Edges, currPoly.VerticesOrig(vertexRemove2), currPoly.Vertices(vertexRemove2))
            AddEdge(Edges, currPoly.VerticesOrig(vertexRemove1), currPoly.Vertices(vertexRemove1))
            NumPolygons -= 1
            ReDim Preserve AllPolygons(NumPolygons)
            Exit Sub
        ElseIf Length1 = Length2 AndAlso currPoly.NumVertices > 4 Then
            Dim vertexNearDir, vertexFarDir As Integer

            For i As Integer = 0 To currPoly.NumVertices - 1
                vertexNearDir = GetAdjacentVertexNum(i, -1, currPoly, vertexLostX)
                vertexFarDir = GetAdjacentVertexNum(i, 1, currPoly, vertexLostX)

                Dim vertexOnEdge As Boolean = VertexLiesOnEdge(currPoly.Vertices(vertexRemove2), currPoly.Vertices(i), currPoly.Vertices(vertexNearDir), False)
                vertexOnEdgeAndOppositeSide = VertexLiesOnEdge(currPoly.Vertices(vertexRemove2), currPoly.Vertices(i), currPoly.Vertices(vertexFarDir), False)
                If vertexOnEdge OrElse vertexOnEdgeAndOppositeSide Then
                    ReDim Preserve VerticesRemove(UBound(VerticesRemove) + 1)
                    VerticesRemove(UBound(VerticesRemove)) = vertexRemove2
                    Exit For
                End If
            Next
            For i As Integer = 0 To currPoly.NumVertices - 1
                vertexNearDir = GetAdjacentVertexNum(i, -1, currPoly, vertexLostY)
                vertexFarDir = GetAdjacentVertexNum(i, 1, currPoly, vertexLostY)

                Dim vertexOnEdge As Boolean = VertexLiesOnEdge(currPoly.Vertices(vertexRemove1), currPoly.Vertices(i), currPoly.Vertices(vertexNearDir), False)
                vertexOnEdgeAndOppositeSide = VertexLiesOnEdge(currPoly.Vertices(vertexRemove1), currPoly.Vertices(i), currPoly.Vertices(vertexFarDir), False)
                If vertexOnEdge OrElse vertexOnEdgeAndOppositeSide Then
                    ReDim Preserve VerticesRemove(UBound(VerticesRemove) + 1)
                    VerticesRemove(UBound(VerticesRemove)) = vertexRemove1
                    Exit For
                End If
            Next

        End If

        ' When nothing was queued, the list holds only slot 0 and no vertex is removed. Steps are
        ' then rebuilt without the general prune.
        RemoveVertices(currPoly, VerticesRemove)
        UpdatePolygonStepDirections(currPoly, False)

    End Sub

    ''' <summary>
    ''' Steps from Vnum by Direction (1 or -1), wrapping around the ring, and keeps stepping while
    ''' the vertex there equals compareVertex. Adding NumVertices before Mod turns a -1 step from
    ''' index 0 into the last index.
    ''' </summary>
    Private Function GetAdjacentVertexNum(ByVal Vnum As Integer, ByVal Direction As Integer, ByVal CurrPoly As Polygon, ByVal compareVertex As RoofPoint) As Integer

        Dim OtherVertexNum As Integer
        OtherVertexNum = (Vnum + Direction + CurrPoly.NumVertices) Mod CurrPoly.NumVertices
        Do While CurrPoly.Vertices(OtherVertexNum).IsEqual(compareVertex)
            OtherVertexNum = (OtherVertexNum + Direction + CurrPoly.NumVertices) Mod CurrPoly.NumVertices
        Loop

        Return OtherVertexNum

    End Function

    ''' <summary>
    ''' Skips zero-length segments and any segment already stored in either direction. Otherwise it
    ''' fills the trailing empty slot and appends a fresh one, keeping the one-spare-slot layout
    ''' that GetRoofEdges trims at the end.
    ''' </summary>
    Private Sub AddEdge(ByRef Edges() As EdgeType, ByVal V1 As RoofPoint, ByVal V2 As RoofPoint)

        If V1.X = V2.X AndAlso V1.Y = V2.Y Then
            Exit Sub
        End If

        For i As Integer = 0 To UBound(Edges)
            If Edges(i)(0).X = V1.X AndAlso Edges(i)(0).Y = V1.Y AndAlso _
               Edges(i)(1).X = V2.X AndAlso Edges(i)(1).Y = V2.Y OrElse _
               Edges(i)(0).X = V2.X AndAlso Edges(i)(0).Y = V2.Y AndAlso _
               Edges(i)(1).X = V1.X AndAlso Edges(i)(1).Y = V1.Y Then

                Exit Sub
            End If
        Next

        Edges(UBound(Edges)).SetPt(0, V1)
        Edges(UBound(Edges)).SetPt(1, V2)
        ReDim Preserve Edges(UBound(Edges) + 1)
        Edges(UBound(Edges)) = New EdgeType

    End Sub

    ''' <summary>
    ''' removeVertices is 1-based: slot 0 is ignored and UBound gives the number removed, so each
    ''' index should be listed once. Survivors keep their order and their VerticesOrig pairing and
    ''' are copied from snapshots, because both arrays are reallocated first. StepX/StepY are left
    ''' unchanged.
    ''' </summary>
    Private Sub RemoveVertices(ByRef currPoly As Polygon, ByRef removeVertices() As Integer)

        Dim verticesOrig(currPoly.NumVertices - 1) As RoofPoint
        Dim vertices(currPoly.NumVertices - 1) As RoofPoint
        verticesOrig = CopyArray(currPoly.VerticesOrig)
        vertices = CopyArray(currPoly.Vertices)

        currPoly.NumVertices -= UBound(removeVertices)
        ReDim currPoly.Vertices(currPoly.NumVertices - 1)
        ReDim currPoly.VerticesOrig(currPoly.NumVertices - 1)

        Dim j As Integer
        Dim k As Integer
        Dim bRemove As Boolean
        For i As Integer = 0 To UBound(vertices)
            bRemove = False
            For j = 1 To UBound(removeVertices)
                If removeVertices(j) = i Then
                    bRemove = True
                    Exit For
                End If
            Next
            If Not bRemove Then
                currPoly.Vertices(k) = CopyRoofPoint(vertices(i))
                currPoly.VerticesOrig(k) = CopyRoofPoint(verticesOrig(i))
                k = k + 1
            End If
        Next

    End Sub

    'copy routines
    Private Function CopyRoofPoint(ByVal origpoint As RoofPoint) As RoofPoint
        ' Builds a new RoofPoint from X, Y and Z, so moving a vertex in place cannot shift the
        ' copy held elsewhere.
        With origpoint
            Return New RoofPoint(.X, .Y, .Z)
        End With

    End Function

    ''' <summary>
    ''' Copies element by element through CopyRoofPoint; the result has the same upper bound as the
    ''' input.
    ''' </summary>
    Private Function CopyArray(ByVal origArray() As RoofPoint) As RoofPoint()
        Dim ReturnArray(origArray.GetUpperBound(0)) As RoofPoint
        Dim i As Integer

        For i = 0 To origArray.GetUpperBound(0)
            ReturnArray(i) = CopyRoofPoint(origArray(i))
        Next

        Return ReturnArray

    End Function

End Class
