' Measures the house geometry held by DrawingGeometry: it takes named rendering settings into
' fields and sums space floor areas over levels. It also totals how much of each slab floor and
' first-level wall lies on the outline of a whole level-2 floor, and samples wall heights to find
' the wall area that can hold windows. SetRenderingOption takes settings as text and throws on any
' name it does not recognise. UpdateExtFoundationPerimeterSurfaces adds its results into the
' shared Surfaces array rather than returning them. GetWallAreaForWindows depends on
' GetWallHeightsArrayForWindows, which slices a wall at fixed steps along its plan axis and
' intersects each slice with the wall outline drawn in elevation. The two agree on a 0.5 step.
Imports System.Math
Imports OpenTK
Imports MELTEBEX.BEopt.ObjLibVB.MathRoutines
Imports MELTEBEX.BEopt.ObjLibVB.EnergyPlusParser
Imports MELTEBEX.BEopt.BEoptCommon
Imports OpenTK.Graphics.OpenGL

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

#Region "3D Rendering Data Structure Declarations"

#End Region

#Region "Base House Geometry Routines"

    ''' <summary>
    ''' Maps one named setting onto a field or array element. Names match case-insensitively because
    ''' both sides pass through UCase, so "azimuth" and "AZIMUTH" both reach the first case.
    ''' Single.TryParse and Boolean.TryParse write straight into the target, and on text they cannot
    ''' parse they store 0 or False. A bad value therefore clears the setting instead of keeping the
    ''' earlier one.
    ''' </summary>
    Public Overridable Sub SetRenderingOption(ByVal SimVarName As String, ByVal SimVarValue As String)
        Select Case UCase(SimVarName)
            Case UCase("Azimuth") : Single.TryParse(SimVarValue, BuildingOrientation)
            Case UCase("EavesDepth") : Single.TryParse(SimVarValue, EavesDepth)
            Case UCase("NeighborOffsetLeft") : Single.TryParse(SimVarValue, LeftNeighborOffsetX)
            Case UCase("NeighborOffsetRight") : Single.TryParse(SimVarValue, RightNeighborOffsetX)
            Case UCase("NeighborOffsetBack") : Single.TryParse(SimVarValue, BackNeighborOffsetX)
            Case UCase("NeighborOffsetFront") : Single.TryParse(SimVarValue, FrontNeighborOffsetX)
            Case UCase("OverhangDepth") : Single.TryParse(SimVarValue, OverhangDepth)
            ' OverhangAvailable is indexed (story, side), with story 1 to 4 and side 1 front, 2
            ' back, 3 left, 4 right, as the case names lay out.
            Case UCase("OverhangFirstStoryFront") : Boolean.TryParse(SimVarValue, OverhangAvailable(1, 1))
            Case UCase("OverhangFirstStoryBack") : Boolean.TryParse(SimVarValue, OverhangAvailable(1, 2))
            Case UCase("OverhangFirstStoryLeft") : Boolean.TryParse(SimVarValue, OverhangAvailable(1, 3))
            Case UCase("OverhangFirstStoryRight") : Boolean.TryParse(SimVarValue, OverhangAvailable(1, 4))
            Case UCase("OverhangSecondStoryFront") : Boolean.TryParse(SimVarValue, OverhangAvailable(2, 1))
            Case UCase("OverhangSecondStoryBack") : Boolean.TryParse(SimVarValue, OverhangAvailable(2, 2))
            Case UCase("OverhangSecondStoryLeft") : Boolean.TryParse(SimVarValue, OverhangAvailable(2, 3))
            Case UCase("OverhangSecondStoryRight") : Boolean.TryParse(SimVarValue, OverhangAvailable(2, 4))
            Case UCase("OverhangThirdStoryFront") : Boolean.TryParse(SimVarValue, OverhangAvailable(3, 1))
            Case UCase("OverhangThirdStoryBack") : Boolean.TryParse(SimVarValue, OverhangAvailable(3, 2))
            Case UCase("OverhangThirdStoryLeft") : Boolean.TryParse(SimVarValue, OverhangAvailable(3, 3))
            Case UCase("OverhangThirdStoryRight") : Boolean.TryParse(SimVarValue, OverhangAvailable(3, 4))
            Case UCase("OverhangFourthStoryFront") : Boolean.TryParse(SimVarValue, OverhangAvailable(4, 1))
            Case UCase("OverhangFourthStoryBack") : Boolean.TryParse(SimVarValue, OverhangAvailable(4, 2))
            Case UCase("OverhangFourthStoryLeft") : Boolean.TryParse(SimVarValue, OverhangAvailable(4, 3))
            Case UCase("OverhangFourthStoryRight") : Boolean.TryParse(SimVarValue, OverhangAvailable(4, 4))
            Case UCase("OverhangOffset") : Single.TryParse(SimVarValue, OverhangOffset)
            Case UCase("OverhangWidthExtension") : Single.TryParse(SimVarValue, OverhangWidthExtension)
            'Single variables that get translated to multi-surface layout:
            Case UCase("WindowAreaWallRatioFront")
                ' A window ratio or area whose text fails to parse ends as 0.0, so that side gets
                ' no window area from this setting.
                If Not Single.TryParse(SimVarValue, WindowAreaWallRatioFront) Then
                    WindowAreaWallRatioFront = 0.0
                End If
            Case UCase("WindowAreaWallRatioBack")
                If Not Single.TryParse(SimVarValue, WindowAreaWallRatioBack) Then
                    WindowAreaWallRatioBack = 0.0
                End If
            Case UCase("WindowAreaWallRatioLeft")
                If Not Single.TryParse(SimVarValue, WindowAreaWallRatioLeft) Then
                    WindowAreaWallRatioLeft = 0.0
                End If
            Case UCase("WindowAreaWallRatioRight")
                If Not Single.TryParse(SimVarValue, WindowAreaWallRatioRight) Then
                    WindowAreaWallRatioRight = 0.0
                End If
            Case UCase("WindowAreaFractionOfTotalBack")
                If Not Single.TryParse(SimVarValue, WindowAreaFractionOfTotalBack) Then
                    WindowAreaFractionOfTotalBack = 0.0
                End If
            Case UCase("WindowAreaFractionOfTotalFront")
                If Not Single.TryParse(SimVarValue, WindowAreaFractionOfTotalFront) Then
                    WindowAreaFractionOfTotalFront = 0.0
                End If
            Case UCase("WindowAreaFractionOfTotalLeft")
                If Not Single.TryParse(SimVarValue, WindowAreaFractionOfTotalLeft) Then
                    WindowAreaFractionOfTotalLeft = 0.0
                End If
            Case UCase("WindowAreaFractionOfTotalRight")
                If Not Single.TryParse(SimVarValue, WindowAreaFractionOfTotalRight) Then
                    WindowAreaFractionOfTotalRight = 0.0
                End If
            Case UCase("WindowAreaFractionOfWallArea")
                If Not Single.TryParse(SimVarValue, WindowAreaFractionOfWallArea) Then
                    WindowAreaFractionOfWallArea = 0.0
                End If
            Case UCase("WindowAreaSqftBack")
                If Not Single.TryParse(SimVarValue, WindowAreaSqftBack) Then
                    WindowAreaSqftBack = 0.0
                End If
            Case UCase("WindowAreaSqftFront")
                If Not Single.TryParse(SimVarValue, WindowAreaSqftFront) Then
                    WindowAreaSqftFront = 0.0
                End If
            ' DoorAreaSqft sits among the window inputs and follows the same rule: unparseable
            ' text gives 0.0.
            Case UCase("DoorAreaSqft")
                If Not Single.TryParse(SimVarValue, DoorAreaSqft) Then
                    DoorAreaSqft = 0.0
                End If
            Case UCase("WindowAreaSqftLeft")
                If Not Single.TryParse(SimVarValue, WindowAreaSqftLeft) Then
                    WindowAreaSqftLeft = 0.0
                End If
            Case UCase("WindowAreaSqftRight")
                If Not Single.TryParse(SimVarValue, WindowAreaSqftRight) Then
                    WindowAreaSqftRight = 0.0
                End If
            ' The four perimeter-area ratio names are accepted and ignored so they do not fall
            ' into the Case Else below, which throws for any other unknown name.
            Case UCase("WindowAreaPerimeterAreaRatioFront"), UCase("WindowAreaPerimeterAreaRatioBack"), UCase("WindowAreaPerimeterAreaRatioLeft"), UCase("WindowAreaPerimeterAreaRatioRight")
                'Do nothing
            Case Else : Throw New System.Exception("Unrecognized rendering variable: " & SimVarName)
        End Select
    End Sub

    ''' <summary>
    ''' Collapses per-level areas into one total per space. ReDim without Preserve gives SpaceArea
    ''' indices 0 to NumSpaces, all zero, so the += starts fresh on every call. Only levels 1 to 5
    ''' are added, and level index 0 is left out. SpaceAreaByLevel must reach index 5 in its first
    ''' dimension and NumSpaces in its second. Example: a space with 600 on level 1 and 400 on level
    ''' 2 totals 1000.
    ''' </summary>
    Private Sub GetSpaceAreas(ByRef SpaceArea() As Single, ByRef SpaceAreaByLevel(,) As Single)
        ReDim SpaceArea(NumSpaces)
        For SpaceNum As UShort = 0 To NumSpaces
            For LevelNum As Integer = 1 To 5
                SpaceArea(SpaceNum) += SpaceAreaByLevel(LevelNum, SpaceNum)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The two 1 by 1 arrays are placeholders that GetSpaceAreasByLevel fills. Only the
    ''' disaggregate per-level table is summed into the result, and the aggregate one is dropped.
    ''' </summary>
    Private Sub GetSpaceAreas(ByRef SpaceAreaDisaggregate() As Single)
        Dim SpaceAreaAggregateByLevel(0, 0) As Single
        Dim SpaceAreaDisaggregateByLevel(0, 0) As Single
        GetSpaceAreasByLevel(SpaceAreaAggregateByLevel, SpaceAreaDisaggregateByLevel)
        GetSpaceAreas(SpaceAreaDisaggregate, SpaceAreaDisaggregateByLevel)
    End Sub

    'This function determines the exterior foundation perimeter for each floor surface, 
    '  and returns that information by populating the IVisualSurface object array.
    Private Sub UpdateExtFoundationPerimeterSurfaces()

        ' ParentLine and TestLine are reused for every edge compared below. Only their X and Y are
        ' written, so the overlap tests work on the plan positions of the edges.
        Dim ParentLine As New EdgeType
        Dim TestLine As New EdgeType
        For NumSurface As Integer = 0 To NumSurfaces - 1
            ' Each level-2 FloorWhole surface serves as an outline. With more than one such
            ' surface, each one adds its own overlaps to the same totals.
            If Surfaces(NumSurface).SurfaceLevel <> 2 OrElse Surfaces(NumSurface).SurfaceType <> Surface.SurfaceTypeEnum.FloorWhole Then Continue For

            Dim LineArray() As EdgeType

            'loop through each kiva space
            For TestNumSurface As Integer = 0 To NumSurfaces - 1
                ' Only level-2 FloorSim surfaces with a Ground space below and a Living space
                ' above are measured. Slab perimeter is thus counted just for living-space slabs
                ' that sit on ground.
                If (Surfaces(TestNumSurface).SurfaceLevel <> 2) OrElse (Surfaces(TestNumSurface).SurfaceType <> Surface.SurfaceTypeEnum.FloorSim) OrElse (spaces(Surfaces(TestNumSurface).SpaceBelow).SpaceType <> Space.SpaceTypeEnum.Ground) OrElse (spaces(Surfaces(TestNumSurface).SpaceAbove).SpaceType <> Space.SpaceTypeEnum.Living) Then Continue For

                'loop thru the parent surface lines 
                LineArray = New EdgeType() {New EdgeType}
                For NumLine As Integer = 0 To Surfaces(NumSurface).NumVertices - 1
                    ' Edge NumLine runs from the previous vertex to this one, wrapping around.
                    ' With 4 vertices, NumLine 0 gives LastPointNum (0 - 1 + 4) Mod 4 = 3, which
                    ' is the closing edge from 3 to 0. Adding NumVertices before Mod keeps the
                    ' index from going negative.
                    Dim LastPointNum As Integer = (NumLine - 1 + Surfaces(NumSurface).NumVertices) Mod Surfaces(NumSurface).NumVertices
                    ParentLine(0).X = CSng(Surfaces(NumSurface).Vertices(LastPointNum).x)
                    ParentLine(0).Y = CSng(Surfaces(NumSurface).Vertices(LastPointNum).y)
                    ParentLine(1).X = CSng(Surfaces(NumSurface).Vertices(NumLine).x)
                    ParentLine(1).Y = CSng(Surfaces(NumSurface).Vertices(NumLine).y)

                    'now determine if this section of the parent line overlaps with the 
                    ' "test surface" (i.e., the potential child surface)
                    'loop thru this line's section and determine if it overlaps with other surfaces
                    For TestNumLine As Integer = 0 To Surfaces(TestNumSurface).NumVertices - 1
                        Dim TestLastPointNum As Integer = (TestNumLine - 1 + Surfaces(TestNumSurface).NumVertices) Mod Surfaces(TestNumSurface).NumVertices
                        TestLine(0).X = CSng(Surfaces(TestNumSurface).Vertices(TestLastPointNum).x)
                        TestLine(0).Y = CSng(Surfaces(TestNumSurface).Vertices(TestLastPointNum).y)
                        TestLine(1).X = CSng(Surfaces(TestNumSurface).Vertices(TestNumLine).x)
                        TestLine(1).Y = CSng(Surfaces(TestNumSurface).Vertices(TestNumLine).y)

                        'if this line section DOES overlap with the current line being 
                        ' checked for overlap with the parent line, then store the overlap length
                        If LinesOverlap(RoofPointToVertex(ParentLine(0)), RoofPointToVertex(ParentLine(1)), RoofPointToVertex(TestLine(0)), RoofPointToVertex(TestLine(1))) Then
                            ' The overlap length is added, not assigned, so a slab touching
                            ' several outline edges gets their sum on top of whatever
                            ' SlabFloorExtPerimeter already held. Example: a slab edge from 0 to
                            ' 20 lying on an outline edge from 0 to 30 adds 20.
                            Surfaces(TestNumSurface).SlabFloorExtPerimeter += LinesOverlapGetLength(RoofPointToVertex(ParentLine(0)), RoofPointToVertex(ParentLine(1)), RoofPointToVertex(TestLine(0)), RoofPointToVertex(TestLine(1)))
                            ' The matching test edge is deep-copied because TestLine is
                            ' overwritten on the next pass through the loop.
                            ReDim Preserve LineArray(UBound(LineArray) + 1)
                            LineArray(UBound(LineArray)) = TestLine.EdgeTypeDeepCopy
                        End If

                    Next
                Next
                ' The corner count is zeroed for every qualifying slab once its perimeter has been
                ' gathered against this outline.
                Surfaces(TestNumSurface).SlabFloorNumNetPerimeterCorners = 0
            Next

            'wall foundation: extended perimeter (inside + exposed + outside perimeters)
            For WallNumSurface As Integer = 0 To NumSurfaces - 1

                ' Only level-1 surfaces of type Wall receive a foundation perimeter.
                If (Surfaces(WallNumSurface).SurfaceLevel <> 1) OrElse (Surfaces(WallNumSurface).SurfaceType <> Surface.SurfaceTypeEnum.Wall) Then Continue For

                ' A wall's plan line comes from its first two vertices, so vertices 0 and 1 must
                ' span the wall's length in plan for the overlap to be right.
                TestLine(0).X = CSng(Surfaces(WallNumSurface).Vertices(0).x)
                TestLine(0).Y = CSng(Surfaces(WallNumSurface).Vertices(0).y)
                TestLine(1).X = CSng(Surfaces(WallNumSurface).Vertices(1).x)
                TestLine(1).Y = CSng(Surfaces(WallNumSurface).Vertices(1).y)

                ' Each wall is compared with the edges of the current outline, wrapping from the
                ' last vertex to the first as in the slab loop.
                For ParentNumLine As Integer = 0 To Surfaces(NumSurface).NumVertices - 1
                    'loop our way around each line in the parent floor surface
                    Dim ParentLastPointNum As Integer = (ParentNumLine - 1 + Surfaces(NumSurface).NumVertices) Mod Surfaces(NumSurface).NumVertices

                    ParentLine(0).X = CSng(Surfaces(NumSurface).Vertices(ParentLastPointNum).x)
                    ParentLine(0).Y = CSng(Surfaces(NumSurface).Vertices(ParentLastPointNum).y)
                    ParentLine(1).X = CSng(Surfaces(NumSurface).Vertices(ParentNumLine).x)
                    ParentLine(1).Y = CSng(Surfaces(NumSurface).Vertices(ParentNumLine).y)

                    If LinesOverlap(RoofPointToVertex(ParentLine(0)), RoofPointToVertex(ParentLine(1)), RoofPointToVertex(TestLine(0)), RoofPointToVertex(TestLine(1))) Then
                        Surfaces(WallNumSurface).WallFoundationExtPerimeter += LinesOverlapGetLength(RoofPointToVertex(ParentLine(0)), RoofPointToVertex(ParentLine(1)), RoofPointToVertex(TestLine(0)), RoofPointToVertex(TestLine(1)))

                        ' Exit For stops at the first outline edge the wall overlaps, in vertex
                        ' order. A wall running past a corner onto a second edge only gets the
                        ' first edge's overlap added.
                        Exit For
                    End If

                Next ParentNumLine
            Next WallNumSurface
        Next NumSurface

    End Sub

    ''' <summary>
    ''' With (0,0) to (12,0) the x values differ, so 12 is returned. With (3,0) to (3,8) they match,
    ''' so 8 is returned. A sloped line returns only its x span.
    ''' </summary>
    Private Function GetWallWidth(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        'Returns the width of wall surface with endpoints (x1,y1) (x2,y2), based on assumption of rectangular vertices

        If x1 <> x2 Then
            Return Abs(x2 - x1)
        Else
            Return Abs(y2 - y1)
        End If

    End Function

    ''' <summary>
    ''' Returns the largest z among the vertices. The search starts at -10000, so an empty array
    ''' (UBound -1) skips the loop and returns -10000.
    ''' </summary>
    Private Function GetSurfaceHighestZcoord(ByRef Vertices() As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex) As Double

        Dim HighestZcoord As Double = -10000
        For VertexNum As Integer = 0 To UBound(Vertices)
            If Vertices(VertexNum).z >= HighestZcoord Then HighestZcoord = Vertices(VertexNum).z
        Next
        Return HighestZcoord

    End Function

    ''' <summary>
    ''' Spaces marked as under the roof report zero height without looking at levels. Other spaces
    ''' take the absolute gap between the top and bottom that GetLevelTopBottom fills for this space
    ''' and level, so the order of the two values does not matter.
    ''' </summary>
    Private Function GetSpaceHeight(ByRef LevelNum As Short, ByRef SpaceNum As Integer) As Single

        If spaces(SpaceNum).IsUnderRoof Then
            Return 0.0
        Else
            Dim TempLevelBottom As Single
            Dim TempLevelTop As Single
            GetLevelTopBottom(SpaceNum, LevelNum, TempLevelTop, TempLevelBottom, False)
            Return Abs(TempLevelTop - TempLevelBottom)
        End If

    End Function

    ''' <summary>
    ''' Returns the smallest z among the vertices, starting from 10000, and returns 10000 for an
    ''' empty array. GetWallHeightsArrayForWindows uses this value as the wall base.
    ''' </summary>
    Private Function GetSurfaceLowestZcoord(ByRef Vertices() As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex) As Double

        Dim HighestZcoord As Double = 10000
        For VertexNum As Integer = 0 To UBound(Vertices)
            If Vertices(VertexNum).z <= HighestZcoord Then HighestZcoord = Vertices(VertexNum).z
        Next
        Return HighestZcoord

    End Function

    ''' <summary>
    ''' The area comes from wall heights sampled every 0.5 ft and added up as trapezoids. A step
    ''' counts only when the heights on both sides of it reach MinWallHeightFt, and only within a
    ''' run at least MinWindowWidth long.
    ''' </summary>
    Private Function GetWallAreaForWindows(ByRef WallSurface As Surface, ByRef MinWallHeightFt As Single, ByRef SubtractDoorWidth As Boolean, ByRef FrontDoorGapX As Single, ByRef MinWindowWidth As Single) As Single
        'Returns area of wall surface, adjusted for door areas (width only) or small window areas if specified

        Dim WallHeightsFt() As Single
        Dim WallArea As Single = 0
        Dim y As Integer
        Dim BreakHeight As Single
        Dim WindowWidth As Single = 0.0

        ' dum1 receives the positions of the tall sections, which this method does not use. Only
        ' the heights are needed here.
        Dim dum1(0) As EdgeType
        ' The 0.5 step passed here must match the 0.5 strip width used in the area sums below.
        WallHeightsFt = GetWallHeightsArrayForWindows(WallSurface, 0.5, MinWallHeightFt, dum1)
        ' BreakHeight carries the previous sample's height, so each step can be measured between
        ' two neighbouring samples.
        BreakHeight = WallHeightsFt(0)
        Dim LocalWallWidth As Single = 0.0

        'Loop through wall width and increment area based on wall height, taking max height if window width meets minimum for alternative heights
        For x As Integer = 1 To WallHeightsFt.Length - 1
            ' Each step is a trapezoid 0.5 wide whose sides are the previous and current heights:
            ' heights 8 and 7 add 0.5 × 7.5 = 3.75. WindowWidth collects the area of the open run
            ' and LocalWallWidth its length, so a run that turns out too narrow can be taken out
            ' whole.
            If BreakHeight >= MinWallHeightFt AndAlso WallHeightsFt(x) >= MinWallHeightFt Then
                WallArea += 0.5 * (BreakHeight + WallHeightsFt(x)) / 2.0
                WindowWidth += 0.5 * (BreakHeight + WallHeightsFt(x)) / 2.0
                LocalWallWidth += 0.5
            Else
                ' When a run breaks, its area is removed if it is shorter than MinWindowWidth.
                ' Example: heights 8,8,8,3,8,8 with MinWallHeightFt 6 and MinWindowWidth 1. Steps
                ' 1 and 2 add 4 each in a 1.0 ft run, which is kept. Steps 3 and 4 break. Step 5
                ' adds 4 in a 0.5 ft run, which the check after the loop removes, leaving 8.
                If LocalWallWidth < MinWindowWidth Then
                    WallArea -= WindowWidth
                End If
                WindowWidth = 0.0
                LocalWallWidth = 0.0
            End If
            BreakHeight = WallHeightsFt(x)
        Next x
        ' The last run has no break after it, so the width test is repeated once the loop ends.
        If LocalWallWidth < MinWindowWidth Then
            WallArea -= WindowWidth
        End If

        'Account for doors
        If SubtractDoorWidth AndAlso WallSurface.WallHasDoor Then
            ' Doors are read from index 1, so entry 0 of Doors is never subtracted.
            For y = 1 To UBound(WallSurface.Doors)
                ' The width is the door's x span plus a gap on each side. A door from x 10 to 13
                ' with FrontDoorGapX 0.5 is 4 wide. It is removed at the first sampled height,
                ' WallHeightsFt(0), so with a height of 8 the area drops by 32.
                Dim DoorWidth As Single = Abs(WallSurface.Doors(y).Vertices(0).x - WallSurface.Doors(y).Vertices(1).x) + 2 * FrontDoorGapX
                WallArea -= DoorWidth * WallHeightsFt(0)
            Next
        End If

        Return WallArea

    End Function

    ''' <summary>
    ''' Returns the wall's height at each step along its plan axis. ReturnWallPositions receives the
    ''' stretches where the height reaches MinWallHeightFt, as edges placed back in 3D on the wall
    ''' plane.
    ''' </summary>
    Private Function GetWallHeightsArrayForWindows(ByRef WallSurface As Surface, ByRef StepIncrement As Single, ByVal MinWallHeightFt As Double, ByRef ReturnWallPositions() As EdgeType) As Single()

        Dim WallHeightsFt() As Single
        Dim TempWallHeightsFt() As Single
        Dim LineIsHorizontal As Boolean
        Dim TempLeftSurfaceNum As Integer
        Dim TempRightSurfaceNum As Integer
        Dim TempRightPoint As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim LineCrossingPoint As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim BreakPoint As New MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim TestIntercept As EdgeType = New EdgeType()
        Dim TestLine As EdgeType = New EdgeType()
        Dim Ulength As Single
        ReDim ReturnWallPositions(0)
        ReturnWallPositions(0) = New EdgeType()
        Dim ReturnWallPositionsUBound As Integer
        Dim MinXInWall As Single
        Dim MaxXInWall As Single
        Dim SurfaceZ As Single
        Dim y As Integer
        Dim WallCoord As Single
        Dim WallHeightUBound As Integer

        With WallSurface
            'assume that the surface is flat
            SurfaceZ = CSng(GetSurfaceLowestZcoord(.Vertices))
            ' IsHorizWall decides whether the wall runs along x or y. MinXInWall and MaxXInWall
            ' then hold the span along that axis, whichever it is.
            LineIsHorizontal = IsHorizWall(.Vertices)

            'get the start & end XY coordinates for the wall based on the XY of the current "z" coordinate
            MinXInWall = 9999999.0
            MaxXInWall = -9999999.0
            For TempLeftSurfaceNum = 0 To .NumVertices - 1
                If LineIsHorizontal Then
                    If .Vertices(TempLeftSurfaceNum).x < MinXInWall Then MinXInWall = CSng(.Vertices(TempLeftSurfaceNum).x)
                    If .Vertices(TempLeftSurfaceNum).x > MaxXInWall Then MaxXInWall = CSng(.Vertices(TempLeftSurfaceNum).x)
                Else
                    If .Vertices(TempLeftSurfaceNum).y < MinXInWall Then MinXInWall = CSng(.Vertices(TempLeftSurfaceNum).y)
                    If .Vertices(TempLeftSurfaceNum).y > MaxXInWall Then MaxXInWall = CSng(.Vertices(TempLeftSurfaceNum).y)
                End If
            Next

            'create new list of wall heights and assign them 
            ReDim WallHeightsFt(CInt((MaxXInWall - MinXInWall) / StepIncrement))

            ' The heights array above has CInt(span / StepIncrement) + 1 entries, so a 12 ft wall
            ' at 0.5 gets indices 0 to 24, and any entry no sample reaches stays 0. A rectangular
            ' wall takes one height from GetRectangularWallHeight and stores it at every sample.
            If MathRoutines.MATH_SurfaceIsRectangular(.Vertices, .NumVertices) Then
                'For a rectangular wall, the height is simply the vertical distance between vertices on either side.
                WallCoord = GetRectangularWallHeight(WallSurface)
                WallHeightUBound = 0
                Dim StartCoord As Single = MinXInWall
                Dim EndCoord As Single = MaxXInWall
                Dim Increment As Single = StepIncrement
                For CurrentCoord As Single = StartCoord To EndCoord Step Increment
                    WallHeightsFt(WallHeightUBound) = WallCoord
                    WallHeightUBound += 1
                Next
                ' A rectangular wall that is tall enough gets one position, from vertex 0 to the
                ' first vertex that is not the same point. A shorter wall leaves
                ' ReturnWallPositions(0) as a blank edge.
                If WallCoord >= MinWallHeightFt Then
                    ReturnWallPositions(0)(0) = VertexToRoofPoint(.Vertices(0))
                    For y = 1 To UBound(.Vertices)
                        If Not MATH_PointsEqual(.Vertices(0), .Vertices(y), False) Then
                            ReturnWallPositions(0)(1) = VertexToRoofPoint(.Vertices(y))
                            Exit For
                        End If
                    Next
                End If

            Else 'non-rectangular wall heights require checking where crossings of neighboring walls occur

                'Step through the wall and find the positions of neighboring crossing walls.  Test for wall width via splitting current wall segment between vertices for
                '  the current XY slice through the current wall surface.
                'NOTE: Assume that the ReturnWallPositions array goes from left --> right on the plan view.

                ReturnWallPositionsUBound = -1
                ' NoData in BreakPoint.x means no run of tall-enough slices is open yet.
                BreakPoint.x = NoData
                WallHeightUBound = 0
                Dim StartCoord As Single = MinXInWall
                Dim EndCoord As Single = MaxXInWall
                Dim Increment As Single = StepIncrement
                For CurrentCoord As Single = StartCoord To EndCoord Step Increment
                    ' These are reset for each slice. TempRightPoint holds the slice's previous
                    ' crossing with the wall outline.
                    LineCrossingPoint.x = NoData
                    TempRightPoint.x = NoData
                    For TempLeftSurfaceNum = 0 To .NumVertices - 1
                        TempRightSurfaceNum = (TempLeftSurfaceNum + 1) Mod .NumVertices
                        'draw the wall "to scale", basically...
                        TestLine(0) = VertexToRoofPoint(.Vertices(TempLeftSurfaceNum))
                        TestLine(1) = VertexToRoofPoint(.Vertices(TempRightSurfaceNum))
                        If LineIsHorizontal Then
                            'create the "test intercept" line --> [TestIntercept]
                            TestIntercept(0).X = CurrentCoord
                            TestIntercept(0).Y = CSng(.Vertices(0).z - 100)
                            TestIntercept(1).X = CurrentCoord
                            TestIntercept(1).Y = TestIntercept(0).Y + 200
                            TestLine(0).Y = TestLine(0).Z
                            TestLine(1).Y = TestLine(1).Z
                        Else
                            'create the "test intercept" line --> [TestIntercept]
                            TestIntercept(0).Y = CurrentCoord
                            TestIntercept(0).X = CSng(.Vertices(0).z - 100)
                            TestIntercept(1).Y = CurrentCoord
                            TestIntercept(1).X = TestIntercept(0).X + 200
                            TestLine(0).X = TestLine(0).Z
                            TestLine(1).X = TestLine(1).Z
                        End If

                        'get the point of intercept of the two lines to determine "side of the house" location
                        LineCrossingPoint = MATH_GetIntersectionPointOfTwoLines(RoofPointToVertex(TestLine(0)), RoofPointToVertex(TestLine(1)), RoofPointToVertex(TestIntercept(0)), RoofPointToVertex(TestIntercept(1)), NoData, True, True)

                        ' The height at a slice is the distance between two crossings. The first
                        ' crossing found is only remembered, and the next one is paired with it.
                        If LineCrossingPoint.x <> NoData Then
                            'determine if the new vertical line needs to be created or added onto the current one
                            If TempRightPoint.x <> NoData Then
                                If LineIsHorizontal Then
                                    Ulength = CSng(Abs(LineCrossingPoint.y - TempRightPoint.y))
                                    ' For a gable, a pair of crossings lying wholly above the wall
                                    ' base counts as zero height and closes any open run. Only
                                    ' slices that reach down to the base are measured.
                                    If WallSurface.IsGable AndAlso CSng(Min(LineCrossingPoint.y, TempRightPoint.y)) > SurfaceZ Then
                                        Ulength = 0.0
                                        BreakPoint.x = NoData
                                    End If
                                Else
                                    Ulength = CSng(Abs(LineCrossingPoint.x - TempRightPoint.x))
                                    If WallSurface.IsGable AndAlso CSng(Min(LineCrossingPoint.x, TempRightPoint.x)) > SurfaceZ Then
                                        Ulength = 0.0
                                        BreakPoint.x = NoData
                                    End If
                                End If
                                ' Crossings 0.01 or less apart are not treated as a height, for
                                ' example the same vertex found on both edges that meet there. The
                                ' loop moves on and pairs the next crossing with this one.
                                If Ulength > 0.01 Then
                                    If Ulength >= MinWallHeightFt Then
                                        ' When a run is open, BreakPoint is its start. The latest
                                        ' position is stretched to this crossing if it begins at
                                        ' BreakPoint; otherwise a new segment from BreakPoint to
                                        ' this crossing is added. When no run is open, this
                                        ' crossing starts one.
                                        If BreakPoint.x <> NoData Then
                                            'add the new "section" to the 
                                            Dim NewSection As Boolean = True
                                            If ReturnWallPositionsUBound > -1 Then
                                                'determine if we can slide a "new" line segment onto a previous one
                                                Dim tempBool2 As Boolean = True
                                                If MATH_PointsEqual(RoofPointToVertex(ReturnWallPositions(ReturnWallPositionsUBound)(0)), BreakPoint, tempBool2) Then
                                                    ReturnWallPositions(ReturnWallPositionsUBound)(1) = VertexToRoofPoint(LineCrossingPoint)
                                                    NewSection = False
                                                End If
                                            End If

                                            If NewSection Then
                                                ReturnWallPositionsUBound += 1
                                                ReDim Preserve ReturnWallPositions(ReturnWallPositionsUBound)
                                                ReturnWallPositions(ReturnWallPositionsUBound) = New EdgeType
                                                ReturnWallPositions(ReturnWallPositionsUBound)(0) = VertexToRoofPoint(BreakPoint)
                                                ReturnWallPositions(ReturnWallPositionsUBound)(1) = VertexToRoofPoint(LineCrossingPoint)

                                            End If
                                        Else
                                            'add a new section for this height
                                            BreakPoint = LineCrossingPoint
                                        End If
                                    Else
                                        ' A slice shorter than the minimum closes the run, so the
                                        ' next tall slice starts a new segment.
                                        BreakPoint.x = NoData
                                    End If

                                    ' The height is stored for this sample, and Exit For keeps
                                    ' only the first valid pair found along the edges. A slice
                                    ' with no valid pair leaves 0 in its entry.
                                    WallHeightsFt(WallHeightUBound) = Ulength
                                    Exit For
                                End If
                            End If
                            TempRightPoint = LineCrossingPoint
                        End If
                    Next
                    WallHeightUBound += 1
                Next
                ' The positions were built in the elevation frame. This step moves the elevation
                ' height into Z and restores the wall's fixed plan coordinate, taken from vertex
                ' 0, on the other axis.
                For y = 0 To ReturnWallPositionsUBound
                    If LineIsHorizontal Then
                        ReturnWallPositions(y)(0).Z = ReturnWallPositions(y)(0).y
                        ReturnWallPositions(y)(1).Z = ReturnWallPositions(y)(1).y
                        ReturnWallPositions(y)(0).y = CSng(WallSurface.Vertices(0).y)
                        ReturnWallPositions(y)(1).y = CSng(WallSurface.Vertices(0).y)
                    Else
                        ReturnWallPositions(y)(0).Z = ReturnWallPositions(y)(0).x
                        ReturnWallPositions(y)(1).Z = ReturnWallPositions(y)(1).x
                        ReturnWallPositions(y)(0).x = CSng(WallSurface.Vertices(0).x)
                        ReturnWallPositions(y)(1).x = CSng(WallSurface.Vertices(0).x)
                    End If
                Next y
            End If

        End With

        'create new list of wall heights and assign them
        ReDim TempWallHeightsFt(WallHeightsFt.Length - 1)
        ' The heights are returned as a new copy of the array.
        Array.Copy(WallHeightsFt, TempWallHeightsFt, WallHeightsFt.Length)
        Return TempWallHeightsFt

    End Function


#End Region

End Class
