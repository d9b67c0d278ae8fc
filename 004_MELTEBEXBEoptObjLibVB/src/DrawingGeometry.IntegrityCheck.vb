' Checks a drawn building for geometry errors and supplies helpers for grid lookup, wall widths
' for windows, surface adjacency and finished floor area. IntegrityCheck clears GeometryErrorID
' and GeometryWarningID, then runs a fixed series of grid and surface tests that add flag values
' to them. It finishes by calling IntegrityCheckUpdateErrorsList, which decodes those sums into
' message text and raises it through BEoptEvent. The checks read shared class state: spaces,
' Surfaces, GridSpaceNumStored and the drawn-cell bounds passed in. GetSpaceAreas must fill the
' area array before GetFinishedFloorArea sums it.
Imports System.Xml.Serialization
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class DrawingGeometry
    Inherits BEoptCommon.DBProjectObject

#Region "Public Members"

#End Region

    ''' <summary>
    ''' Sums wall length, in 0.5 ft steps, where both neighbouring height samples reach
    ''' MinWallHeightFt. With MinWindowWidth &gt; 0, any run shorter than it is taken back out. For
    ''' example, heights 8,8,8,2,8,8 with a minimum of 7 give a 1.0 ft run; with MinWindowWidth 2
    ''' that run is removed, and the later 0.5 ft run is also short and removed, for a result of 0.
    ''' </summary>
    Private Function GetWallWidthForWindows(ByRef WallSurface As Surface, ByRef MinWallHeightFt As Double, ByRef SubtractDoorWidth As Boolean, ByRef FrontDoorGapX As Single, ByRef MinWindowWidth As Single) As Single
        Dim heights() As Single
        Dim width As Single
        Dim j As Integer
        Dim prevHeight As Single
        Dim Edges(0) As EdgeType
        Dim doorWidth As Single
        Dim n As Integer
        Dim runWidth As Single

        ' Samples are taken every 0.5 ft, so each neighbouring pair of samples spans 0.5 ft of
        ' wall; Edges is passed ByRef for the callee to fill.
        heights = GetWallHeightsArrayForWindows(WallSurface, 0.5F, MinWallHeightFt, Edges)
        prevHeight = heights(0)
        For j = 1 To UBound(heights, 1)
            If prevHeight >= MinWallHeightFt AndAlso heights(j) >= MinWallHeightFt Then
                width = CSng(width + 0.5)
                runWidth = CSng(runWidth + 0.5)
            Else
                ' A run ends when either sample falls below the minimum height; a run shorter than
                ' MinWindowWidth is removed from the total, since it was already added step by
                ' step.
                If MinWindowWidth > 0 AndAlso runWidth < MinWindowWidth Then
                    width -= runWidth
                End If
                runWidth = 0
            End If
            prevHeight = heights(j)
        Next
        ' The last run never reaches the Else branch when the wall ends high, so it gets the same
        ' short-run test here.
        If MinWindowWidth > 0 AndAlso runWidth < MinWindowWidth Then
            width -= runWidth
        End If

        If SubtractDoorWidth AndAlso WallSurface.WallHasDoor Then
            ' Doors are read from index 1 upward. Each door removes its horizontal span plus a gap
            ' on both sides, so a 3 ft door with a 0.5 ft gap removes 4 ft. Nothing here stops the
            ' result from going below zero.
            For n = 1 To UBound(WallSurface.Doors, 1)
                doorWidth = CSng(Math.Abs(WallSurface.Doors(n).Vertices(0).x - WallSurface.Doors(n).Vertices(1).x) + 2 * FrontDoorGapX)
                width -= doorWidth
            Next
        End If

        Return width
    End Function

    ''' <summary>
    ''' Returns the index just before the first LeftFt edge that lies beyond XposFeet. With LeftFt =
    ''' 0,2,4,6, an X of 3 stops at index 2 and gives 1. If no edge lies beyond X, the result stays
    ''' 0. If the first entry already lies beyond X, the result is LBound minus 1.
    ''' </summary>
    Public Function GetXgridCellNumFromPosFeet(ByVal XposFeet As Double) As Short
        Dim cellNum As Short = 0
        Dim i As Integer
        For i = LBound(CellPos.LeftFt, 1) To UBound(CellPos.LeftFt, 1)
            If CellPos.LeftFt(i) > XposFeet Then
                cellNum = CShort(i - 1)
                Exit For
            End If
        Next
        Return cellNum
    End Function

    ''' <summary>
    ''' Same search as the X version, but over TopFt; YposFeet is passed ByRef yet never changed.
    ''' </summary>
    Public Function GetYgridCellNumFromPosFeet(ByRef YposFeet As Double) As Short
        Dim cellNum As Short = 0
        Dim i As Integer
        For i = LBound(CellPos.TopFt, 1) To UBound(CellPos.TopFt, 1)
            If CellPos.TopFt(i) > YposFeet Then
                cellNum = CShort(i - 1)
                Exit For
            End If
        Next
        Return cellNum
    End Function

    Public Overridable Sub IntegrityCheck(ByRef WindowOffWall As Boolean, ByRef DrawnCellsBounds As DrawnCellsBoundary)
        Dim level, i, j, k As Integer
        Dim found As Boolean
        Dim spaceNum, spaceNumBelow As UShort
        Dim SpaceAreas(0) As Single

        ' Both totals are reset because every check below adds with +=, so flags from an earlier
        ' run would otherwise carry over.
        GeometryErrorID = 0
        GeometryWarningID = 0

        ' SpaceAreas is indexed by space number and is filled here before the area sum reads it.
        GetSpaceAreas(SpaceAreas)
        ' With no finished floor area, only the FFA error is reported and the remaining checks are
        ' skipped.
        If GetFinishedFloorArea(False, SpaceAreas) = 0 Then
            GeometryErrorID += GeometryError.FFA
            IntegrityCheckUpdateErrorsList()
            Exit Sub
        End If

        ' When the drawn bounds reach no level above 0, only the FoundationArea error is reported
        ' and the checks stop.
        If DrawnCellsBounds.MaxLvl <= 0 Then
            GeometryErrorID += GeometryError.FoundationArea
            IntegrityCheckUpdateErrorsList()
            Exit Sub
        End If

        ' No attic or living space above a roof
        found = False
        ' Walks each drawn column from the top level down to level 4, comparing each cell with the
        ' one below. The found flag and the Exit For at every nesting level make sure the flag is
        ' added only once. Adding the same value twice would carry into the next flag and decode
        ' as a different error.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                For level = DrawnCellsBounds.MaxLvl To 4 Step -1
                    spaceNumBelow = GridSpaceNumStored(level - 1, j, k)
                    spaceNum = GridSpaceNumStored(level, j, k)
                    If spaces(spaceNum).SpaceType <> 0 AndAlso Not spaces(spaceNum).IsShading AndAlso spaces(spaceNumBelow).IsUnderRoof Then
                        GeometryErrorID += GeometryError.SpaceAboveRoof
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' Garage must be on top of a slab
        found = False
        ' For every simulation floor that has a garage above it, each of its grid cells one level
        ' down must hold a Slab or PierBeam space.
        For i = 0 To NumSurfaces - 1
            With Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.FloorSim AndAlso spaces(.SpaceAbove).SpaceType = Space.SpaceTypeEnum.Garage Then
                    For Each gridCell As Cell In .HorizGridCells
                        If spaces(GridSpaceNumStored(.SurfaceLevel - 1, gridCell.X, gridCell.y)).SpaceType <> Space.SpaceTypeEnum.Slab AndAlso spaces(GridSpaceNumStored(.SurfaceLevel - 1, gridCell.X, gridCell.y)).SpaceType <> Space.SpaceTypeEnum.PierBeam Then
                            GeometryErrorID += GeometryError.GarageNotAboveSlab
                            found = True
                            Exit For
                        End If
                    Next
                End If
            End With
            If found Then Exit For
        Next

        ' Multistory space must be completely above other space
        For i = 0 To NumSurfaces - 1
            With Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.FloorSpace AndAlso spaces(.SpaceAbove).IsMultiSpace AndAlso spaces(.SpaceBelow).SpaceType = Space.SpaceTypeEnum.Outside Then
                    GeometryErrorID += GeometryError.Multistory
                    Exit For
                End If
            End With
        Next

        ' Foundation must be covered by living/garage space
        found = False
        ' Every grid cell of a floor under a foundation space must have a non-empty space one
        ' level up.
        For i = 0 To NumSurfaces - 1
            With Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.FloorSim AndAlso spaces(.SpaceAbove).IsFoundationSpace Then
                    For Each gridCell As Cell In .HorizGridCells
                        If spaces(GridSpaceNumStored(.SurfaceLevel + 1, gridCell.X, gridCell.y)).SpaceType = 0 Then
                            GeometryErrorID += GeometryError.FoundationCoverage
                            found = True
                            Exit For
                        End If
                    Next
                End If
            End With
            If found Then Exit For
        Next

        ' First story must be entirely over a foundation
        found = False
        ' Only simulation floors at level 2 are tested. Each of their cells at level 1 must be a
        ' foundation space or an MF space.
        For i = 0 To NumSurfaces - 1
            With Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.FloorSim AndAlso .SurfaceLevel = 2 Then
                    For Each gridCell As Cell In .HorizGridCells
                        If Not spaces(GridSpaceNumStored(.SurfaceLevel - 1, gridCell.X, gridCell.y)).IsFoundationSpace AndAlso Not spaces(GridSpaceNumStored(.SurfaceLevel - 1, gridCell.X, gridCell.y)).IsMFSpace Then
                            GeometryErrorID += GeometryError.FirstStory
                            found = True
                            Exit For
                        End If
                    Next
                End If
            End With
            If found Then Exit For
        Next

        ' Building cannot be covered by porch roof
        found = False
        ' Scans each column upward from level 3. The column scan ends at the first non-shading
        ' under-roof space or floor-only space, so a porch roof higher up that column is never
        ' tested.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                For level = 3 To DrawnCellsBounds.MaxLvl
                    spaceNumBelow = GridSpaceNumStored(level - 1, j, k)
                    spaceNum = GridSpaceNumStored(level, j, k)
                    If (spaces(spaceNum).IsUnderRoof AndAlso Not spaces(spaceNum).IsShading) OrElse spaces(spaceNum).IsFloorOnly Then
                        Exit For
                    End If
                    If spaces(spaceNum).SpaceType = Space.SpaceTypeEnum.PorchRoofOverhang AndAlso spaces(spaceNumBelow).SpaceType <> 0 AndAlso Not spaces(spaceNumBelow).IsShading Then
                        GeometryErrorID += GeometryError.PorchRoof
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' Building must be entirely covered by roof or deck
        found = False
        ' Scans down from the top; the first non-empty space in a column decides. The column
        ' passes if that space is under roof, floor-only or MF, and fails otherwise. A column with
        ' no space above level 1 passes.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                For level = DrawnCellsBounds.MaxLvl To 2 Step -1
                    spaceNumBelow = GridSpaceNumStored(level - 1, j, k)
                    spaceNum = GridSpaceNumStored(level, j, k)
                    If spaces(spaceNum).SpaceType <> 0 Then
                        If spaces(spaceNum).IsUnderRoof OrElse spaces(spaceNum).IsFloorOnly OrElse spaces(spaceNum).IsMFSpace Then
                            Exit For
                        End If
                        GeometryErrorID += GeometryError.RoofDeckCoverage
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' Roof must be completely over living/garage space
        found = False
        ' Fails when a non-shading under-roof space sits directly on an empty cell.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                For level = DrawnCellsBounds.MaxLvl To 3 Step -1
                    spaceNumBelow = GridSpaceNumStored(level - 1, j, k)
                    spaceNum = GridSpaceNumStored(level, j, k)
                    If spaces(spaceNum).SpaceType <> 0 AndAlso spaces(spaceNum).IsUnderRoof AndAlso Not spaces(spaceNum).IsShading AndAlso spaces(spaceNumBelow).SpaceType = 0 Then
                        GeometryErrorID += GeometryError.RoofBelow
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' Garage roof must be completely over garage space
        found = False
        ' Any GarageRoof cell must sit directly on a Garage cell.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                For level = DrawnCellsBounds.MaxLvl To 3 Step -1
                    spaceNumBelow = GridSpaceNumStored(level - 1, j, k)
                    spaceNum = GridSpaceNumStored(level, j, k)
                    If spaces(spaceNum).SpaceType = Space.SpaceTypeEnum.GarageRoof AndAlso spaces(spaceNumBelow).SpaceType <> Space.SpaceTypeEnum.Garage Then
                        GeometryErrorID += GeometryError.GarageRoof
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' Open to Below space cannot be covering the garage
        found = False
        ' Only levels 3 and 2 are compared, so this test catches Open to Below directly over a
        ' garage on the level beneath. The check at the end of the inner loop is never reached
        ' once found is set, because Exit For has already left that loop.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                spaceNumBelow = GridSpaceNumStored(2, j, k)
                spaceNum = GridSpaceNumStored(3, j, k)
                If spaces(spaceNum).SpaceType = Space.SpaceTypeEnum.OpentoBelow AndAlso spaces(spaceNumBelow).SpaceType = Space.SpaceTypeEnum.Garage Then
                    GeometryErrorID += GeometryError.TwoStoryGarage
                    found = True
                    Exit For
                End If
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' This warning is not derived here; it comes from the caller's flag.
        If WindowOffWall Then
            GeometryWarningID += GeometryWarning.WindowOffWall
        End If

        ' Garages should typically be covered by garage roof
        found = False
        ' Warns when a garage has a plain unfinished under-roof space above it, unless that space
        ' is cathedral or shading.
        For j = DrawnCellsBounds.MinX To DrawnCellsBounds.MaxX
            For k = DrawnCellsBounds.MinY To DrawnCellsBounds.MaxY
                For level = DrawnCellsBounds.MaxLvl To 3 Step -1
                    spaceNumBelow = GridSpaceNumStored(level - 1, j, k)
                    spaceNum = GridSpaceNumStored(level, j, k)
                    If spaces(spaceNumBelow).SpaceType = Space.SpaceTypeEnum.Garage AndAlso Not spaces(spaceNum).IsCathedralSpace AndAlso spaces(spaceNum).IsUnderRoof AndAlso Not spaces(spaceNum).IsShading AndAlso Not spaces(spaceNum).IsFinished Then
                        GeometryWarningID += GeometryWarning.GarageRoof
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
            If found Then Exit For
        Next

        ' Runs even when nothing was flagged, so a clean building still raises a " No errors."
        ' message.
        IntegrityCheckUpdateErrorsList()
    End Sub

    ''' <summary>
    ''' Finds the surfaces that have an edge overlapping the given edge. SkipSurfaceNum is compared
    ''' with the list index, not with a surface's own number.
    ''' </summary>
    Public Overridable Function GetSurfacesAdjacentToEdge(ByRef EdgeV1 As Tessellation.Vertex, ByRef EdgeV2 As Tessellation.Vertex, ByVal SkipSurfaceNum As Short, ByRef SurfacesToSearch As SurfaceArrayList) As Short()
        Dim result(0) As Short
        Dim i, j, k As Integer
        ' The array starts with one element, so the result always begins with a 0 entry and
        ' matches follow it. Matches on surfaces 3 and 5 give {0, 3, 5}.
        Dim adjacent(0) As Short

        For i = 0 To SurfacesToSearch.Count - 1
            If i <> SkipSurfaceNum Then
                With SurfacesToSearch(i)
                    For j = 0 To .NumVertices - 1
                        ' Wrapping k to 0 closes the polygon, so the edge from the last vertex
                        ' back to the first is tested too.
                        k = (j + 1) Mod .NumVertices
                        If LinesOverlap(EdgeV1, EdgeV2, .Vertices(j), .Vertices(k)) Then
                            ReDim Preserve adjacent(UBound(adjacent, 1) + 1)
                            adjacent(UBound(adjacent, 1)) = CShort(i)
                            ' A surface is listed once, even if several of its edges overlap.
                            Exit For
                        End If
                    Next
                End With
            End If
        Next

        ReDim result(adjacent.Length - 1)
        Array.Copy(adjacent, result, adjacent.Length)
        Return result
    End Function

    ''' <summary>
    ''' Uses &gt;= so ties go to the later vertex: z values 0, 8, 8 return 2. Vertices all below
    ''' -10000 leave the result at 0.
    ''' </summary>
    Private Function GetSurfaceHighestZvertexNum(ByRef Vertices() As Tessellation.Vertex) As Short
        Dim maxZ As Single = -10000
        Dim i, highestNum As Integer
        For i = 0 To UBound(Vertices, 1)
            If Vertices(i).z >= maxZ Then
                maxZ = CSng(Vertices(i).z)
                highestNum = i
            End If
        Next
        Return CShort(highestNum)
    End Function

    ''' <summary>
    ''' Takes the height from the first edge whose ends differ in z. For a wall with corner z values
    ''' 0,0,9,9, the edge from vertex 1 to 2 gives 9. A wall with all vertices at one z returns 0.
    ''' </summary>
    Private Function GetRectangularWallHeight(ByRef WallSurface As Surface) As Single
        Dim height As Single = 0
        Dim i, j As Integer
        With WallSurface
            For i = 0 To .NumVertices - 1
                j = (i + 1) Mod .NumVertices
                If .Vertices(i).z <> .Vertices(j).z Then
                    height = CSng(Math.Abs(.Vertices(i).z - .Vertices(j).z))
                    Return height
                End If
            Next
        End With
        Return height
    End Function

    ''' <summary>
    ''' Counts spaces 0 through NumSpaces inclusive, so SpaceFloorArea needs at least NumSpaces + 1
    ''' entries. When AboveGradeOnly is False, every finished space counts; when True, finished
    ''' foundation spaces are left out.
    ''' </summary>
    Public Overridable Function GetFinishedFloorArea(ByVal AboveGradeOnly As Boolean, ByRef SpaceFloorArea() As Single) As Single
        Dim spaceNum As UShort
        Dim area As Single = 0
        For spaceNum = 0 To NumSpaces
            If spaces(spaceNum).IsFinished Then
                If (AboveGradeOnly AndAlso Not spaces(spaceNum).IsFoundationSpace) OrElse Not AboveGradeOnly Then
                    area += SpaceFloorArea(spaceNum)
                End If
            End If
        Next
        Return area
    End Function

    ''' <summary>
    ''' Builds a fresh area array on each call; callers that already hold one can pass it to the
    ''' other overload instead.
    ''' </summary>
    Public Overridable Function GetFinishedFloorArea(ByVal AboveGradeOnly As Boolean) As Single
        Dim SpaceAreas(0) As Single
        GetSpaceAreas(SpaceAreas)
        Return GetFinishedFloorArea(AboveGradeOnly, SpaceAreas)
    End Function

    Private Sub IntegrityCheckUpdateErrorsList()
        Dim errorID, warningID, errorBit, warningBit As Integer
        Dim msg As String = ""

        errorID = GeometryErrorID
        warningID = GeometryWarningID

        ' Errors are decoded from 4096 down by halving. Each message is put in front of the text
        ' already built, so the final list runs from the lowest flag up. For errorID 10, bit 8
        ' adds the garage slab line first, then bit 2 puts the finished floor area line above it.
        If errorID > 0 OrElse warningID > 0 Then
            errorBit = 4096
            Do While errorID > 0
                If errorID >= errorBit Then
                    Select Case errorBit
                        Case GeometryError.FoundationArea
                            msg = "Error  -  The building has no foundation area." & vbCrLf & msg
                        Case GeometryError.FFA
                            msg = "Error  -  The building has no finished floor area." & vbCrLf & msg
                        Case GeometryError.SpaceAboveRoof
                            msg = "Error  -  The building cannot have attic or living space above a roof." & vbCrLf & msg
                        Case GeometryError.GarageNotAboveSlab
                            msg = "Error  -  The garage must be on top of a slab." & vbCrLf & msg
                        Case GeometryError.Multistory
                            msg = "Error  -  Multistory space (e.g. Open to Below and Vaulted Ceiling) must be completely above other space." & vbCrLf & msg
                        Case GeometryError.FoundationCoverage
                            msg = "Error  -  The building's entire foundation must be covered by living/garage space." & vbCrLf & msg
                        Case GeometryError.FirstStory
                            msg = "Error  -  The building's first story must be entirely over a foundation." & vbCrLf & msg
                        Case GeometryError.RoofDeckCoverage
                            msg = "Error  -  The building must be entirely covered by roof or deck." & vbCrLf & msg
                        Case GeometryError.PorchRoof
                            msg = "Error  -  The building cannot be covered by porch roof." & vbCrLf & msg
                        Case GeometryError.RoofBelow
                            msg = "Error  -  The roof must be completely over living/garage space." & vbCrLf & msg
                        Case GeometryError.GarageRoof
                            msg = "Error  -  The garage roof must be completely over garage space." & vbCrLf & msg
                        Case GeometryError.TwoStoryGarage
                            msg = "Error  -  Open to Below space cannot be covering the garage." & vbCrLf & msg
                        Case GeometryError.WindowOnAttachedWall
                            msg = "Error  -  Windows must not be assigned to attached walls; check the Window Areas category." & vbCrLf & msg
                    End Select
                    errorID -= errorBit
                End If
                ' CInt(1 / 2) rounds to 0, which is why decoding depends on errorID itself
                ' reaching 0 to end the loop.
                errorBit = CInt(errorBit / 2)
            Loop

            ' Warnings are appended after the errors, and their flags are taken high to low. The
            ' GarageRoof warning is therefore listed before WindowOffWall.
            warningBit = 2
            Do While warningID > 0
                If warningID >= warningBit Then
                    Select Case warningBit
                        Case GeometryWarning.WindowOffWall
                            msg &= "Warning  -  Rendering indicates potential problem fitting window area onto wall." & vbCrLf
                        Case GeometryWarning.GarageRoof
                            msg &= "Warning  -  Garages should typically be covered by garage roof." & vbCrLf
                    End Select
                    warningID -= warningBit
                End If
                warningBit = CInt(warningBit / 2)
            Loop
        Else
            msg = " No errors."
        End If

        ' Removes the line break left after the last message so the raised text does not end with
        ' an empty line.
        If Right(msg, Len(vbCrLf)) = vbCrLf Then
            msg = Left(msg, Len(msg) - Len(vbCrLf))
        End If

        ' The message goes out through BEoptEvent, so this class has to be usable as that type.
        CType(Me, BEoptEvent).RaiseErrorMessageEvent(msg)
    End Sub

    ''' <summary>
    ''' Returns True only when every vertex has the same y, including the wrap from the last vertex
    ''' to the first. An empty array skips the loop and returns True.
    ''' </summary>
    Private Function IsHorizWall(ByRef Vertices() As Tessellation.Vertex) As Boolean
        Dim isHoriz As Boolean
        Dim i, j As Integer
        Dim numVertices As Integer = UBound(Vertices, 1) + 1
        isHoriz = True
        For i = 0 To numVertices - 1
            j = (i + 1) Mod numVertices
            If Vertices(i).y <> Vertices(j).y Then
                isHoriz = False
                Exit For
            End If
        Next
        Return isHoriz
    End Function

#Region "Public Structures"

    Private Enum WalkDir
        WalkingLeft = 1
        WalkingDown
        WalkingRight
        WalkingUp
    End Enum

    Private Structure AddPointQueueType
        Dim Qedge As EdgeType
        Dim Qpoint As Tessellation.Vertex
    End Structure

    Private Structure AddSurfaceQueueType
        Dim Qsurface As Surface
        Dim QcommonVertex As Tessellation.Vertex
    End Structure

    Private Structure MovePointQueueType
        Dim Qedge As EdgeType
        Dim QsurfaceNum As Short
    End Structure

    ''' <summary>
    ''' IntegrityCheck uses these values as inclusive loop limits over grid columns and levels.
    ''' </summary>
    Structure DrawnCellsBoundary
        Dim MinX As Integer
        Dim MaxX As Integer
        Dim MinY As Integer
        Dim MaxY As Integer
        Dim MaxLvl As Short
    End Structure

    Structure CellPosType
        Dim LeftGS() As Single
        Dim LeftFt() As Single
        Dim LeftOffset() As Single
        Dim RightGS() As Single
        Dim RightFt() As Single
        Dim RightOffset() As Single
        Dim TopGS() As Single
        Dim TopFt() As Single
        Dim TopOffset() As Single
        Dim BottomGS() As Single
        Dim BottomFt() As Single
        Dim BottomOffset() As Single
        ''' <summary>
        ''' MemberwiseClone copies only the array references, so each array is replaced by a new
        ''' copy to keep edits to the copy from reaching the original. Every array must already
        ''' exist, because Length on Nothing throws.
        ''' </summary>
        Function DeepCopy() As CellPosType
            Dim other As CellPosType = CType(Me.MemberwiseClone, CellPosType)
            other.LeftGS = New Single(LeftGS.Length - 1) {}
            Array.Copy(LeftGS, other.LeftGS, LeftGS.Length)
            other.LeftFt = New Single(LeftFt.Length - 1) {}
            Array.Copy(LeftFt, other.LeftFt, LeftFt.Length)
            other.LeftOffset = New Single(LeftOffset.Length - 1) {}
            Array.Copy(LeftOffset, other.LeftOffset, LeftOffset.Length)
            other.RightGS = New Single(RightGS.Length - 1) {}
            Array.Copy(RightGS, other.RightGS, RightGS.Length)
            other.RightFt = New Single(RightFt.Length - 1) {}
            Array.Copy(RightFt, other.RightFt, RightFt.Length)
            other.RightOffset = New Single(RightOffset.Length - 1) {}
            Array.Copy(RightOffset, other.RightOffset, RightOffset.Length)
            other.TopGS = New Single(TopGS.Length - 1) {}
            Array.Copy(TopGS, other.TopGS, TopGS.Length)
            other.TopFt = New Single(TopFt.Length - 1) {}
            Array.Copy(TopFt, other.TopFt, TopFt.Length)
            other.TopOffset = New Single(TopOffset.Length - 1) {}
            Array.Copy(TopOffset, other.TopOffset, TopOffset.Length)
            other.BottomGS = New Single(BottomGS.Length - 1) {}
            Array.Copy(BottomGS, other.BottomGS, BottomGS.Length)
            other.BottomFt = New Single(BottomFt.Length - 1) {}
            Array.Copy(BottomFt, other.BottomFt, BottomFt.Length)
            other.BottomOffset = New Single(BottomOffset.Length - 1) {}
            Array.Copy(BottomOffset, other.BottomOffset, BottomOffset.Length)
            Return other
        End Function

    End Structure

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Each value is a distinct power of two, so a sum of distinct flags can be split back into its
    ''' parts by testing from the highest value down.
    ''' </summary>
    Enum GeometryError
        FoundationArea = 1
        FFA = 2 '2^1 = 2
        SpaceAboveRoof = 4 '2^2 = 4
        GarageNotAboveSlab = 8 '2^3 = 8
        Multistory = 16 '2^4 = 16 (e.g. Open to Below and Vaulted Ceiling must be completely above other space)
        FoundationCoverage = 32 '2^5 = 32
        FirstStory = 64 '2^6 = 64
        RoofDeckCoverage = 128 '2^7 = 128 (not covered by roof or deck)
        PorchRoof = 256 '2^8 = 256 (Porch Roofs cannot cover the house)
        RoofBelow = 512 '2^9 = 512 (house roof must be only over living/garage space)
        GarageRoof = 1024 '2^10 = 1024 (Garage roof must be only over garage)
        TwoStoryGarage = 2048 '2^11 = 2048 (Open to Below space cannot be covering the garage)
        WindowOnAttachedWall = 4096 '2^12 = 4096 (Window Areas assigned to attached wall)
    End Enum

    ''' <summary>
    ''' Flags that add into GeometryWarningID and are decoded from 2 down to 1.
    ''' </summary>
    Enum GeometryWarning
        WindowOffWall = 1
        GarageRoof = 2
    End Enum

    Private Enum Facade
        fFront = 1
        fBack
        fLeft
        fRight
    End Enum

#End Region

End Class
