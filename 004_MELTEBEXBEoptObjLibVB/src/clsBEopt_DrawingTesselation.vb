' Splits a surface polygon into triangles, cutting its window and door openings out as holes when
' they fit. The surface and its openings are moved into a local frame anchored at the surface's
' first vertex and handed to one shared Tessellation object. If an opening reaches past the
' surface's x range, or the tessellator reports intersecting polygons, the surface is triangulated
' again without holes. Each triangle corner is then matched to a vertex number in one combined
' list (surface first, then windows, then doors). GetTrianglesForSurface turns those numbers back
' into the caller's untransformed vertices.
Imports MELTEBEX.BEopt.BEoptCommon

Friend Class clsBEopt_DrawingTesselation

    ''' <summary>
    ''' One tessellator serves every call through Instance, so its PolygonIntersection flag carries
    ''' over between calls; TESS_TriangulateSurface clears it before each Triangulate.
    ''' </summary>
    Private _tesseller As New BEoptCommon.Tessellation

    Private Shared _instance As clsBEopt_DrawingTesselation = Nothing
    Private Shared ReadOnly padlock As New Object()

    ''' <summary>
    ''' The lock makes sure only one instance is ever created, even when several threads reach this
    ''' getter first at the same time.
    ''' </summary>
    Public Shared ReadOnly Property Instance As clsBEopt_DrawingTesselation
        Get
            SyncLock padlock
                If _instance Is Nothing Then
                    _instance = New clsBEopt_DrawingTesselation()
                End If
                Return _instance
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' WindowOffWall works as an output flag: this method only ever sets it to True (opening off
    ''' the wall or intersecting polygons) and never clears it.
    ''' </summary>
    Public Function TESS_TriangulateSurface(ByRef Vertices() As Tessellation.Vertex, _
                                    ByRef Windows() As Tessellation.PolygonType, _
                                    ByRef Doors() As Tessellation.PolygonType, _
                                    ByRef WallAzimuth As Surface.WallAz, _
                                    ByRef RoofTilt As Single, _
                                    ByRef WindowOffWall As Boolean) As Tessellation.PolygonType()

        Dim Triangles(0) As Tessellation.PolygonType
        Dim Counter, CounterLocal As Integer
        Dim cnt As Short

        Dim tmpVertices() As Tessellation.Vertex
        Dim tmpVerticesLocal() As Tessellation.Vertex
        Dim WindowsAbs() As Tessellation.PolygonType
        Dim DoorsAbs() As Tessellation.PolygonType

        Dim isWindowOffWallLocal As Boolean


        ' With fewer than three vertices there is no polygon, so the result is one polygon holding
        ' a single default vertex.
        If UBound(Vertices) < 2 Then
            Dim tmpTriangles(0) As Tessellation.PolygonType
            ReDim tmpTriangles(0).Vertices(0)
            Array.Copy(tmpTriangles, Triangles, tmpTriangles.Length)
            Return Triangles
        End If

        WindowsAbs = REN_GetGlobalCoordsForSubsurface(Vertices, Windows, WallAzimuth, RoofTilt)
        DoorsAbs = REN_GetGlobalCoordsForSubsurface(Vertices, Doors, WallAzimuth, RoofTilt)

        ' Triangulation runs on these local coordinates, relative to Vertices(0), and compares
        ' only x and y. The output later maps back to the original Vertices by index, so the
        ' tessellator's coordinates never leave this method.
        tmpVertices = MATH_GetLocalCoordinates(Vertices, Vertices(0))

        cnt = 0
        ' Element 0 stays empty; openings are stored from index 1 on, the hole layout Triangulate
        ' receives alongside the outline.
        ReDim Triangles(0)

        ' Windows are appended first and doors after them. The vertex numbering loop below and
        ' GetTrianglesForSurface both rely on this window-then-door order.
        For Counter = 1 To UBound(WindowsAbs)
            tmpVerticesLocal = MATH_GetLocalCoordinates(WindowsAbs(Counter).Vertices, Vertices(0))

            cnt += 1
            ReDim Preserve Triangles(cnt)
            ReDim Preserve Triangles(cnt).Vertices(tmpVerticesLocal.Length - 1)
            Array.Copy(tmpVerticesLocal, Triangles(cnt).Vertices, tmpVerticesLocal.Length)
        Next

        For Counter = 1 To UBound(DoorsAbs)
            tmpVerticesLocal = MATH_GetLocalCoordinates(DoorsAbs(Counter).Vertices, Vertices(0))

            cnt += 1
            ReDim Preserve Triangles(cnt)
            ReDim Preserve Triangles(cnt).Vertices(tmpVerticesLocal.Length - 1)
            Array.Copy(tmpVerticesLocal, Triangles(cnt).Vertices, tmpVerticesLocal.Length)
        Next

        ' The hole polygons and their global copies are reversed alike, so vertex k of local hole
        ' i still matches vertex k of WindowsAbs or DoorsAbs. GetTrianglesForSurface looks
        ' vertices up by that position.
        reversePolyPointsHoles(Triangles)
        reverseSubSurfaceAbs(WindowsAbs)
        reverseSubSurfaceAbs(DoorsAbs)

        ' Checks only x: an opening whose vertices all lie within the outline's x span passes,
        ' even if it sticks out in y.
        isWindowOffWallLocal = Me.isWindowOffWall(tmpVertices, Triangles, WindowOffWall)

        Dim TrianglesTmp(0) As Tessellation.PolygonType

        '' Try the surface & windows/skylights
        If Not isWindowOffWallLocal Then
            _tesseller.PolygonIntersection = False
            TrianglesTmp = _tesseller.Triangulate(tmpVertices, Triangles)
            If _tesseller.PolygonIntersection Then
                WindowOffWall = True
            End If
        End If

        '' Try the surface by itself
        If _tesseller.PolygonIntersection OrElse isWindowOffWallLocal Then
            ' Fallback: resetting to a single empty element removes every hole, so the numbering
            ' loop below finds only outline vertices.
            ReDim Triangles(0)
            _tesseller.PolygonIntersection = False
            TrianglesTmp = _tesseller.Triangulate(tmpVertices, Triangles)
            If _tesseller.PolygonIntersection Then
                WindowOffWall = True
            End If
        End If

        ' Three vertex numbers per triangle. A corner that matches no vertex keeps the default 0,
        ' which maps to Vertices(0).
        Dim TrianglesVertexNums(TrianglesTmp.Length * 3 - 1) As Integer
        Dim CounterVNum, CounterVerticies, CounterAdditionalSurf, CounterVertSurf As Integer

        ' Numbers run on from the outline into the holes. Example: a 4-vertex outline takes 0 to
        ' 3, a 4-vertex window then takes 4 to 7, and the next opening starts at 8.
        For Counter = 0 To UBound(TrianglesTmp)
            For CounterLocal = 0 To 2
                CounterVNum = -1
                For CounterVerticies = 0 To UBound(tmpVertices)
                    CounterVNum += 1
                    ' Matching uses a 0.0001 tolerance on x and y, and the loops do not stop at
                    ' the first hit, so the last matching vertex wins.
                    If Math.Abs(tmpVertices(CounterVerticies).x - TrianglesTmp(Counter).Vertices(CounterLocal).x) < 0.0001 AndAlso Math.Abs(tmpVertices(CounterVerticies).y - TrianglesTmp(Counter).Vertices(CounterLocal).y) < 0.0001 Then
                        TrianglesVertexNums(Counter * 3 + CounterLocal) = CounterVNum
                    End If
                Next
                For CounterAdditionalSurf = 1 To UBound(Triangles)
                    For CounterVertSurf = 0 To UBound(Triangles(CounterAdditionalSurf).Vertices)
                        CounterVNum += 1
                        If Math.Abs(Triangles(CounterAdditionalSurf).Vertices(CounterVertSurf).x - TrianglesTmp(Counter).Vertices(CounterLocal).x) < 0.0001 AndAlso Math.Abs(Triangles(CounterAdditionalSurf).Vertices(CounterVertSurf).y - TrianglesTmp(Counter).Vertices(CounterLocal).y) < 0.0001 Then
                            TrianglesVertexNums(Counter * 3 + CounterLocal) = CounterVNum
                        End If
                    Next
                Next
            Next
        Next

        '' Now return coordinates to those of the surface
        TrianglesTmp = GetTrianglesForSurface(TrianglesVertexNums, Vertices, WindowsAbs, DoorsAbs)

        Dim Counter1 As Short
        ' Reverses any triangle that MATH_PolygonIsClockwise reports as clockwise, so every
        ' returned triangle has the same winding.
        For Counter1 = 0 To UBound(TrianglesTmp)
            If MATH_PolygonIsClockwise(TrianglesTmp(Counter1).Vertices) Then
                MATH_ReversePolygon(TrianglesTmp(Counter1).Vertices)
            End If
        Next

        ReDim Triangles(TrianglesTmp.Length - 1)
        Array.Copy(TrianglesTmp, Triangles, TrianglesTmp.Length)
        Return Triangles

    End Function

    ''' <summary>
    ''' Measures the outline's x extent, then scans the openings from index 1. The first opening
    ''' vertex outside that extent sets WindowOffWall and returns True at once.
    ''' </summary>
    Private Function isWindowOffWall(ByRef PolyPoints() As Tessellation.Vertex, ByRef PolyPointsHoles() As Tessellation.PolygonType, ByRef WindowOffWall As Boolean) As Boolean
        Dim CounterLocal, CounterLocal2 As Short
        Dim min_x As Single = 999999
        Dim max_x As Single = -999999
        For CounterLocal = 0 To UBound(PolyPoints)
            If PolyPoints(CounterLocal).x < min_x Then min_x = PolyPoints(CounterLocal).x
            If PolyPoints(CounterLocal).x > max_x Then max_x = PolyPoints(CounterLocal).x
        Next

        For CounterLocal2 = 1 To UBound(PolyPointsHoles)
            For CounterLocal = 0 To UBound(PolyPointsHoles(CounterLocal2).Vertices)
                If PolyPointsHoles(CounterLocal2).Vertices(CounterLocal).x < min_x OrElse PolyPointsHoles(CounterLocal2).Vertices(CounterLocal).x > max_x Then
                    WindowOffWall = True
                    Return True
                End If
            Next
        Next

        Return False

    End Function

    Private Sub reverseSubSurfaceAbs(ByRef SubSurfaces() As Tessellation.PolygonType)
        '' due to in code sequence reversal of SubSurfaces for use in the tesselller routine
        ''  must reverse SubSurfaces back to original start-up sequence
        Dim CounterHoles, CounterVertices As Short
        ' Element 0 of the temporary array is never filled, so the copy below resets
        ' SubSurfaces(0) to an empty polygon.
        Dim tmpPolyPointsHoles(UBound(SubSurfaces)) As Tessellation.PolygonType

        For CounterHoles = 1 To UBound(SubSurfaces)
            ReDim tmpPolyPointsHoles(CounterHoles).Vertices(UBound(SubSurfaces(CounterHoles).Vertices))
            For CounterVertices = 0 To UBound(tmpPolyPointsHoles(CounterHoles).Vertices)
                ' A plain reversal: vertex k moves to position UBound-k, so [a,b,c,d] becomes
                ' [d,c,b,a].
                tmpPolyPointsHoles(CounterHoles).Vertices(UBound(tmpPolyPointsHoles(CounterHoles).Vertices) - CounterVertices) = SubSurfaces(CounterHoles).Vertices(CounterVertices)
            Next
        Next
        Array.Copy(tmpPolyPointsHoles, SubSurfaces, tmpPolyPointsHoles.Length)
    End Sub

    Private Sub reversePolyPointsHoles(ByRef PolyPointsHole() As Tessellation.PolygonType)
        Dim CounterHoles, CounterVertices As Short
        Dim tmpPolyPointsHoles(UBound(PolyPointsHole)) As Tessellation.PolygonType
        '' must reverse all PolyPoints back to original start-up sequence
        For CounterHoles = 1 To UBound(PolyPointsHole)
            ReDim tmpPolyPointsHoles(CounterHoles).Vertices(UBound(PolyPointsHole(CounterHoles).Vertices))
            ' Tracing [a,b,c,d]: the loop writes b,c,d into positions 2,1,0 and the line after it
            ' puts a last, giving [d,c,b,a], a full reversal.
            For CounterVertices = 0 To UBound(PolyPointsHole(CounterHoles).Vertices) - 1
                tmpPolyPointsHoles(CounterHoles).Vertices(UBound(tmpPolyPointsHoles(CounterHoles).Vertices) - 1 - CounterVertices) = PolyPointsHole(CounterHoles).Vertices(CounterVertices + 1)
            Next
            tmpPolyPointsHoles(CounterHoles).Vertices(UBound(tmpPolyPointsHoles(CounterHoles).Vertices)) = PolyPointsHole(CounterHoles).Vertices(0)
        Next

        ' Element 0 is overwritten with the unfilled temporary entry; for Triangles it was already
        ' empty.
        Array.Copy(tmpPolyPointsHoles, PolyPointsHole, tmpPolyPointsHoles.Length)

    End Sub

    ''' <summary>
    ''' Rebuilds the triangles from the caller's original vertices, using the numbering built in
    ''' TESS_TriangulateSurface: outline first, then each window, then each door, in array order.
    ''' </summary>
    Private Function GetTrianglesForSurface(ByRef TrianglesVertexNums() As Integer, ByRef origVertices() As Tessellation.Vertex, ByRef WindowsAbs() As Tessellation.PolygonType, ByRef DoorsAbs() As Tessellation.PolygonType) As Tessellation.PolygonType()

        Dim Triangles(0) As Tessellation.PolygonType

        Dim CounterVNum, CounterVertices, CounterAdditionalSurf As Short
        Dim tmpTriangles() As Tessellation.PolygonType

        If UBound(TrianglesVertexNums) = 0 Then

            ReDim tmpTriangles(0)
            ReDim tmpTriangles(0).Vertices(0)
            Array.Copy(tmpTriangles, Triangles, tmpTriangles.Length)

            Return Triangles
        End If

        ' Each group of three numbers becomes one triangle, so 12 numbers (UBound 11) give 4
        ' triangles.
        ReDim tmpTriangles(CInt((UBound(TrianglesVertexNums) + 1) / 3 - 1))
        Dim CounterTriangleNum As Short = 0
        For CounterVNum = 0 To UBound(TrianglesVertexNums) Step 3
            ReDim tmpTriangles(CounterTriangleNum).Vertices(2)
            For CounterVertices = 0 To 2
                Dim prevVerticesTotalSize As Short = 0
                Dim foundVertex As Boolean
                ' Numbers up to the outline's upper bound index origVertices directly.
                If TrianglesVertexNums(CounterVNum + CounterVertices) <= UBound(origVertices) Then
                    tmpTriangles(CounterTriangleNum).Vertices(CounterVertices) = origVertices(TrianglesVertexNums(CounterVNum + CounterVertices))
                Else
                    ' prevVerticesTotalSize tracks the last number used before the current
                    ' opening. Example: with 4 outline vertices it starts at 3, so a 4-vertex
                    ' window covers numbers 4 to 7, and number 6 reads window vertex 6-3-1 = 2.
                    prevVerticesTotalSize = UBound(origVertices)
                    foundVertex = False
                    For CounterAdditionalSurf = 1 To UBound(WindowsAbs)
                        If TrianglesVertexNums(CounterVNum + CounterVertices) <= prevVerticesTotalSize + UBound(WindowsAbs(CounterAdditionalSurf).Vertices) + 1 Then
                            tmpTriangles(CounterTriangleNum).Vertices(CounterVertices) = WindowsAbs(CounterAdditionalSurf).Vertices(TrianglesVertexNums(CounterVNum + CounterVertices) - prevVerticesTotalSize - 1)
                            foundVertex = True
                            Exit For
                        End If
                        prevVerticesTotalSize += UBound(WindowsAbs(CounterAdditionalSurf).Vertices) + 1
                    Next
                    If Not foundVertex Then
                        ' Door numbers continue where the windows ended, so the running total is
                        ' kept from the window loop rather than reset.
                        For CounterAdditionalSurf = 1 To UBound(DoorsAbs)
                            If TrianglesVertexNums(CounterVNum + CounterVertices) <= prevVerticesTotalSize + UBound(DoorsAbs(CounterAdditionalSurf).Vertices) + 1 Then
                                tmpTriangles(CounterTriangleNum).Vertices(CounterVertices) = DoorsAbs(CounterAdditionalSurf).Vertices(TrianglesVertexNums(CounterVNum + CounterVertices) - prevVerticesTotalSize - 1)
                                foundVertex = True
                                Exit For
                            End If
                            prevVerticesTotalSize += UBound(DoorsAbs(CounterAdditionalSurf).Vertices) + 1
                        Next
                    End If
                End If
            Next
            CounterTriangleNum += 1
        Next

        ' A corner whose number falls in no range is left as the default Vertex in its triangle.
        ReDim Triangles(tmpTriangles.Length - 1)
        Array.Copy(tmpTriangles, Triangles, tmpTriangles.Length)
        Return Triangles

    End Function

End Class
