Imports System.Collections.Generic
Imports System.Linq
Imports MELTEBEX.BEopt.BEoptCommon
Imports System.Drawing
Imports OpenTK

Partial Public Class DrawingGeometry
    Inherits MELTEBEX.BEopt.BEoptCommon.DBProjectObject

#Region "fields"

#Region "Grid"

#End Region

#End Region

#Region "Foundation"

#End Region

#Region "Private Subs/Functions"

#Region "RenderObject_RoofIntersectWithWalls"

    ''' <summary>
    ''' Walks each non-gable wall from Vertices(1) toward Vertices(0) in 0.5 steps, casts a
    ''' vertical probe at each step and intersects it with the triangulated roofs on the same or
    ''' a lower level. A number of -1 means every surface. Hits are appended to RetVertices
    ''' after the two wall base vertices and recorded per wall in RetRoofEdges.
    ''' </summary>
    Private Function RenderObject_RoofIntersectWithWalls(ByVal RoofNumber As Integer, ByVal WallNumber As Integer, ByRef RetVertices() As Tessellation.Vertex, ByRef RetRoofEdges() As WallEdgeType) As Boolean
        Dim RoofWallIntersection As Boolean = False
        Dim i, j, k, WallStart, WallEnd, RoofStart, RoofEnd, RoofVert, PointNum As Integer
        Dim RoofStartingEdge As New EdgeType
        Dim IntersectionPoint As Tessellation.Vertex
        Dim LocalPolygon() As Tessellation.PolygonType
        Dim WallLengthX, WallLengthY, WallSpacingX, WallSpacingY As Double
        Dim NumWallPoints As Integer
        Dim WallPointUsed() As Boolean
        Dim UpperLevel, UpperSurfaceNum As Integer
        Dim DummyPolygon(0) As Tessellation.PolygonType

        Dim TESS As ClsBEopt_DrawingTesselation = ClsBEopt_DrawingTesselation.Instance

        'Assign the start and end vertex numbers
        If WallNumber = -1 Then
            WallStart = 0 : WallEnd = NumSurfaces - 1
        Else
            WallStart = WallNumber : WallEnd = WallNumber
        End If
        If RoofNumber = -1 Then
            RoofStart = 0 : RoofEnd = NumSurfaces - 1
        Else
            RoofStart = RoofNumber : RoofEnd = RoofNumber
        End If

        UpperLevel = -1

        For WallVert = WallStart To WallEnd
            If Surfaces(WallVert).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso Surfaces(WallVert).IsGable = False Then
                'Reset values
                WallSpacingX = 0 : WallSpacingY = 0
                WallLengthX = Math.Abs(Surfaces(WallVert).Vertices(0).x - Surfaces(WallVert).Vertices(1).x)
                WallLengthY = Math.Abs(Surfaces(WallVert).Vertices(0).y - Surfaces(WallVert).Vertices(1).y)
                If WallLengthX > 0.0 Then
                    ' WallSpacingX and WallSpacingY are the sign of the step from Vertices(1)
                    ' toward Vertices(0): +1, -1, or 0 when the wall has no extent on that
                    ' axis. With Vertices(0).x = 10 and Vertices(1).x = 4 the length is 6 and
                    ' the spacing is +1.
                    WallSpacingX = (Surfaces(WallVert).Vertices(0).x - Surfaces(WallVert).Vertices(1).x) / WallLengthX
                End If
                If WallLengthY > 0.0 Then
                    WallSpacingY = (Surfaces(WallVert).Vertices(0).y - Surfaces(WallVert).Vertices(1).y) / WallLengthY
                End If
                ' One sample every 0.5 along the longer axis, both ends included. A wall 12
                ' long gives 24, so points 0 to 24 are tested. Assigning the Double to an
                ' Integer rounds rather than truncates.
                NumWallPoints = Math.Max(WallLengthX, WallLengthY) / 0.5
                ' Sized NumWallPoints, which gives one flag for each sample point 0 to
                ' NumWallPoints.
                ReDim WallPointUsed(NumWallPoints)

                ' RetVertices is rebuilt for each wall, starting from that wall's two base
                ' vertices.
                ReDim RetVertices(1)
                RetVertices(0) = Surfaces(WallVert).Vertices(0)
                RetVertices(1) = Surfaces(WallVert).Vertices(1)

                For WallPoint = 0 To NumWallPoints
                    'Set the starting point of the edge (to create the edge that intersects the roof)
                    RoofStartingEdge(0).X = CType(Surfaces(WallVert).Vertices(1).x + WallPoint * WallSpacingX * 0.5, Single)
                    RoofStartingEdge(0).Y = CType(Surfaces(WallVert).Vertices(1).y + WallPoint * WallSpacingY * 0.5, Single)
                    RoofStartingEdge(0).Z = CType(Surfaces(WallVert).Vertices(1).z, Single)
                    'Set the ending point of the edge (to create the edge that intersects the roof)
                    RoofStartingEdge(1).X = RoofStartingEdge(0).X
                    RoofStartingEdge(1).Y = RoofStartingEdge(0).Y
                    RoofStartingEdge(1).Z = RoofStartingEdge(0).Z

                    ' The probe is a vertical segment from the wall base up 100 units; a roof
                    ' above that height is not found.
                    RoofStartingEdge(1).Z = RoofStartingEdge(1).Z + 100
                    For RoofSurface = RoofStart To RoofEnd
                        'Loop through all of the surfaces
                        If (Surfaces(RoofSurface).SurfaceLevel <= Surfaces(WallVert).SurfaceLevel And _
                            Surfaces(RoofSurface).SurfaceType = Surface.SurfaceTypeEnum.Roof) Then
                            'This is a roof

                            Dim InvertedPolygon As Boolean = False
                            'Triangulate the polygon
                            LocalPolygon = TESS.TESS_TriangulateSurface(Surfaces(RoofSurface).Vertices, DummyPolygon, DummyPolygon, Surfaces(RoofSurface).SurfaceAzimuth, Surfaces(RoofSurface).SurfaceTilt, InvertedPolygon)
                            'This is the local polygon

                            If UBound(LocalPolygon(0).Vertices) > 0 Then
                                For index = 0 To UBound(LocalPolygon)
                                    ' -99999 is passed in as the no-hit value and comes back
                                    ' in x when the probe misses this triangle.
                                    IntersectionPoint = MathRoutines.MATH_GetIntersectionPointOfLineAndTriangularPolygon(DrawingRendering.RoofPointToVertex(RoofStartingEdge(0)), _
                                                                                                                         DrawingRendering.RoofPointToVertex(RoofStartingEdge(1)), _
                                                                                                                         LocalPolygon(index).Vertices(0), _
                                                                                                                         LocalPolygon(index).Vertices(1), _
                                                                                                                         LocalPolygon(index).Vertices(2), _
                                                                                                                         NoData)
                                    'If there was an intersection then add the wall point 

                                    If IntersectionPoint.x <> NoData Then
                                        'There was an intersection point, add it to the polygon
                                        UpperLevel = Surfaces(RoofSurface).SurfaceLevel
                                        UpperSurfaceNum = RoofSurface
                                        'Array index begins at 0 so 0 = 1, 1 = 2, and 2 = 3.
                                        WallPointUsed(WallPoint) = True
                                        ' The result turns True only when two neighbouring
                                        ' sample points both hit a roof, so a single touching
                                        ' point does not count as an intersection.
                                        If WallPoint > 0 Then
                                            If WallPointUsed(WallPoint - 1) = True Then
                                                RoofWallIntersection = True
                                            End If
                                        End If
                                        ' Merging is skipped while only the two wall base
                                        ' vertices are present, so those are never altered; a
                                        ' repeated point keeps the lower z.
                                        If MathRoutines.MATH_PointsEqual(RetVertices(UBound(RetVertices)), IntersectionPoint, False) = True AndAlso UBound(RetVertices) > 1 Then
                                            'The intersecting is a duplicate of the last vertex, so don't add it
                                            RetVertices(UBound(RetVertices)).z = Math.Min(IntersectionPoint.z, RetVertices(UBound(RetVertices)).z)
                                        Else
                                            ReDim Preserve RetVertices(UBound(RetVertices) + 1)
                                            RetVertices(UBound(RetVertices)) = IntersectionPoint
                                        End If
                                        RetVertices(UBound(RetVertices)).z = Math.Round(RetVertices(UBound(RetVertices)).z, 3)
                                        ' The edge gets the unrounded intersection point, not
                                        ' the rounded copy stored in RetVertices.
                                        RenderObject_AddPointToRoofWallEdges(WallVert, IntersectionPoint, RetRoofEdges)
                                        ' Only the first triangle hit per roof is used; the
                                        ' remaining roofs are still tested at the same sample
                                        ' point.
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                Next
            End If
        Next
        If RoofWallIntersection Then
            If WallNumber <> -1 Then
                ' Only for a single-wall call, and only when the last roof hit sits on a lower
                ' level than the wall.
                If UpperLevel <> -1 AndAlso UpperLevel < Surfaces(WallNumber).SurfaceLevel Then
                    'The space should be the space below rather then the below floor. 
                    'Set the below space based on the space that is located below the roof
                    Surfaces(WallNumber).SpaceExterior = Surfaces(UpperSurfaceNum).SpaceBelow
                    ' A multiple-spaces entry is not kept as the exterior space; index 20 is
                    ' used instead.
                    If spaces(Surfaces(WallNumber).SpaceExterior).SpaceType = Space.SpaceTypeEnum.MultipleSpaces Then
                        Surfaces(WallNumber).SpaceExterior = 20
                    End If
                End If
            End If
        End If
        Return (RoofWallIntersection)
    End Function
#End Region

#Region "RenderObject_AddPointToRoofWallEdges"

    ''' <summary>
    ''' Keeps one entry per wall surface. The first point becomes WallEdge(0) and each later
    ''' point overwrites WallEdge(1), so the edge runs from the first hit to the latest one.
    ''' RoofEdges must already be an array, since Count and UBound are read from it.
    ''' </summary>
    Private Sub RenderObject_AddPointToRoofWallEdges(ByVal WallSurfaceNum As Integer, ByRef IntersectionPoint As Tessellation.Vertex, ByRef RoofEdges() As WallEdgeType)
        'Subroutine searches the array to find the roof wall line intersection 
        'point, and then adds the WallEdge
        Dim WallPos As Integer = -1
        For index = 0 To RoofEdges.Count - 1
            If RoofEdges(index).WallSurfaceNum = WallSurfaceNum Then
                'Assign the position
                WallPos = index
                Exit For
            End If
        Next
        'Group all the values together in one setting
        If WallPos = -1 Then
            'Wallpos doesn't exist. So we will need to expand the array and add a segment
            'with the information we know already (The surface Number)
            ReDim Preserve RoofEdges(UBound(RoofEdges) + 1)
            RoofEdges(UBound(RoofEdges)) = New WallEdgeType
            RoofEdges(UBound(RoofEdges)).WallSurfaceNum = WallSurfaceNum
            'Add the point that intersects with the roof
            RoofEdges(UBound(RoofEdges)).WallEdge(0) = DrawingRendering.VertexToRoofPoint(IntersectionPoint)
            'de-activate the second edge
            RoofEdges(UBound(RoofEdges)).WallEdge(1).X = NoData
            RoofEdges(UBound(RoofEdges)).WallEdge(1).Y = NoData
            RoofEdges(UBound(RoofEdges)).WallEdge(1).Z = NoData
        Else
            RoofEdges(WallPos).WallEdge(1) = DrawingRendering.VertexToRoofPoint(IntersectionPoint)
        End If
    End Sub
#End Region

#Region "RenderObject_CleanUpSurface"

    ''' <summary>
    ''' Two passes over the closed outline: first drops vertices equal to the previous one (z
    ''' included), then drops any vertex lying in line with its neighbours. Index 0 wraps to the
    ''' last vertex. The area is recomputed afterwards because the vertex list may have changed.
    ''' </summary>
    Private Sub RenderObject_CleanUpSurface(ByRef MySurface As Surface)
        'Subroutine checks for duplicate vertices

        Dim NumVertices As Integer
        Dim OldVertices() As Tessellation.Vertex
        Dim StartVertex As Integer
        Dim EndVertex As Integer
        Dim PrevVertex As Integer
        Dim NewVertices As Integer

        With MySurface
            NumVertices = .NumVertices

            'First remove any duplicate vertices
            For i = 0 To .NumVertices - 1
                'Check for identical vertices
                If i >= NumVertices Then Exit For
                PrevVertex = (i - 1 + NumVertices) Mod NumVertices
                If MathRoutines.MATH_PointsEqual(.Vertices(PrevVertex), .Vertices(i), True) Then
                    'The point is identical, so shift the array 
                    If i > PrevVertex Then
                        For j = i To .NumVertices - 1
                            .Vertices(j - 1) = .Vertices(j)
                        Next
                    End If
                    NumVertices = NumVertices - 1
                    ' Stepping back re-tests the same index, which now holds the vertex
                    ' shifted down from the right.
                    i = i - 1
                End If
            Next
            .NumVertices = NumVertices
            ReDim Preserve .Vertices(NumVertices - 1)

            'Next remove any points on the line
            For i = 0 To .NumVertices - 1
                'Check for identical vertices
                If i >= NumVertices Then Exit For
                PrevVertex = (i - 1 + NumVertices) Mod NumVertices
                NewVertices = (i + 1) Mod NumVertices
                'Check if any vertices lie on the same line
                If (MathRoutines.MATH_PointBetween(.Vertices(i), .Vertices(PrevVertex), .Vertices(NewVertices))) Or _
                   (MathRoutines.MATH_PointBetween(.Vertices(PrevVertex), .Vertices(i), .Vertices(NewVertices))) Or _
                   (MathRoutines.MATH_PointBetween(.Vertices(NewVertices), .Vertices(PrevVertex), .Vertices(i))) Then
                    'The point is on the line, so shift the array
                    For j = i + 1 To .NumVertices - 1
                        .Vertices(j - 1) = .Vertices(j)
                    Next
                    NumVertices = NumVertices - 1
                    i = i - 1
                End If
            Next
            .NumVertices = NumVertices
            ReDim Preserve .Vertices(NumVertices - 1)
        End With

        UpdateSurfaceArea(MySurface)
    End Sub

#End Region

#Region "UpdateSurfaceArea"
    ''' <summary>
    ''' MATH_AreaOf3dPolygon takes a 1-based array, so the vertices are copied one slot up and
    ''' element 0 stays default. For 4 vertices the array runs 0 to 4 with the corners in slots
    ''' 1 to 4.
    ''' </summary>
    Private Sub UpdateSurfaceArea(ByRef MySurface As Surface)
        Dim VertexArray(MySurface.NumVertices) As Tessellation.Vertex
        With MySurface
            For index2 = 0 To .NumVertices - 1
                VertexArray(index2 + 1) = .Vertices(index2)
            Next

            .SurfaceArea = MathRoutines.MATH_AreaOf3dPolygon(MySurface.NumVertices, VertexArray)
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Scans grid layer 1 and stops at the first foundation space found; within a cell
    ''' pier-beam is tested before crawlspace and basement. HasPierBeamFoundationType is only
    ''' cleared when no foundation space is found at all.
    ''' </summary>
    Public Sub UpdateHasFoundationTypes()
        'This function checks if there is a crawlspace/basement and if there is a pierbeam in the Grid
        Dim SpaceNum As Integer

        'Once a space has been marked as crawlspace or a pierbeam, no need to check any other grid cells (no need to loop through them)
        HasCrawlspaceOrBasementFoundationType = False
        For YPos = 0 To NumGridCells.Y
            For XPos = 0 To NumGridCells.X
                SpaceNum = GridSpaceNumStored(1, XPos, YPos)
                If spaces(SpaceNum).IsPierBeam Then
                    HasPierBeamFoundationType = True
                    Exit Sub
                ElseIf spaces(SpaceNum).IsCrawlspace Then
                    HasCrawlspaceOrBasementFoundationType = True
                    Exit Sub
                ElseIf spaces(SpaceNum).IsBasement Then
                    HasCrawlspaceOrBasementFoundationType = True
                    Exit Sub
                End If
            Next
        Next
        HasPierBeamFoundationType = False
    End Sub

    ''' <summary>
    ''' Branch order sets precedence: crawlspace, pier-beam, basement, then slab or multifamily
    ''' first-floor, then stacked stories. The flat roof deck and garage rules run last and
    ''' override all of these. For a crawlspace, FoundationAboveGradeHeight 2 and
    ''' CrawlspaceHeight 4 give top 2 and bottom -2.
    ''' </summary>
    Private Sub GetLevelTopBottom(ByRef SpaceNum As Integer, ByRef LevelNum As Short, ByRef LevelTop As Single, ByRef LevelBottom As Single, ByVal IsFloor As Boolean)

        If spaces(SpaceNum).IsCrawlspace Then
            'Floors and walls adjacent to a vented crawlspace
            LevelTop = FoundationAboveGradeHeight
            LevelBottom = FoundationAboveGradeHeight - CrawlspaceHeight
        ElseIf spaces(SpaceNum).IsPierBeam Then
            'Don't need to check if this is a floor or not. Automatically places the floor for 1st story to ground level and walls to just underneath floor of above story.
            LevelTop = PierbeamHeight
            LevelBottom = 0
        ElseIf spaces(SpaceNum).IsBasement Then
            'Floors and walls adjacent to a basement
            LevelTop = FoundationAboveGradeHeight
            LevelBottom = FoundationAboveGradeHeight - BasementHeight
        ElseIf (spaces(SpaceNum).SpaceType = Space.SpaceTypeEnum.Slab OrElse _
                LevelNum = 1 AndAlso IsFloor <> False AndAlso spaces(SpaceNum).IsMFSpace) Then
            'Either the space is a slab on the first story OR a floor on the 1st story (non sfd spaces, including unfinished attic and unfinished basement)
            LevelTop = 0
            ' A slab sits at the raised first-floor height when the building has a crawlspace
            ' or basement, else at pier-beam height, else at 0.
            If HasCrawlspaceOrBasementFoundationType Then
                LevelTop = FoundationAboveGradeHeight
            ElseIf HasPierBeamFoundationType Then
                LevelTop = PierbeamHeight
            End If
            LevelBottom = LevelTop
        Else
            'Floors not on first story and walls in general
            'This subroutine assumes that the 1st story floor is at z = 0.
            Dim FloorHigherThanMain As Single = 0 'Above grade height for bases with non-zero heights
            If HasCrawlspaceOrBasementFoundationType = True Then
                FloorHigherThanMain = FoundationAboveGradeHeight
            ElseIf HasPierBeamFoundationType = True Then
                FloorHigherThanMain = PierbeamHeight
            End If
            ' Heights stack from story 2 upward on top of the raised base. With a base of 2
            ' and story heights of 8 and 9, level 2 runs 2 to 10 and level 3 runs 10 to 19.
            ' Other level numbers leave LevelTop and LevelBottom as passed in.
            If LevelNum = 2 Then
                LevelBottom = FloorHigherThanMain
                LevelTop = FloorHigherThanMain + CSng(stories(2).StoryHeight)
            ElseIf LevelNum = 3 Then
                LevelBottom = FloorHigherThanMain + CSng(stories(2).StoryHeight)
                LevelTop = FloorHigherThanMain + CSng(stories(2).StoryHeight + stories(3).StoryHeight)
            ElseIf LevelNum = 4 Then
                LevelBottom = FloorHigherThanMain + CSng(stories(2).StoryHeight + stories(3).StoryHeight)
                LevelTop = FloorHigherThanMain + CSng(stories(2).StoryHeight + stories(3).StoryHeight + stories(4).StoryHeight)
            ElseIf LevelNum = 5 Then
                LevelBottom = FloorHigherThanMain + CSng(stories(2).StoryHeight + stories(3).StoryHeight + stories(4).StoryHeight)
                LevelTop = FloorHigherThanMain + CSng(stories(2).StoryHeight + stories(3).StoryHeight + stories(4).StoryHeight + stories(5).StoryHeight)
            End If
        End If
        ' A flat roof deck has zero height.
        If spaces(SpaceNum).SpaceType = Space.SpaceTypeEnum.FlatRoofDeck Then
            LevelTop = LevelBottom
        End If
        ' The garage floor stays at ground level whatever the foundation.
        If spaces(SpaceNum).SpaceType = Space.SpaceTypeEnum.Garage Then
            LevelBottom = 0
        End If
    End Sub

    Private Function LinesOverlapGetLength(ByRef Line1Vertex1 As Tessellation.Vertex, ByRef Line1Vertex2 As Tessellation.Vertex, ByRef Line2Vertex1 As Tessellation.Vertex, ByRef Line2Vertex2 As Tessellation.Vertex) As Single
        'This function checks if there is any overlap between two lines
        'If there is overlap then the function returns the length of the overlap
        'Otherwise the function returns 0
        LinesOverlapGetLength = 0

        If MathRoutines.MATH_PointsEqual(Line1Vertex1, Line2Vertex1, True) Then
            'Check 1 end of the neighboring wall AND 1 end on this wall
            LinesOverlapGetLength = Math.Min(MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line1Vertex2.x, Line1Vertex2.y), MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line2Vertex2.x, Line2Vertex2.y))
            Exit Function
        ElseIf MathRoutines.MATH_PointsEqual(Line1Vertex2, Line2Vertex1, True) Then
            'Check 1 end of the neighboring wall AND 1 end on this wall
            LinesOverlapGetLength = Math.Min(MathRoutines.MATH_GetLengthOfLine(Line1Vertex2.x, Line1Vertex2.y, Line1Vertex1.x, Line1Vertex1.y), MathRoutines.MATH_GetLengthOfLine(Line1Vertex2.x, Line1Vertex2.y, Line2Vertex2.x, Line2Vertex2.y))
            Exit Function
        ElseIf MathRoutines.MATH_PointsEqual(Line1Vertex1, Line2Vertex2, True) Then
            'Check 1 end of the neighboring wall AND 1 end on this wall
            LinesOverlapGetLength = Math.Min(MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line1Vertex2.x, Line1Vertex2.y), MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line2Vertex1.x, Line2Vertex1.y))
            Exit Function
        ElseIf MathRoutines.MATH_PointsEqual(Line1Vertex2, Line2Vertex2, True) Then
            'Check 1 end of the neighboring wall AND 1 end on this wall
            LinesOverlapGetLength = Math.Min(MathRoutines.MATH_GetLengthOfLine(Line1Vertex2.x, Line1Vertex2.y, Line1Vertex1.x, Line1Vertex1.y), MathRoutines.MATH_GetLengthOfLine(Line1Vertex2.x, Line1Vertex2.y, Line2Vertex1.x, Line2Vertex1.y))
            Exit Function
        End If

        'Check if the entire wall is a duplicate with the neighboring wall
        'This check should not matter if it checks if they are identical or if it checks only one point
        If MathRoutines.MATH_PointBetween(Line1Vertex1, Line2Vertex1, Line2Vertex2) AndAlso _
           MathRoutines.MATH_PointBetween(Line1Vertex2, Line2Vertex1, Line2Vertex2) Then
            'Add the entire distance between Line 1
            LinesOverlapGetLength = MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line1Vertex2.x, Line1Vertex2.y)
            Exit Function
        ElseIf MathRoutines.MATH_PointBetween(Line2Vertex1, Line1Vertex1, Line1Vertex2) AndAlso _
               MathRoutines.MATH_PointBetween(Line2Vertex2, Line1Vertex1, Line1Vertex2) Then
            'Add the entire distance between Line 2
            LinesOverlapGetLength = MathRoutines.MATH_GetLengthOfLine(Line2Vertex1.x, Line2Vertex1.y, Line2Vertex2.x, Line2Vertex2.y)
            Exit Function
        ElseIf MathRoutines.MATH_PointBetween(Line1Vertex1, Line2Vertex1, Line2Vertex2) AndAlso _
               MathRoutines.MATH_PointBetween(Line2Vertex1, Line1Vertex1, Line1Vertex2) Then
            'Line 1 distance
            LinesOverlapGetLength = MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line2Vertex1.x, Line2Vertex1.y)
            Exit Function
        ElseIf MathRoutines.MATH_PointBetween(Line1Vertex2, Line2Vertex1, Line2Vertex2) AndAlso _
               MathRoutines.MATH_PointBetween(Line2Vertex1, Line1Vertex1, Line1Vertex2) Then
            'Line 1 distance
            LinesOverlapGetLength = MathRoutines.MATH_GetLengthOfLine(Line1Vertex2.x, Line1Vertex2.y, Line2Vertex1.x, Line2Vertex1.y)
            Exit Function
        ElseIf MathRoutines.MATH_PointBetween(Line1Vertex1, Line2Vertex1, Line2Vertex2) AndAlso _
               MathRoutines.MATH_PointBetween(Line2Vertex2, Line1Vertex1, Line1Vertex2) Then
            'Line 1 distance
            LinesOverlapGetLength = MathRoutines.MATH_GetLengthOfLine(Line1Vertex1.x, Line1Vertex1.y, Line2Vertex2.x, Line2Vertex2.y)
            Exit Function
        ElseIf MathRoutines.MATH_PointBetween(Line1Vertex2, Line2Vertex1, Line2Vertex2) AndAlso _
               MathRoutines.MATH_PointBetween(Line2Vertex2, Line1Vertex1, Line1Vertex2) Then
            'Line 1 distance
            LinesOverlapGetLength = MathRoutines.MATH_GetLengthOfLine(Line1Vertex2.x, Line1Vertex2.y, Line2Vertex2.x, Line2Vertex2.y)
            Exit Function
        End If

    End Function

    Private Function VertexIsOnOutterPolygon(ByRef MyVertex As Tessellation.Vertex, _
                                            ByRef RoofPolyVertices() As Tessellation.Vertex, _
                                            Optional ByRef CompareZcoords As Boolean = True) As Boolean
        'Checks if the point is on the roof polygon.
        Dim i, j As Integer
        Dim myRoofPolyVertices() As Tessellation.Vertex
        Dim myMyVertex As Tessellation.Vertex
        VertexIsOnOutterPolygon = False

        ' Works on copies because both parameters are ByRef; zeroing z in place would flatten
        ' the caller's roof outline and vertex.
        ReDim myRoofPolyVertices(UBound(RoofPolyVertices))

        For i = 0 To UBound(RoofPolyVertices)
            myRoofPolyVertices(i).x = RoofPolyVertices(i).x
            myRoofPolyVertices(i).y = RoofPolyVertices(i).y
            myRoofPolyVertices(i).z = RoofPolyVertices(i).z
        Next
        myMyVertex.x = MyVertex.x
        myMyVertex.y = MyVertex.y
        myMyVertex.z = MyVertex.z

        If CompareZcoords = False Then
            For i = 0 To UBound(myRoofPolyVertices)
                myRoofPolyVertices(i).z = 0
            Next
            myMyVertex.z = 0
        End If

        For i = 0 To UBound(myRoofPolyVertices)
            If MathRoutines.MATH_PointsEqual(myMyVertex, myRoofPolyVertices(i), CompareZcoords) Then
                Return True
            End If
        Next

        For i = 0 To UBound(myRoofPolyVertices)
            ' j wraps to 0 so the closing side from the last vertex back to the first is
            ' tested.
            j = (i + 1) Mod (UBound(myRoofPolyVertices) + 1)
            If MathRoutines.MATH_PointBetween(myMyVertex, myRoofPolyVertices(i), myRoofPolyVertices(j)) Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns the index of the first outline side, running from that vertex to the next, that
    ''' LinesOverlap reports for the edge, or -1 when none does.
    ''' </summary>
    Private Function StartingVertexOfEdgeOnOutterPolygon(ByRef Edge As EdgeType, ByRef RoofPoly As Surface) As Short
        'This function checks if the line is overlapping the roof polygon.
        Dim j As Integer
        StartingVertexOfEdgeOnOutterPolygon = -1

        For index = 0 To RoofPoly.NumVertices - 1
            j = ((index + 1) Mod (RoofPoly.NumVertices))

            If LinesOverlap(RoofPoly.Vertices(index), RoofPoly.Vertices(j), DrawingRendering.RoofPointToVertex(Edge(0)), _
                                                                            DrawingRendering.RoofPointToVertex(Edge(1))) Then
                Return index
            End If

        Next

    End Function
    Private Function EdgeIsOnOutterPolygon(ByRef Edge As EdgeType, _
                                            ByRef RoofPoly As Surface) As Boolean
        'This function checks if the line is overlapping the roof polygon.
        EdgeIsOnOutterPolygon = False

        If StartingVertexOfEdgeOnOutterPolygon(Edge, RoofPoly) > -1 Then
            Return True
        End If

    End Function


#End Region

End Class
