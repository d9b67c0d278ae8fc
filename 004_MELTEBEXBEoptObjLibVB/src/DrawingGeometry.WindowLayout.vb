' Builds window rectangles on wall surfaces, splits each azimuth's window area across its walls,
' breaks axis-aligned wall lines into surfaces wherever the space outside changes, and gathers
' connected floor grid cells. RenderObject_WindowsAddForWall sizes and spaces one surface's
' windows and writes them into Surfaces(SurfaceNum).Windows from index 1 upward. Coordinates are
' wall-local: x runs along the wall from its first vertex, and y is height above the wall's lowest
' z. It then calls RenderObject_WindowsCheckZcoords, which uses GetWallzCoordAbovePoint to lower
' the windows under a sloped top edge. RenderObject_FloorGetGridCells fills outward from one cell
' and stores matches through RenderObject_FloorStoreGridCell, marking GridCellWalked so that later
' calls skip cells that are already taken.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
    Inherits MELTEBEX.BEopt.BEoptCommon.DBProjectObject

    '----------
    'Database variables
    '----------

    '----------
    'Rendering Variables
    '----------
#Region "Rend - Windows"

    ''' <summary>
    ''' Sizes and places TotalWindowAreaForWall as one row of equal rectangles, splits the count
    ''' across the wall's usable segments and arranges them in pairs inside each segment. Windows(0)
    ''' is never filled, because WindowNum is raised before each write. All windows share one top
    ''' height, WindowZcenter, and hang WindowHeight below it.
    ''' </summary>
    Private Sub RenderObject_WindowsAddForWall(ByRef TotalWindowAreaForWall As Single, _
                                               ByRef SurfaceNum As Integer, _
                                               ByRef WindowAspectRatio As Single, _
                                               ByRef MinWallHeightForWindow As Double, _
                                               ByRef DefaultMaxWindowWidth As Single, _
                                               ByRef FrontDoorGapX As Single, _
                                               ByRef WindowGapY As Single, _
                                               ByRef StepIncrement As Single, _
                                               ByRef MaxWindowArea As Single, _
                                               ByRef MaxWindowAreaNonRect As Single, _
                                               ByRef MinWindowWidth As Single)
        Dim iCol As Integer
        Dim m As Integer
        Dim iRow As Integer
        Dim MultiplierX As Integer
        Dim WindowNum As Integer
        Dim WallLevelTopZcoord As Single
        Dim WallLevelBottomZcoord As Single
        Dim TempBCS As Double
        Dim MinWallLength As Double
        Dim NumWindowsInFirstRow As Integer
        Dim NumWindowsForSegment As Integer
        Dim HalfNumWindows As Integer
        Dim WindowWidth As Double
        Dim WindowHeight As Double
        Dim MaxWindowHeight As Double
        Dim WindowPlacementLength As Double
        Dim WindowWallArray(0) As EdgeType
        Dim WindowWallLength As Double
        Dim WindowsRemaining As Integer
        Dim WindowStartPos As Double
        Dim RemainingWindowWallLength As Double
        Dim WindowZcenter As Double
        Dim LowestZcoord As Double
        Dim HighestZcoord As Double
        Dim DoorWidth As Double
        Dim WindowAreaForSegment As Double
        Dim AreaPerWindow As Double
        ' Sets the side-by-side gap inside a window pair. The sizing fallbacks below drop it to
        ' 0.001 and later put it back to 0.2, and the placement loop uses whichever value is left.
        Dim WindowGapX As Double = 0.2

        'Get the max width for the windows
        Dim MaxWindowWidth As Single
        ' This is a local copy, so the squeeze fallback can lower it to the squeezed width. The
        ' per-segment step then caps each window's width at that value.
        MaxWindowWidth = DefaultMaxWindowWidth

        ' With no area there is nothing to place, and the Windows array is left as it was.
        If TotalWindowAreaForWall = 0 Then Exit Sub

        'Get the height of the top of the windows
        LowestZcoord = GetSurfaceLowestZcoord(Surfaces(SurfaceNum).Vertices)
        GetLevelTopBottom(Surfaces(SurfaceNum).SpaceInterior, Surfaces(SurfaceNum).SurfaceLevel, WallLevelTopZcoord, WallLevelBottomZcoord, False)
        ' Puts the top of the windows a fixed 7 above the level's bottom, expressed relative to
        ' the wall's lowest point. If the wall starts 1 above the level bottom, the top is at 6.
        WindowZcenter = 7 - (LowestZcoord - WallLevelBottomZcoord)

        HighestZcoord = GetSurfaceHighestZcoord(Surfaces(SurfaceNum).Vertices)
        ' Keeps the window top at least WindowGapY below the wall's highest point. For a wall 8
        ' high with a gap of 0.5, the top is capped at 7.5.
        If (WindowZcenter + LowestZcoord > (HighestZcoord - WindowGapY)) Then
            WindowZcenter = HighestZcoord - LowestZcoord - WindowGapY
        End If

        'Get the minimum wall length for windows
        MinWallLength = GetWallWidthForWindows(Surfaces(SurfaceNum), MinWallHeightForWindow, True, FrontDoorGapX, MinWindowWidth)

        ' MaxWindowHeight is the height that a window of MaxWindowArea reaches at full width. It
        ' marks a window as too tall in the checks below.
        MaxWindowHeight = (MaxWindowArea / MaxWindowWidth)
        ' The first count guess divides the area by MaxWindowAreaNonRect, rounded up to a step of
        ' 1. For an area of 30 and a limit of 12, it gives 3 windows.
        NumWindowsInFirstRow = MathRoutines.MATH_RoundedUpToNearest(TotalWindowAreaForWall / MaxWindowAreaNonRect, 1)
        ' Taking the root of (area per window / aspect ratio) makes height equal WindowAspectRatio
        ' times width. For 10 per window at a ratio of 1.25, the width is about 2.83 and the
        ' height about 3.54.
        WindowWidth = ((TotalWindowAreaForWall / NumWindowsInFirstRow) / WindowAspectRatio) ^ 0.5 ' Calculates the width of all the windows for the surface
        WindowPlacementLength = NumWindowsInFirstRow * (WindowWidth + (WindowGapX / 2))
        ' If the row plus half-gaps is as long as the usable wall or longer, the count is
        ' recomputed from the widest allowed window instead.
        If WindowPlacementLength >= MinWallLength Then
            ' The number of windows that fit along the wall with the maximum window width...
            TempBCS = CSng(MinWallLength / (MaxWindowWidth + (WindowGapX / 2)))
            NumWindowsInFirstRow = MathRoutines.MATH_RoundedDownToNearest(TempBCS, 1)
            ' Get the height of the window if the maximum window width is used...
            If NumWindowsInFirstRow > 0 Then
                WindowHeight = TotalWindowAreaForWall / MaxWindowWidth / NumWindowsInFirstRow
            End If
            ' Check to see if the windows are too high or if no windows fit across...
            If NumWindowsInFirstRow = 0 OrElse WindowHeight >= MaxWindowHeight Then
                ' A near-zero gap lets the squeezed widths use almost all of MinWallLength.
                WindowGapX = 0.001
                If NumWindowsInFirstRow > 0 Then
                    TempBCS = WindowHeight
                    If TempBCS < stories(CInt(Surfaces(SurfaceNum).SurfaceLevel)).StoryHeight Then
                        ' If the tall windows still fit within the story height, they are centred
                        ' vertically in it. The top is set to (StoryHeight + h)/2, so the bottom
                        ' lands at (StoryHeight − h)/2. The jump skips the remaining sizing steps.
                        WindowZcenter = (stories(CInt(Surfaces(SurfaceNum).SurfaceLevel)).StoryHeight + WindowHeight) / 2
                        GoTo WindowZcoordDone
                    End If
                End If
                ' Get the number of windows for the max window area...
                NumWindowsInFirstRow = MathRoutines.MATH_RoundedUpToNearest(TotalWindowAreaForWall / MaxWindowArea, 1)
                ' ...and then get width and height of the window...
                WindowWidth = (MinWallLength - (NumWindowsInFirstRow * (WindowGapX / 2))) / NumWindowsInFirstRow - 0.001
                ' Lowering the cap makes the per-segment width step keep the squeezed width.
                MaxWindowWidth = WindowWidth

                WindowHeight = TotalWindowAreaForWall / WindowWidth / NumWindowsInFirstRow
                WindowPlacementLength = NumWindowsInFirstRow * (WindowWidth + (WindowGapX / 2))
                ' If the squeezed row still overflows or is too tall, the code first tries to
                ' centre it in the story height. Failing that, it goes back to the normal gap, the
                ' default width cap and aspect-ratio sizing at the new count.
                If WindowPlacementLength >= MinWallLength OrElse WindowHeight >= MaxWindowHeight Then
                    If WindowPlacementLength < MinWallLength Then
                        TempBCS = WindowHeight
                        If TempBCS < stories(CInt(Surfaces(SurfaceNum).SurfaceLevel)).StoryHeight Then
                            WindowZcenter = (stories(CInt(Surfaces(SurfaceNum).SurfaceLevel)).StoryHeight + WindowHeight) / 2
                            GoTo WindowZcoordDone
                        End If
                    End If
                    WindowGapX = 0.2
                    MaxWindowWidth = DefaultMaxWindowWidth
                    ' Get the window width for the top row and the resulting height...
                    WindowWidth = ((TotalWindowAreaForWall / NumWindowsInFirstRow) / WindowAspectRatio) ^ 0.5 ' Calculates the width of all the windows for the surface
                    WindowHeight = TotalWindowAreaForWall / WindowWidth / NumWindowsInFirstRow
                End If
            End If
        End If
' Every sizing path meets here with NumWindowsInFirstRow and WindowZcenter settled.
WindowZcoordDone:


        'Initialize variables
        ReDim Surfaces(SurfaceNum).Windows(NumWindowsInFirstRow)

        If NumWindowsInFirstRow > 0 Then
            ' Gets the wall's usable segments, each as a start and end point. The loop below
            ' shifts them so the wall's first vertex becomes the origin, matching the window x
            ' coordinates.
            GetWallHeightsArrayForWindows(Surfaces(SurfaceNum), StepIncrement, MinWallHeightForWindow, WindowWallArray)

            'Zero out initial point
            For iCol = 0 To UBound(WindowWallArray)
                WindowWallArray(iCol)(0).X -= Surfaces(SurfaceNum).Vertices(0).x
                WindowWallArray(iCol)(0).Y -= Surfaces(SurfaceNum).Vertices(0).y
                WindowWallArray(iCol)(1).X -= Surfaces(SurfaceNum).Vertices(0).x
                WindowWallArray(iCol)(1).Y -= Surfaces(SurfaceNum).Vertices(0).y
            Next iCol

            ' Counts down as segments take windows. Whatever is left after the last segment is
            ' trimmed from the array further down.
            WindowsRemaining = NumWindowsInFirstRow

            For iRow = 0 To UBound(WindowWallArray)
                ' MultiplierX is +1 or −1, the sign of the segment's direction along world X for
                ' front and back walls, or along world Y for left and right walls.
                Select Case Surfaces(SurfaceNum).SurfaceAzimuth
                    Case Surface.WallAz.AzBack, Surface.WallAz.AzFront
                        MultiplierX = (WindowWallArray(iRow)(1).X - WindowWallArray(iRow)(0).X) / Math.Abs(WindowWallArray(iRow)(1).X - WindowWallArray(iRow)(0).X)
                    Case Surface.WallAz.AzRight, Surface.WallAz.AzLeft
                        MultiplierX = (WindowWallArray(iRow)(1).Y - WindowWallArray(iRow)(0).Y) / Math.Abs(WindowWallArray(iRow)(1).Y - WindowWallArray(iRow)(0).Y)
                End Select

                ' Gets the segment's length from its two end points.
                WindowWallLength = GetWallWidth(WindowWallArray(iRow)(0).X, WindowWallArray(iRow)(0).Y, WindowWallArray(iRow)(1).X, WindowWallArray(iRow)(1).Y)

                ' Gives the segment a share of the windows in proportion to its length, rounded to
                ' a step of 1. With 4 windows, MinWallLength 20 and a 12-long segment, 2.4 becomes
                ' 2.
                NumWindowsForSegment = MathRoutines.MATH_RoundToNearest(CSng(NumWindowsInFirstRow * WindowWallLength / MinWallLength), 1)

                ' Caps the share at what is left, so rounding up on earlier segments cannot place
                ' more windows than the array holds.
                If WindowsRemaining - NumWindowsForSegment < 0 Then
                    NumWindowsForSegment = WindowsRemaining
                End If

                WindowsRemaining = WindowsRemaining - NumWindowsForSegment

                'Calculate the window width/height/gaps, may extend wider than walls
                If NumWindowsForSegment > 0 Then
                    ' Each segment gets area in proportion to its window count, so every window on
                    ' the wall is given the same area.
                    WindowAreaForSegment = TotalWindowAreaForWall * NumWindowsForSegment / NumWindowsInFirstRow
                    ' HalfNumWindows is the number of placement steps. Each step puts down a pair,
                    ' except a final single window when the count is odd.
                    HalfNumWindows = (NumWindowsForSegment + 1) \ 2      'Divide by two and round up
                    AreaPerWindow = WindowAreaForSegment / NumWindowsForSegment
                    ' Uses aspect-ratio sizing capped at MaxWindowWidth. The height is then
                    ' derived from the area, so a capped window grows taller instead of losing
                    ' area.
                    WindowWidth = Math.Min((AreaPerWindow / WindowAspectRatio) ^ 0.5, MaxWindowWidth)
                    WindowHeight = AreaPerWindow / WindowWidth

                    WindowStartPos = 0
                    ' The remaining length is the segment minus the window widths and one
                    ' WindowGapX per pair. An odd count has HalfNumWindows − 1 pairs, and an even
                    ' count has HalfNumWindows pairs.
                    If NumWindowsForSegment Mod 2 = 1 Then
                        RemainingWindowWallLength = WindowWallLength - WindowWidth * NumWindowsForSegment - (HalfNumWindows - 1) * WindowGapX
                    Else
                        RemainingWindowWallLength = WindowWallLength - (WindowWidth * NumWindowsForSegment) - (HalfNumWindows * WindowGapX)
                    End If

                    ' The span of door 1 plus FrontDoorGapX on each side is taken out of the free
                    ' length. When the door starts exactly FrontDoorGapX from the wall start, the
                    ' windows begin after it.
                    If Surfaces(SurfaceNum).WallHasDoor Then
                        ' Add a gap for the door(s).
                        DoorWidth = Math.Abs(Surfaces(SurfaceNum).Doors(1).Vertices(0).x - Surfaces(SurfaceNum).Doors(1).Vertices(1).x) + 2 * FrontDoorGapX
                        RemainingWindowWallLength -= DoorWidth
                        If Surfaces(SurfaceNum).Doors(1).Vertices(0).x = FrontDoorGapX Then
                            ' Add the length of the first door to be built before adding the length for the first window
                            WindowStartPos = DoorWidth * MultiplierX
                        End If
                    End If

                    ' Converts the start from segment-relative to wall-relative along the axis
                    ' that runs along this wall.
                    If Surfaces(SurfaceNum).SurfaceAzimuth = Surface.WallAz.AzBack OrElse Surfaces(SurfaceNum).SurfaceAzimuth = Surface.WallAz.AzFront Then
                        WindowStartPos = WindowStartPos + WindowWallArray(iRow)(0).X
                    Else
                        WindowStartPos = WindowStartPos + WindowWallArray(iRow)(0).Y
                    End If

                    ' Splits the free length into HalfNumWindows + 1 equal spaces: one before each
                    ' pair or single window and one at the end. For example, a length of 20 with 4
                    ' windows 3 wide and a gap of 0.2 leaves 7.6, giving spaces of about 2.533.
                    For m = 1 To HalfNumWindows
                        ' Takes the pair branch for every step except the last step of an odd
                        ' count. That last step places one centred window.
                        If m <> HalfNumWindows OrElse NumWindowsForSegment Mod 2 <> 1 Then
                            ' Moves to the centre of the next pair: one space, one width and a
                            ' half-gap. In the 20-long example, the first pair's centre is about
                            ' 5.633, so its windows run from about 2.533 to 5.533 and from 5.733
                            ' to 8.733.
                            WindowStartPos = WindowStartPos + (((RemainingWindowWallLength / (HalfNumWindows + 1)) + WindowWidth + WindowGapX / 2) * MultiplierX)

                            WindowNum = WindowNum + 1

                            ' The left window of the pair ends half a gap before WindowStartPos.
                            ' Its vertices run bottom-left, bottom-right, top-right, top-left,
                            ' with y from WindowZcenter − WindowHeight up to WindowZcenter.
                            With Surfaces(SurfaceNum).Windows(WindowNum)
                                ReDim .Vertices(3)

                                .Vertices(0).x = WindowStartPos - WindowWidth - (WindowGapX / 2)
                                .Vertices(1).x = WindowStartPos - (WindowGapX / 2)
                                .Vertices(2).x = WindowStartPos - (WindowGapX / 2)
                                .Vertices(3).x = WindowStartPos - WindowWidth - (WindowGapX / 2)

                                .Vertices(0).y = WindowZcenter - WindowHeight
                                .Vertices(1).y = WindowZcenter - WindowHeight
                                .Vertices(2).y = WindowZcenter
                                .Vertices(3).y = WindowZcenter
                            End With


                            WindowNum = WindowNum + 1

                            With Surfaces(SurfaceNum).Windows(WindowNum)
                                ReDim .Vertices(3)

                                .Vertices(0).x = WindowStartPos + (WindowGapX / 2)
                                .Vertices(1).x = WindowStartPos + (WindowGapX / 2) + WindowWidth
                                .Vertices(2).x = WindowStartPos + (WindowGapX / 2) + WindowWidth
                                .Vertices(3).x = WindowStartPos + (WindowGapX / 2)

                                .Vertices(0).y = WindowZcenter - WindowHeight
                                .Vertices(1).y = WindowZcenter - WindowHeight
                                .Vertices(2).y = WindowZcenter
                                .Vertices(3).y = WindowZcenter
                            End With

                            ' Moves past the right window, so the next step's space is measured
                            ' from that window's far edge.
                            WindowStartPos = WindowStartPos + (WindowWidth + (WindowGapX / 2)) * MultiplierX
                        Else
                            ' The single odd window is centred one space plus half its width past
                            ' the current position.
                            WindowStartPos = WindowStartPos + (((RemainingWindowWallLength / (HalfNumWindows + 1)) + (WindowWidth / 2)) * MultiplierX)

                            WindowNum = WindowNum + 1

                            With Surfaces(SurfaceNum).Windows(WindowNum)
                                ReDim .Vertices(3)

                                .Vertices(0).x = WindowStartPos - (WindowWidth / 2)
                                .Vertices(1).x = WindowStartPos + (WindowWidth / 2)
                                .Vertices(2).x = WindowStartPos + (WindowWidth / 2)
                                .Vertices(3).x = WindowStartPos - (WindowWidth / 2)

                                .Vertices(0).y = WindowZcenter - WindowHeight
                                .Vertices(1).y = WindowZcenter - WindowHeight
                                .Vertices(2).y = WindowZcenter
                                .Vertices(3).y = WindowZcenter
                            End With

                            WindowStartPos = WindowStartPos + ((WindowWidth / 2) * MultiplierX)
                        End If
                    Next m
                End If
            Next iRow
        End If

        ' Segments can round down so that some windows are never placed. Dropping them from the
        ' count and from the array keeps Windows and NumWindowsInFirstRow in step for the Z check.
        If WindowsRemaining > 0 Then
            NumWindowsInFirstRow = NumWindowsInFirstRow - WindowsRemaining
            ReDim Preserve Surfaces(SurfaceNum).Windows(NumWindowsInFirstRow)
        End If

        With Surfaces(SurfaceNum)
            Select Case .SurfaceAzimuth
                ' For back and right walls, each window's x extent is negated and swapped. A
                ' window from 2 to 5 becomes −5 to −2, so vertex 0 stays the smaller x.
                Case Surface.WallAz.AzBack, Surface.WallAz.AzRight
                    m = UBound(.Windows)

                    For iRow = 1 To m
                        TempBCS = -.Windows(iRow).Vertices(1).x
                        WindowStartPos = -.Windows(iRow).Vertices(0).x

                        .Windows(iRow).Vertices(0).x = TempBCS
                        .Windows(iRow).Vertices(1).x = WindowStartPos
                        .Windows(iRow).Vertices(2).x = WindowStartPos

                        .Windows(iRow).Vertices(3).x = TempBCS
                    Next iRow
            End Select
        End With

        'Drop the windows down if not at the bottom of the wall
        RenderObject_WindowsCheckZcoords(Surfaces(SurfaceNum), CShort(NumWindowsInFirstRow), WindowGapY)

    End Sub

    ''' <summary>
    ''' Lowers every window when the top of a non-rectangular wall comes down over the end windows.
    ''' It assumes all windows share window 1's top, as RenderObject_WindowsAddForWall produces, and
    ''' needs windows 1..NumWindows to hold four vertices each.
    ''' </summary>
    Private Sub RenderObject_WindowsCheckZcoords(ByRef WallSurface As Surface, ByRef NumWindows As Short, ByRef WindowGapY As Single)

        Dim ShortestPanelLength As Double
        Dim iRow As Integer
        Dim iCol As Integer
        Dim MultiplierX As Integer
        Dim MultiplierY As Integer
        Dim NewPanelLength As Double
        Dim Dummy As Integer
        Dim LowestZcoord As Double

        ' With no windows, Windows(1) does not exist. A rectangular wall has a level top, so the
        ' windows already fit under it.
        If NumWindows = 0 Then Exit Sub
        If MathRoutines.MATH_SurfaceIsRectangular(WallSurface.Vertices, WallSurface.NumVertices) Then Exit Sub
        DrawingRendering.REN_SubsurfaceGetMultiplier(WallSurface.SurfaceAzimuth, MultiplierX, MultiplierY)
        ' The Y multiplier's sign is flipped for GetWallzCoordAbovePoint, which uses it for walls
        ' whose along-wall axis is world Y.
        MultiplierY = -1 * MultiplierY
        LowestZcoord = GetSurfaceLowestZcoord(WallSurface.Vertices)

        ' Starts far above any real wall so that the first valid probe always replaces it. If
        ' every probe returns NoData, the value stays this large and no window moves.
        ShortestPanelLength = 99999

        ' Probes the wall top above the bottom-left and bottom-right corners of the first and last
        ' windows, keeping the lowest hit. Windows in between are not probed.
        NewPanelLength = GetWallzCoordAbovePoint(WallSurface, WallSurface.Windows(1).Vertices(0), MultiplierX, MultiplierY, NoData, LowestZcoord, Dummy, Dummy)
        If NewPanelLength <> NoData Then
            If NewPanelLength < ShortestPanelLength Then
                ShortestPanelLength = NewPanelLength
            End If
        End If
        NewPanelLength = GetWallzCoordAbovePoint(WallSurface, WallSurface.Windows(1).Vertices(1), MultiplierX, MultiplierY, NoData, LowestZcoord, Dummy, Dummy)
        If NewPanelLength <> NoData Then
            If NewPanelLength < ShortestPanelLength Then
                ShortestPanelLength = NewPanelLength
            End If
        End If

        NewPanelLength = GetWallzCoordAbovePoint(WallSurface, WallSurface.Windows(NumWindows).Vertices(0), MultiplierX, MultiplierY, NoData, LowestZcoord, Dummy, Dummy)
        If NewPanelLength <> NoData Then
            If NewPanelLength < ShortestPanelLength Then
                ShortestPanelLength = NewPanelLength
            End If
        End If
        NewPanelLength = GetWallzCoordAbovePoint(WallSurface, WallSurface.Windows(NumWindows).Vertices(1), MultiplierX, MultiplierY, NoData, LowestZcoord, Dummy, Dummy)
        If NewPanelLength <> NoData Then
            If NewPanelLength < ShortestPanelLength Then
                ShortestPanelLength = NewPanelLength
            End If
        End If

        ' Converts the lowest absolute top into a wall-relative height that leaves WindowGapY
        ' clearance. A top at z 10 over a lowest z of 0 with a gap of 0.5 allows a window top of
        ' 9.5.
        ShortestPanelLength = ShortestPanelLength - LowestZcoord - WindowGapY
        If ShortestPanelLength < WallSurface.Windows(1).Vertices(3).y Then            'y4 of first window
            NewPanelLength = (WallSurface.Windows(1).Vertices(3).y) - ShortestPanelLength
            ' If vertex 0 is not at the wall's lowest z, the drop grows by that difference.
            If LowestZcoord <> WallSurface.Vertices(0).z Then                    'Get bottom points at the same level as the bottom right point
                NewPanelLength = NewPanelLength + (WallSurface.Vertices(0).z - LowestZcoord)
            End If
            ' Moves every vertex of every window down by the same amount, so the row stays
            ' aligned.
            For iRow = 1 To NumWindows
                For iCol = 0 To 3
                    WallSurface.Windows(iRow).Vertices(iCol).y = WallSurface.Windows(iRow).Vertices(iCol).y - NewPanelLength

                Next iCol
            Next iRow
        End If
    End Sub

    ''' <summary>
    ''' Finds the highest point where the wall outline crosses a vertical line above
    ''' SubSurfacePoint. The work is done in a 2-D plane where x runs along the wall and y is world
    ''' z. It returns NoData when no edge is crossed. RetVertexNum1 and RetVertexNum2 are set only
    ''' when a higher hit is found, and they give the crossed edge's vertex indices.
    ''' </summary>
    Public Overridable Function GetWallzCoordAbovePoint(ByRef WallSurface As Surface, _
                                     ByRef SubSurfacePoint As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex, _
                                     ByRef MultiplierX As Integer, _
                                     ByRef MultiplierY As Integer, _
                                     ByRef NoData As Single, _
                                     ByVal LowestZcoord As Double, _
                                     ByRef RetVertexNum1 As Integer, _
                                     ByRef RetVertexNum2 As Integer) As Single

        Dim iCol As Integer
        Dim nextVertex As Integer
        Dim SubSurfaceLineStart As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim SubSurfaceLineEnd As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim WallLineStart As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim WallLineEnd As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim ReturnPoint As MELTEBEX.BEopt.BEoptCommon.Tessellation.Vertex
        Dim ReturnWallZcoord As Double

        ' The running maximum starts at NoData. A crossing replaces it only if its height is
        ' greater, so the function returns NoData when nothing does.
        ReturnWallZcoord = NoData

        ' MultiplierX of 0 marks a wall that runs along world Y. In that case the wall's first
        ' vertex y plus MultiplierY times the point's offset gives the along-wall position.
        If MultiplierX <> 0 Then
            SubSurfaceLineStart.x = WallSurface.Vertices(0).x + (MultiplierX * SubSurfacePoint.x)
        Else
            SubSurfaceLineStart.x = WallSurface.Vertices(0).y + (MultiplierY * SubSurfacePoint.x)
        End If

        ' The probe starts 0.05 above the lowest z and rises 1000, so an edge lying at the lowest
        ' z falls below its start.
        SubSurfaceLineStart.y = LowestZcoord + 0.05
        SubSurfaceLineEnd = SubSurfaceLineStart
        SubSurfaceLineEnd.y = SubSurfaceLineStart.y + 1000

        ' The Mod wraps the last vertex back to vertex 0, so the closing edge is tested as well.
        For iCol = 0 To WallSurface.NumVertices - 1
            nextVertex = (iCol + 1) Mod WallSurface.NumVertices

            ' Skips any edge whose end vertex coincides with the probed point.
            If Not MathRoutines.MATH_PointsEqual(WallSurface.Vertices(nextVertex), SubSurfacePoint, True) Then
                If MultiplierX <> 0 Then
                    WallLineStart.x = WallSurface.Vertices(iCol).x
                    WallLineEnd.x = WallSurface.Vertices(nextVertex).x
                Else
                    WallLineStart.x = WallSurface.Vertices(iCol).y
                    WallLineEnd.x = WallSurface.Vertices(nextVertex).y
                End If
                WallLineStart.y = WallSurface.Vertices(iCol).z
                WallLineEnd.y = WallSurface.Vertices(nextVertex).z

                ' The wall edge is built on the same axis choice as the probe, so both lines lie
                ' in the same along-wall/z plane.
                ReturnPoint = MathRoutines.MATH_GetIntersectionPointOfTwoLines(WallLineStart, WallLineEnd, SubSurfaceLineStart, SubSurfaceLineEnd, NoData, True, True)

                ' An x of NoData means the two lines do not cross.
                If ReturnPoint.x <> NoData Then
                    If ReturnPoint.y > ReturnWallZcoord Then
                        ReturnWallZcoord = ReturnPoint.y
                        RetVertexNum1 = iCol
                        RetVertexNum2 = nextVertex
                    End If
                End If
            End If            'If Not MathRoutines.MATH_PointsEqual(WallSurface.Vertices(nextVertex), SubSurfacePoint) Then
        Next iCol

        ' Gives the height in world z, not relative to LowestZcoord. The caller subtracts that
        ' itself.
        GetWallzCoordAbovePoint = ReturnWallZcoord
    End Function

    ''' <summary>
    ''' Works out how much window area each surface gets from the total for its azimuth. The return
    ''' array has one slot per surface index, and surfaces that get nothing stay 0.
    ''' WallWindowAreaForThisAzimuth and TotalWindowAreaForAzimuths are both indexed by azimuth.
    ''' </summary>
    Private Function RenderObject_WindowsGetWindowAreaForWall(ByRef WallWindowAreaForSurfaces() As Single, ByRef WallWindowAreaForThisAzimuth() As Single, ByRef MinWindowArea As Single, ByRef TotalWindowArea As Single, ByRef TotalWindowAreaForAzimuths As IDictionary(Of Surface.WallAz, Single)) As Single()
        Dim iSurface As Integer
        Dim iColumn As Integer
        Dim AzimuthNum As Surface.WallAz
        ' Declares upper bound NumSurfaces, which gives one more slot than the surface loops below
        ' use.
        Dim RetWindowAreaForWall(NumSurfaces) As Single
        Dim WindowIterationArea As Single
        Dim SingleCurrentAreaNum As Integer
        Dim SingleCurrentArea As Single
        Dim SummationSingleCurrentArea As Single
        Dim ExtraWindowArea As Single

        ' Handles each azimuth on its own. Only surfaces with WallHasWindow set and a matching
        ' SurfaceAzimuth take part.
        For Each AzimuthNum In System.Enum.GetValues(GetType(Surface.WallAz))
            WindowIterationArea = TotalWindowAreaForAzimuths(AzimuthNum)

            ' Skips an azimuth with no window area, and also one with no wall area, which would
            ' otherwise be divided by below.
            If WindowIterationArea = 0 Then Continue For
            If WallWindowAreaForThisAzimuth(AzimuthNum) = 0 Then Continue For

            'If the window area is too small for the surfaces and you needd to put all the windows on one surfaces
            If WindowIterationArea < MinWindowArea Then
                ' When the total is below MinWindowArea, it all goes on one surface rather than
                ' being split into pieces too small to use.
                SingleCurrentAreaNum = -1
                SummationSingleCurrentArea = 0

                'Get the wall with the biggest area
                For iSurface = 0 To NumSurfaces - 1
                    With Surfaces(iSurface)
                        If .WallHasWindow AndAlso .SurfaceAzimuth = AzimuthNum Then
                            ' The strict comparison keeps the first of any tie, and it never picks
                            ' a surface with zero wall area. If no surface is picked, this
                            ' azimuth's area is not assigned.
                            If WallWindowAreaForSurfaces(iSurface) > SummationSingleCurrentArea Then
                                SummationSingleCurrentArea = WallWindowAreaForSurfaces(iSurface)
                                SingleCurrentAreaNum = iSurface
                            End If
                        End If
                    End With
                Next iSurface

                'If a surface was found, then put all the windows on it
                If SingleCurrentAreaNum <> -1 Then
                    ' The whole azimuth total goes to the single largest surface.
                    RetWindowAreaForWall(SingleCurrentAreaNum) = WindowIterationArea
                End If
                'If the window area is bigger than a small wall and you have to distribute the area among several walls
            Else
                For iSurface = 0 To NumSurfaces - 1
                    With Surfaces(iSurface)
                        If .WallHasWindow AndAlso .SurfaceAzimuth = AzimuthNum Then
                            ' Splits the total by each surface's share of the azimuth's wall area.
                            ' Walls of 60 and 40 out of 100 with a total of 30 get 18 and 12.
                            RetWindowAreaForWall(iSurface) = (WallWindowAreaForSurfaces(iSurface) / WallWindowAreaForThisAzimuth(AzimuthNum)) * WindowIterationArea
                        End If
                    End With
                Next iSurface

                'Check if any of the small windows are lower than the minimum area
                For iSurface = 0 To NumSurfaces - 1
                    With Surfaces(iSurface)
                        ' A share below MinWindowArea is zeroed and handed on in proportion only
                        ' to surfaces with higher indices. When no such surface has area, the
                        ' share is lost here and made up by the rescale below.
                        If .WallHasWindow AndAlso .SurfaceAzimuth = AzimuthNum AndAlso RetWindowAreaForWall(iSurface) < MinWindowArea Then
                            ' If a surface has less than the minimum area, add that window area to the other windows for that wall so the number of windows doesn't have to change.
                            ExtraWindowArea = RetWindowAreaForWall(iSurface)
                            RetWindowAreaForWall(iSurface) = 0
                            SingleCurrentArea = 0

                            ' Figure out how much area each existing windows will add proportionally
                            For iColumn = iSurface + 1 To NumSurfaces - 1
                                ' Sums the later surfaces' areas so that the hand-off below
                                ' divides the extra in proportion to them.
                                If Surfaces(iColumn).WallHasWindow AndAlso Surfaces(iColumn).SurfaceAzimuth = AzimuthNum Then SingleCurrentArea = SingleCurrentArea + RetWindowAreaForWall(iColumn)
                            Next iColumn

                            For iColumn = iSurface + 1 To NumSurfaces - 1
                                If Surfaces(iColumn).WallHasWindow AndAlso Surfaces(iColumn).SurfaceAzimuth = AzimuthNum AndAlso SingleCurrentArea > 0 Then
                                    RetWindowAreaForWall(iColumn) += ExtraWindowArea * RetWindowAreaForWall(iColumn) / SingleCurrentArea
                                End If
                            Next iColumn
                        End If
                    End With
                Next iSurface


                'Sum the window areas for this azimuth
                SummationSingleCurrentArea = 0
                ' Sums what is left after the hand-off. This can fall short of the azimuth total
                ' when an area had nowhere to go.
                For iSurface = 0 To NumSurfaces - 1
                    With Surfaces(iSurface)
                        If .WallHasWindow AndAlso .SurfaceAzimuth = AzimuthNum Then
                            SummationSingleCurrentArea = SummationSingleCurrentArea + RetWindowAreaForWall(iSurface)
                        End If
                    End With
                Next iSurface

                'Scale the window areas so they add up to the total for this azimuth
                For iSurface = 0 To NumSurfaces - 1
                    With Surfaces(iSurface)
                        If .WallHasWindow AndAlso .SurfaceAzimuth = AzimuthNum AndAlso SummationSingleCurrentArea > 0 Then
                            ' Scales each surface up so the shares add back to the azimuth total.
                            ' If the shares are 28 and 0 against a total of 30, 28 becomes 28 +
                            ' 28/28 × 2 = 30.
                            RetWindowAreaForWall(iSurface) = RetWindowAreaForWall(iSurface) + (RetWindowAreaForWall(iSurface) / (SummationSingleCurrentArea) * (WindowIterationArea - SummationSingleCurrentArea))
                        End If
                    End With
                Next iSurface
            End If
        Next AzimuthNum

        ' Holds the per-surface areas for every azimuth that had any area.
        Return RetWindowAreaForWall
    End Function

#End Region

#Region "Rend - AddWallSurfaces"

    ''' <summary>
    ''' Emits wall surfaces along an axis-aligned line from (x1, y1) to (x2, y2), starting a new
    ''' surface wherever the exterior space on the other side changes. A line that is neither
    ''' vertical nor horizontal in plan produces nothing. The walk always moves from the smaller
    ''' coordinate to the larger, and the surface's direction and azimuth come from the order of the
    ''' given end points.
    ''' </summary>
    Private Sub RenderObject_AddWallSurfaces(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef LevelNum As Short, ByRef InteriorSpaceNum As Integer, ByVal WallBottom As Single, ByVal WallTop As Single, ByRef IsNextToCathedralInt As Boolean)
        Dim iRow As Double
        Dim iColumn As Double
        Dim CurrentXGridCell As Double
        Dim CurrentXgridCellNum As Integer
        Dim CurrentYGridCell As Double
        Dim CurrentYgridCellNum As Integer
        Dim CurrentGridCellNum As UShort
        Dim CurrentGridCellNumInt As UShort
        Dim WalkDirection As WalkDir
        Dim MaxX As Double
        Dim MaxY As Double
        Dim AzimuthNum As Surface.WallAz
        Dim BelowExteriorNeedsOffset As Boolean
        Dim BelowExteriorNeedsOffsetPrevious As Boolean
        Dim IsNextToCathedral As Boolean
        Dim IsNextToCathedralPrevious As Boolean

        ' A wall with zero height has no area and is skipped.
        If WallTop = WallBottom Then Exit Sub

        'Get the min x and y
        CurrentXGridCell = Math.Min(x1, x2)
        ' The first surface starts at the lower corner, because the walk always moves upward in
        ' value.
        CurrentYGridCell = Math.Min(y1, y2)

        'Get xCell/yCell/zCell start
        CurrentXgridCellNum = GetXgridCellNumFromPosFeet(CurrentXGridCell)
        ' Gets the grid cells containing the lower corner. The checks below may move one cell over
        ' to the interior side.
        CurrentYgridCellNum = GetYgridCellNumFromPosFeet(CurrentYGridCell)

        ' When x is constant, y1 > y2 gives WalkingUp with AzRight, and any other order gives
        ' WalkingDown with AzLeft. The horizontal branch below does the same with AzBack and
        ' AzFront.
        If x1 = x2 Then
            'Moving up or down?
            If y1 > y2 Then
                WalkDirection = WalkDir.WalkingUp
                AzimuthNum = Surface.WallAz.AzRight
            Else
                WalkDirection = WalkDir.WalkingDown
                AzimuthNum = Surface.WallAz.AzLeft
            End If

            'Figure out which side has a multispace, assume that the
            'multispace wall is on the left
            If GetMultiSpaceBelow(LevelNum, CurrentXgridCellNum, CurrentYgridCellNum) <> InteriorSpaceNum Then CurrentXgridCellNum = CurrentXgridCellNum - 1

            ' Records the exterior space and flags at the starting cell. They describe the first
            ' surface until a change is found.
            RenderObject_GetExteriorSpace(CurrentGridCellNumInt, LevelNum, CurrentXgridCellNum, CurrentYgridCellNum, WalkDirection, BelowExteriorNeedsOffset, IsNextToCathedral)
            BelowExteriorNeedsOffsetPrevious = BelowExteriorNeedsOffset
            IsNextToCathedralPrevious = IsNextToCathedral

            MaxY = Math.Max(y1, y2)
            ' Steps 1 unit at a time. If the query at position 3 returns a space different from
            ' the one at 2, a surface is emitted from the last break to 3 using the earlier space
            ' and flags.
            For iRow = Math.Min(y1, y2) + 1 To MaxY
                CurrentYgridCellNum = GetYgridCellNumFromPosFeet(iRow)
                RenderObject_GetExteriorSpace(CurrentGridCellNum, LevelNum, CurrentXgridCellNum, CurrentYgridCellNum, WalkDirection, BelowExteriorNeedsOffset, IsNextToCathedral)

                ' The last step always emits, so the stretch after the final change is closed at
                ' MaxY.
                If CurrentGridCellNumInt <> CurrentGridCellNum OrElse iRow = MaxY Then
                    RenderObject_AddWallSurface(CurrentXGridCell, CurrentYGridCell, CurrentXGridCell, iRow, WallBottom, WallTop, LevelNum, InteriorSpaceNum, CurrentGridCellNumInt, AzimuthNum, IsNextToCathedralInt, BelowExteriorNeedsOffsetPrevious, IsNextToCathedralPrevious)
                    ' The next surface starts where this one ended.
                    CurrentYGridCell = iRow
                End If
                ' The current query becomes the previous state, because a surface is always
                ' emitted with the state of the cells it covers.
                CurrentGridCellNumInt = CurrentGridCellNum
                BelowExteriorNeedsOffsetPrevious = BelowExteriorNeedsOffset
                IsNextToCathedralPrevious = IsNextToCathedral
            Next iRow

        ElseIf y1 = y2 Then
            'Moving right of left
            If x1 > x2 Then
                WalkDirection = WalkDir.WalkingLeft
                AzimuthNum = Surface.WallAz.AzBack
            Else
                WalkDirection = WalkDir.WalkingRight
                AzimuthNum = Surface.WallAz.AzFront
            End If

            'Figure out which side has a multispace, assume that the
            'multispace wall is on the bottom
            If GetMultiSpaceBelow(LevelNum, CurrentXgridCellNum, CurrentYgridCellNum) <> InteriorSpaceNum Then CurrentYgridCellNum = CurrentYgridCellNum - 1

            RenderObject_GetExteriorSpace(CurrentGridCellNumInt, LevelNum, CurrentXgridCellNum, CurrentYgridCellNum, WalkDirection, BelowExteriorNeedsOffset, IsNextToCathedral)
            BelowExteriorNeedsOffsetPrevious = BelowExteriorNeedsOffset
            IsNextToCathedralPrevious = IsNextToCathedral

            'Add the wall segments
            MaxX = Math.Max(x1, x2)
            ' Runs the same walk along x for horizontal lines, changing the x cell and keeping the
            ' y cell fixed.
            For iColumn = Math.Min(x1, x2) + 1 To MaxX
                CurrentXgridCellNum = GetXgridCellNumFromPosFeet(iColumn)
                RenderObject_GetExteriorSpace(CurrentGridCellNum, LevelNum, CurrentXgridCellNum, CurrentYgridCellNum, WalkDirection, BelowExteriorNeedsOffset, IsNextToCathedral)

                ' Emits a surface when the exterior space changes or at MaxX, using the pre-change
                ' flags.
                If CurrentGridCellNumInt <> CurrentGridCellNum OrElse iColumn = MaxX Then
                    RenderObject_AddWallSurface(CurrentXGridCell, CurrentYGridCell, iColumn, CurrentYGridCell, WallBottom, WallTop, LevelNum, InteriorSpaceNum, CurrentGridCellNumInt, AzimuthNum, IsNextToCathedralInt, BelowExteriorNeedsOffsetPrevious, IsNextToCathedralPrevious)
                    CurrentXGridCell = iColumn
                End If
                CurrentGridCellNumInt = CurrentGridCellNum
                BelowExteriorNeedsOffsetPrevious = BelowExteriorNeedsOffset
                IsNextToCathedralPrevious = IsNextToCathedral
            Next iColumn
        End If

    End Sub


#End Region

#Region "Storage"

    ''' <summary>
    ''' Appends a floor cell and tracks which space the stored cells belong to. FloorForRoofSpaceNum
    ''' 0 means no cell has been stored yet. It then holds the first cell's space, and becomes 22
    ''' once a cell from a different space is stored.
    ''' </summary>
    Private Sub RenderObject_FloorStoreGridCell(ByRef FloorGridCells As IList(Of Cell), ByRef CellX As Integer, ByRef CellY As Integer, ByRef SpaceNum As UInt16, ByRef FloorForRoofSpaceNum As UInt16)

        FloorGridCells.Add(New Cell(CellX, CellY))

        If FloorForRoofSpaceNum = 0 Then        'First cell
            FloorForRoofSpaceNum = SpaceNum
        ElseIf FloorForRoofSpaceNum <> SpaceNum Then
            ' Once set to 22, it stays 22, because no later space number matches it.
            FloorForRoofSpaceNum = 22
        End If

    End Sub

#End Region

#Region "Rend - Floor Surfaces"
    ''' <summary>
    ''' Collects the connected region of cells on LevelNum that starts at (WalkCellX, WalkCellY) and
    ''' meets the Split filters, adding each one to FloorGridCells. GridCellWalked is shared with
    ''' the caller, so a cell claimed here is not collected again by a later call. WalkCellX and
    ''' WalkCellY are reused as neighbour coordinates once the walk starts.
    ''' </summary>
    Public Sub RenderObject_FloorGetGridCells(ByRef GridCellWalked(,,) As Boolean, ByVal SpaceAboveNum As Integer, ByVal SpaceBelowNum As Integer, ByVal SpaceAboveAboveNum As Integer, ByRef LevelNum As Short, ByVal WalkCellX As Integer, ByVal WalkCellY As Integer, ByRef FloorGridCells As IList(Of Cell), ByRef SplitFloors As Boolean, ByRef SplitFloorsBelow As Boolean, ByRef SplitFloorsAbove As Boolean, ByRef SplitFloorsForRoof As Boolean, ByRef SplitFloorsMultispace As Boolean, ByRef FloorForRoofSpaceNum As UInt16, ByRef ReplaceMultispace As Boolean)
        Dim XDir As Integer
        Dim YDir As Integer
        Dim currentWalk As IList(Of Cell) = New List(Of Cell)
        Dim nextWalk As IList(Of Cell) = New List(Of Cell)
        Dim currentWalkPos As Integer
        Dim walkDir As Integer
        Dim SpaceBelowNum2 As Integer

        ' The start cell is stored only if no earlier walk has claimed it. It is always pushed
        ' below, so its neighbours are explored either way.
        If Not GridCellWalked(LevelNum, WalkCellX, WalkCellY) Then
            GridCellWalked(LevelNum, WalkCellX, WalkCellY) = True
            Call RenderObject_FloorStoreGridCell(FloorGridCells, WalkCellX, WalkCellY, GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY), FloorForRoofSpaceNum)
        End If
        ' The last cell of currentWalk is expanded next, so the fill goes depth-first.
        currentWalk.Add(New Cell(WalkCellX, WalkCellY))

        ' Each pass expands one cell: it tests four neighbours, drops the expanded cell and
        ' appends the accepted neighbours.
        Do Until currentWalk.Count = 0

            nextWalk.Clear()

            For walkDir = 1 To 4

                XDir = 0
                YDir = 0

                Select Case walkDir
                    Case 1
                        XDir = 1
                    Case 2
                        XDir = -1
                    Case 3
                        YDir = 1
                    Case 4
                        YDir = -1
                End Select

                ' The neighbour is one step in +x, −x, +y or −y from the last cell in the list.
                WalkCellX = currentWalk.Item(currentWalk.Count - 1).x + XDir
                WalkCellY = currentWalk.Item(currentWalk.Count - 1).y + YDir

                ' Grid cells run from 1 to NumGridCells on each axis, so neighbours outside that
                ' range are skipped.
                If WalkCellX > NumGridCells.X Then Continue For
                If WalkCellY > NumGridCells.Y Then Continue For
                If WalkCellX < 1 Then Continue For
                If WalkCellY < 1 Then Continue For

                ' The space below comes from the multispace lookup when ReplaceMultispace is set,
                ' and from the stored grid otherwise. It feeds the below and multispace filters.
                If ReplaceMultispace Then
                    SpaceBelowNum2 = GetMultiSpaceBelow(LevelNum - 1, WalkCellX, WalkCellY)
                Else
                    SpaceBelowNum2 = GridSpaceNumStored(LevelNum - 1, WalkCellX, WalkCellY)
                End If

                ' Cells that are already walked are never stored twice. This also stops the fill
                ' from looping.
                If Not GridCellWalked(LevelNum, WalkCellX, WalkCellY) Then
                    ' AndAlso binds tighter than OrElse. With SplitFloors, a cell must belong to
                    ' SpaceAboveNum; without it, any cell whose space has a nonzero SpaceType
                    ' qualifies.
                    If SplitFloors AndAlso GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY) = SpaceAboveNum OrElse Not SplitFloors AndAlso spaces(CInt(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY))).SpaceType <> 0 Then
                        'Check if the space below must split the floor
                        If (SplitFloorsBelow AndAlso SpaceBelowNum2 = SpaceBelowNum) OrElse Not SplitFloorsBelow Then
                            'Check if the space above must split the floors
                            If (SplitFloorsAbove AndAlso GridSpaceNumStored(LevelNum + 1, WalkCellX, WalkCellY) = SpaceAboveAboveNum) OrElse Not SplitFloorsAbove Then
                                'Check if the space above is the roof and if the floor below is different than the floor above
                                If (SplitFloorsForRoof AndAlso RenderObject_FloorIsForRoof(GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY), GridSpaceNumStored(LevelNum - 1, WalkCellX, WalkCellY))) OrElse Not SplitFloorsForRoof Then
                                    ' When SplitFloorsMultispace is set and SpaceAboveNum is a
                                    ' multispace, the cell's space below must also equal
                                    ' SpaceBelowNum.
                                    If (SplitFloorsMultispace AndAlso (Not spaces(SpaceAboveNum).IsMultiSpace OrElse (spaces(SpaceAboveNum).IsMultiSpace AndAlso SpaceBelowNum2 = SpaceBelowNum))) OrElse Not SplitFloorsMultispace Then
                                        ' The cell is marked when it is accepted, not when it is
                                        ' expanded, so two neighbours cannot queue the same cell.
                                        GridCellWalked(LevelNum, WalkCellX, WalkCellY) = True
                                        'Floor should be scanned
                                        Call RenderObject_FloorStoreGridCell(FloorGridCells, WalkCellX, WalkCellY, GridSpaceNumStored(LevelNum, WalkCellX, WalkCellY), FloorForRoofSpaceNum)
                                        nextWalk.Add(New Cell(WalkCellX, WalkCellY))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next walkDir

            ' Removes the expanded cell before appending the new ones, so the fill goes on from
            ' the last neighbour accepted.
            currentWalk.RemoveAt(currentWalk.Count - 1)

            ' Copies the accepted neighbours onto the working list. nextWalk is cleared at the
            ' start of each pass.
            For currentWalkPos = 0 To nextWalk.Count - 1
                currentWalk.Add(New Cell(nextWalk.Item(currentWalkPos).x, nextWalk.Item(currentWalkPos).y))
            Next currentWalkPos

        Loop

    End Sub

#End Region

End Class
