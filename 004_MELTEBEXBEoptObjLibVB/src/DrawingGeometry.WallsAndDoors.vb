' Builds the wall surfaces of a building model in the shared Surfaces list and NumSurfaces
' counter, then places garage and entry doors, windows and window overhangs on those walls, and
' sums exposed wall area. Walls come from a straight segment with a bottom and top height, or from
' a vertex polygon. Door and window placement rely on per-wall WallHasDoor and WallHasWindow flags
' set elsewhere, and on the spaces table to judge space types. Door and window outlines are built
' in the wall's own x/y frame, and index 0 of each Doors and Windows array is kept as an unused
' placeholder. After placement, a wall that still holds only that placeholder has its flag
' cleared.
Imports Geom = MELTEBEX.BEopt.BEoptCommon.Tessellation

Partial Public Class DrawingGeometry
   Inherits BEoptCommon.DBProjectObject

#Region "Subroutines:Rendering Geometry"
   'This routine takes a the dimensions for a wall to be added, merges the 'geometries related to a wall.
   Private Sub RenderObject_AddWallSurface(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, _
                                           ByVal WallBottom As Single, ByVal WallTop As Single, ByRef LevelNum As Short, ByRef InteriorSpace As Integer, ByVal ExteriorSpace As Integer, _
                                           ByRef WallAzimuth As Surface.WallAz, _
                                           ByRef IsNextToCathedralInt As Boolean, ByRef IsNextToCathedralExt As Boolean, ByRef IsNextToFloorOnly As Boolean)
       ' The plan length of the wall segment; a zero-length segment adds nothing.
       Dim Len As Double
       Len = GetWallWidth(x1, y1, x2, y2)
       If Len = 0.0# Then

       Else
           ' i is used by the duplicate scan below.
           Dim i As Integer
           'correct exterior wall height for basements/crawlspaces
           If (spaces(InteriorSpace).IsBasement AndAlso spaces(ExteriorSpace).IsCrawlspace) OrElse _
               (spaces(InteriorSpace).IsCrawlspace AndAlso spaces(ExteriorSpace).IsBasement) Then
               ' Adds an extra strip from the basement bottom up to the crawlspace bottom, always
               ' facing out from the basement side. It uses exterior space 19 and clears the
               ' cathedral and floor-only flags. This wall is then shortened at the line after the
               ' If to start at the crawlspace bottom.
               If spaces(InteriorSpace).IsBasement Then
                   RenderObject_AddWallSurface(x1, y1, x2, y2, _
                                                   FoundationAboveGradeHeight - BasementHeight, _
                                                   FoundationAboveGradeHeight - CrawlspaceHeight, _
                                                   LevelNum, InteriorSpace, 19, WallAzimuth, _
                                                   False, False, False)
               Else
                   ' Overwrites the shared _CrawlspaceHeight and _BasementHeight fields with this
                   ' level's space heights before they are used. The basement-interior branch
                   ' above instead uses whatever values those fields already hold.
                   _CrawlspaceHeight = GetSpaceHeight(LevelNum, InteriorSpace)
                   _BasementHeight = GetSpaceHeight(LevelNum, ExteriorSpace)
                   ' With the basement on the exterior side, the strip is keyed to that space and
                   ' its azimuth is reversed so it still faces out from the basement.
                   RenderObject_AddWallSurface(x1, y1, x2, y2, _
                                               FoundationAboveGradeHeight - BasementHeight, _
                                               FoundationAboveGradeHeight - CrawlspaceHeight, _
                                               LevelNum, ExteriorSpace, 19, ReverseAzimuth(WallAzimuth), _
                                               False, False, False)
               End If
               ' WallBottom is ByVal, so raising it only changes the wall added by this call.
               ' Example: above-grade height 1, crawlspace height 3 gives a bottom of -2.
               WallBottom = FoundationAboveGradeHeight - CrawlspaceHeight
           End If
           'make sure the surface doesn't already exist
           For i = 0 To NumSurfaces - 1
               ' A wall counts as a duplicate when it is on the same level, joins the same two
               ' spaces in either role, and has the same bottom edge in either direction. This
               ' stops a shared wall from being added once from each side.
               With Surfaces(i)
                   If .SurfaceType = Surface.SurfaceTypeEnum.Wall _
                              AndAlso .SurfaceLevel = LevelNum _
                              AndAlso ((InteriorSpace = .SpaceInterior _
                              AndAlso ExteriorSpace = .SpaceExterior) _
                              OrElse (InteriorSpace = .SpaceExterior _
                              AndAlso ExteriorSpace = .SpaceInterior)) _
                              AndAlso ((.Vertices(0).x = x1 AndAlso .Vertices(0).y = y1 AndAlso _
                              .Vertices(1).x = x2 AndAlso .Vertices(1).y = y2) OrElse (.Vertices(1).x = x1 AndAlso _
                              .Vertices(1).y = y1 AndAlso .Vertices(0).x = x2 AndAlso .Vertices(0).y = y2)) Then
                       ' The extra foundation strip above may already have been added even when
                       ' the main wall is rejected here.
                       Exit Sub
                   End If
               End With
           Next
           ' Makes room for a new entry at index NumSurfaces. The counter is only advanced after
           ' every field is filled, so NumSurfaces always counts complete surfaces.
           Surfaces.Resize(NumSurfaces + 1, True)
           ' Vertices 0 and 1 form the bottom edge and vertices 2 and 3 form the top edge, so
           ' vertex 0 always lies at WallBottom.
           Surfaces(NumSurfaces).NumVertices = 4 'rectangular dimension
           ReDim Surfaces(NumSurfaces).Vertices(3)
           Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Wall
           Surfaces(NumSurfaces).Vertices(0).z = WallBottom
           Surfaces(NumSurfaces).Vertices(1).z = WallBottom
           Surfaces(NumSurfaces).Vertices(2).z = WallTop
           Surfaces(NumSurfaces).Vertices(3).z = WallTop
           'Next IF statement needs to be used if we want to maintain the anticlockwise alignment of all surfaces
           If WallAzimuth = Surface.WallAz.AzBack OrElse WallAzimuth = Surface.WallAz.AzRight Then
               ' Back and right walls start from the second end point, so all walls wind the same
               ' way when seen from their facing side.
               Surfaces(NumSurfaces).Vertices(0).x = x2
               Surfaces(NumSurfaces).Vertices(0).y = y2
               Surfaces(NumSurfaces).Vertices(1).x = x1
               Surfaces(NumSurfaces).Vertices(1).y = y1
               Surfaces(NumSurfaces).Vertices(2).x = x1
               Surfaces(NumSurfaces).Vertices(2).y = y1
               Surfaces(NumSurfaces).Vertices(3).x = x2
               Surfaces(NumSurfaces).Vertices(3).y = y2
           Else
               Surfaces(NumSurfaces).Vertices(0).x = x1
               Surfaces(NumSurfaces).Vertices(0).y = y1
               Surfaces(NumSurfaces).Vertices(1).x = x2
               Surfaces(NumSurfaces).Vertices(1).y = y2
               Surfaces(NumSurfaces).Vertices(2).x = x2
               Surfaces(NumSurfaces).Vertices(2).y = y2
               Surfaces(NumSurfaces).Vertices(3).x = x1
               Surfaces(NumSurfaces).Vertices(3).y = y1
           End If

           Surfaces(NumSurfaces).SurfaceLevel = LevelNum
           ' Area is plan length times height. Example: length 10, bottom 0, top 8 gives 80.
           Surfaces(NumSurfaces).SurfaceArea = CSng(Len * Math.Abs(WallBottom - WallTop))
           Surfaces(NumSurfaces).SurfaceTilt = 90.0# 'walls

           Surfaces(NumSurfaces).SpaceExterior = ExteriorSpace
           Surfaces(NumSurfaces).SpaceInterior = InteriorSpace

           '*** Find the facade and the azimuth
           Surfaces(NumSurfaces).SurfaceAzimuth = WallAzimuth
           ' These Temp flags are only copied here from the caller; nothing in this file reads
           ' them.
           Surfaces(NumSurfaces).TempWallCathedralInterior = IsNextToCathedralInt
           Surfaces(NumSurfaces).TempWallCathedralExterior = IsNextToCathedralExt
           Surfaces(NumSurfaces).TempWallFloorOnlyExterior = IsNextToFloorOnly
           NumSurfaces = NumSurfaces + 1

       End If
   End Sub

   ''' <summary>
   ''' Unlike the rectangular version, no duplicate check is made and the cathedral and floor-only
   ''' flags are left unset.
   ''' </summary>
   Private Sub RenderObject_AddWallSurfaceNonRect(ByRef Vertices() As Geom.Vertex, ByVal LevelNum As Short, ByVal ExteriorSpace As Integer, ByVal InteriorSpace As Integer, ByRef WallAzimuth As Surface.WallAz)
       'This routine takes a group of vertices defining a polygon, and adds the implied walls (vertex to vertex)
       Dim i As Integer
       ' NewIndex is needed because NumSurfaces is already advanced before the cleanup step below.
       Dim NewIndex As Integer

       ' A polygon with two or fewer vertices cannot enclose an area, so it is dropped before any
       ' storage is touched.
       If UBound(Vertices) + 1 <= 2 Then
           Exit Sub
       End If

       Surfaces.Resize(NumSurfaces + 1, True)
       ' The surface keeps the caller's vertex order and count.
       Surfaces(NumSurfaces).NumVertices = UBound(Vertices) + 1 'number of bounding vertices
       ReDim Surfaces(NumSurfaces).Vertices(UBound(Vertices))
       Surfaces(NumSurfaces).SurfaceType = Surface.SurfaceTypeEnum.Wall
       ' The vertices are copied, so later cleanup of the surface does not reorder the caller's
       ' array.
       Array.Copy(Vertices, Surfaces(NumSurfaces).Vertices, Vertices.Length)

       Surfaces(NumSurfaces).SurfaceLevel = LevelNum
       Surfaces(NumSurfaces).SurfaceTilt = 90.0# 'walls
       Surfaces(NumSurfaces).SpaceExterior = ExteriorSpace
       Surfaces(NumSurfaces).SpaceInterior = InteriorSpace

       '*** Find the facade and the azimuth
       Surfaces(NumSurfaces).SurfaceAzimuth = WallAzimuth

       ' Area comes from the polygon itself rather than from length times height, because the
       ' outline need not be rectangular.
       UpdateSurfaceArea(Surfaces(NumSurfaces))

       ' The surface is counted first so that RemoveSurface can act on a valid index.
       NumSurfaces = NumSurfaces + 1
       NewIndex = NumSurfaces - 1

       ' Cleanup can merge or drop vertices. If fewer than three remain, the surface is removed
       ' again, so a degenerate polygon leaves NumSurfaces unchanged.
       RenderObject_CleanUpSurface(Surfaces(NewIndex))
       If Surfaces(NewIndex).NumVertices < 3 Then RemoveSurface(NewIndex)
   End Sub

   ''' <summary>
   ''' Garage doors go on one first-story garage wall and the entry door on one living-space wall.
   ''' Both use wall-local x along the wall and y up from its base.
   ''' </summary>
   Private Sub RenderObject_GetSurfacesDoors(ByRef FrontDoorGapX As Single)
       ' WallWidth is reused for the garage wall and then for the entry wall.
       Dim i As Integer
       Dim WallWidth As Double
       For i = 0 To NumSurfaces - 1
           ' Every wall's door list is reset to the placeholder slot alone, so a repeated call
           ' never keeps doors from an earlier run.
           If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Then ReDim Surfaces(i).Doors(0)
       Next

       ' FrontWall stays -1 when no garage wall qualifies.
       Dim FrontWall As Short
       FrontWall = -1
       ' Orientations are tried in this order. The first orientation that yields a wall wins, and
       ' within it the longest wall is taken.
       Dim orientations As IList(Of Integer) = New List(Of Integer) From {180, 270, 90, 0}
       For Each Orientation As Integer In orientations
           If FrontWall = -1 Then
               ' The wall must be on the first story, flagged WallHasDoor, and longer than 9.
               FrontWall = GetWallForDoor(Space.SpaceTypeEnum.Garage, 9, Story.StoryTypeEnum.First, True, Orientation)
           End If
       Next
       If FrontWall > -1 Then
           With Surfaces(FrontWall)
               WallWidth = GetWallWidth(.Vertices(0).x, .Vertices(0).y, .Vertices(1).x, .Vertices(1).y)
               ' Walls of 18 or more get two doors with a 2-unit mullion between them. Example:
               ' width 20 gives doors at x 2 to 9 and 11 to 18, both 7 high.
               If WallWidth >= 18 Then
                   ReDim .Doors(2)
                   ReDim Surfaces(FrontWall).Doors(1).Vertices(3)
                   .Doors(1).Vertices(0).x = 2
                   .Doors(1).Vertices(1).x = (WallWidth - 2) / 2
                   .Doors(1).Vertices(2).x = (WallWidth - 2) / 2
                   .Doors(1).Vertices(3).x = 2
                   .Doors(1).Vertices(0).y = 0
                   .Doors(1).Vertices(1).y = 0
                   .Doors(1).Vertices(2).y = 7
                   .Doors(1).Vertices(3).y = 7
                   ReDim Surfaces(FrontWall).Doors(2).Vertices(3)
                   .Doors(2).Vertices(0).x = (WallWidth + 2) / 2
                   .Doors(2).Vertices(1).x = WallWidth - 2
                   .Doors(2).Vertices(2).x = WallWidth - 2
                   .Doors(2).Vertices(3).x = (WallWidth + 2) / 2
                   .Doors(2).Vertices(0).y = 0
                   .Doors(2).Vertices(1).y = 0
                   .Doors(2).Vertices(2).y = 7
                   .Doors(2).Vertices(3).y = 7
               Else
                   ' A shorter garage wall gets one door inset 2 from each end. Example: width 12
                   ' gives x 2 to 10.
                   ReDim .Doors(1)
                   ReDim Surfaces(FrontWall).Doors(1).Vertices(3)
                   .Doors(1).Vertices(0).x = 2
                   .Doors(1).Vertices(1).x = WallWidth - 2
                   .Doors(1).Vertices(2).x = WallWidth - 2
                   .Doors(1).Vertices(3).x = 2
                   .Doors(1).Vertices(0).y = 0
                   .Doors(1).Vertices(1).y = 0
                   .Doors(1).Vertices(2).y = 7
                   .Doors(1).Vertices(3).y = 7
               End If
           End With
       End If
       'front door on second wall w/ largest area
       'ensure non adjoining side walls
       'First get the door area if it is specified
       If DoorAreaSqft > 0 Then
           'Then get the wall for front living door
           Dim SecondWall As Short
           ' SecondWall stays -1 when no living wall is long enough on any story.
           SecondWall = -1
           ' The door width is derived from the requested area. Example: area 21 with height 7
           ' gives width 3.
           Const DoorHeight As Single = 7
           ' The wall must be longer than the door width plus 2.
           Dim DoorWidth As Single = Me.DoorAreaSqft / DoorHeight
           ' GetLargest is left at its default of True, so the longest match is chosen.
           Dim StartLevel As Story.StoryTypeEnum
           ' Stories are searched from First through Fourth in enum order, each with the
           ' same orientation order; the first match wins.
           For StartLevel = Story.StoryTypeEnum.First To Story.StoryTypeEnum.Fourth
               ' Once SecondWall is set, the remaining stories and orientations are skipped.
               For Each Orientation As Integer In orientations
                   If SecondWall = -1 Then
                       ' The door width plus 2 is passed as the minimum wall length.
                       SecondWall = GetWallForDoor(Space.SpaceTypeEnum.Living, DoorWidth + 2, StartLevel, , Orientation)
                   End If
               Next
           Next
           If SecondWall > -1 Then
               With Surfaces(SecondWall)
                   ' Any doors already on this wall are replaced by the single entry door.
                   ReDim .Doors(1)
                   ReDim Surfaces(SecondWall).Doors(1).Vertices(3)
                   ' Measured from vertex 0 to vertex 1, the same span as the door x range.
                   WallWidth = GetWallWidth(.Vertices(0).x, .Vertices(0).y, .Vertices(1).x, .Vertices(1).y)

                   'make sure door is not next to thicker garage side wall
                   Dim rightdist As Double
                   ' rightdist and LeftDist are the distances from the entry wall's two end points
                   ' to the garage wall's vertex 0.
                   Dim LeftDist As Double
                   ' Without a garage wall, rightdist stays 0 and LeftDist becomes 1, which forces
                   ' the branch that places the door from the vertex 0 end.
                   If FrontWall = -1 Then
                       LeftDist = rightdist + 1
                   Else
                       'Change the LeftDist into distance between second wall corner and front wall corner
                       'Then compare rightdist and leftdist to determine next wall for doors
                       rightdist = MathRoutines.MATH_GetLengthOfLine(.Vertices(0).x, .Vertices(0).y, Surfaces(FrontWall).Vertices(0).x, Surfaces(FrontWall).Vertices(0).y)
                       LeftDist = MathRoutines.MATH_GetLengthOfLine(.Vertices(1).x, .Vertices(1).y, Surfaces(FrontWall).Vertices(0).x, Surfaces(FrontWall).Vertices(0).y)
                   End If
                   ' When vertex 0 is nearer the garage corner, the door starts FrontDoorGapX from
                   ' vertex 0. Otherwise it ends FrontDoorGapX before vertex 1. Example: width 30,
                   ' gap 4, door 3 gives x 23 to 26 in the second case.
                   If rightdist < LeftDist Then
                       .Doors(1).Vertices(0).x = FrontDoorGapX
                       .Doors(1).Vertices(1).x = FrontDoorGapX + DoorWidth
                       .Doors(1).Vertices(2).x = FrontDoorGapX + DoorWidth
                       .Doors(1).Vertices(3).x = FrontDoorGapX
                   Else
                       ' Mirrors the first case from the far end of the wall.
                       .Doors(1).Vertices(0).x = WallWidth - FrontDoorGapX - DoorWidth
                       .Doors(1).Vertices(1).x = WallWidth - FrontDoorGapX
                       .Doors(1).Vertices(2).x = WallWidth - FrontDoorGapX
                       .Doors(1).Vertices(3).x = WallWidth - FrontDoorGapX - DoorWidth
                   End If
                   .Doors(1).Vertices(0).y = 0
                   .Doors(1).Vertices(1).y = 0
                   .Doors(1).Vertices(2).y = DoorHeight
                   .Doors(1).Vertices(3).y = DoorHeight
               End With
           End If
       End If

       ' Walls flagged for a door that received none lose the flag, so later steps treat them as
       ' plain walls.
       For i = 0 To NumSurfaces - 1
           If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso Surfaces(i).WallHasDoor AndAlso UBound(Surfaces(i).Doors) = 0 Then
               Surfaces(i).WallHasDoor = False
           End If
       Next

   End Sub

   'Let the calling procedures specify which story should be used, which wall azimuth should be used, and how long the wall should be.  
   'Return the pointer to the wall that satisfies all these conditions and has the longest length. 
   Private Function GetWallForDoor(ByRef TargetSpaceNum As Space.SpaceTypeEnum, ByRef MinWallWidth As Single, ByRef LevelNum As Story.StoryTypeEnum, Optional ByVal GetLargest As Boolean = True, Optional ByRef WallAzimuth As Integer = -1) As Short
       ' Returns a Surfaces index, or -1 when nothing matches.
       Dim i As Integer
       Dim LenBest As Double
       Dim LenThis As Double
       ' A best length of 0 lets any qualifying wall win when seeking the longest. 9999 is the
       ' starting bound when seeking the shortest.
       If GetLargest = True Then
           LenBest = 0.0#
       Else
           LenBest = 9999.0#
       End If

       GetWallForDoor = -1
       For i = 0 To NumSurfaces - 1
           ' Only walls on the requested level that are flagged WallHasDoor are considered.
           If Surfaces(i).SurfaceLevel = LevelNum _
                  AndAlso Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall _
                  AndAlso Surfaces(i).WallHasDoor Then
               LenThis = GetWallWidth(Surfaces(i).Vertices(0).x, Surfaces(i).Vertices(0).y, Surfaces(i).Vertices(1).x, Surfaces(i).Vertices(1).y)
               ' The length test is strict, so a wall exactly at the minimum is rejected.
               If LenThis > MinWallWidth Then
                   'space type and azimuth are correct
                   If (spaces(Surfaces(i).SpaceInterior).SpaceType = TargetSpaceNum AndAlso (Surfaces(i).SurfaceAzimuth = WallAzimuth OrElse WallAzimuth = -1)) _
                       OrElse (spaces(Surfaces(i).SpaceExterior).SpaceType = TargetSpaceNum AndAlso (Surfaces(i).SurfaceAzimuth = ReverseAzimuth(CType(WallAzimuth, Surface.WallAz)) OrElse WallAzimuth = -1)) Then
                       'see if wall is longest identified so far
                       If (GetLargest = True AndAlso LenThis > LenBest) OrElse _
                           (GetLargest = False AndAlso LenThis < LenBest) Then
                           ' The comparison is strict, so among equal lengths the earliest surface
                           ' index is kept.
                           GetWallForDoor = CShort(i)
                           LenBest = LenThis
                       End If
                   End If
               End If
           End If
       Next
   End Function

   ''' <summary>
   ''' Rectangular walls are skipped because the rectangular wall builder already puts vertex 0 on
   ''' the bottom edge.
   ''' </summary>
   Private Sub RenderObject_WallsEnsureVertexZeroIsLowest()
       'This routine specifies that the first vertex of each wall object will be the lowest
       'vertex.  This assures that the wall is complete even if some of the vertices are cut 
       'off in the view space.  In this loop the lowest vertex is identified.  Next, elements
       'in the vertex array, as well as other vertex specific arrays, are renumbered so that
       'the lowest vertex is the first in the array.

       Dim i As Integer
       Dim n As Integer
       Dim WallBottom As Double
       Dim LowestVert As Integer
       Dim TempVertices() As Geom.Vertex

       For n = 0 To NumSurfaces - 1
           If Surfaces(n).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
               'find lowest z vertex
               If Not MathRoutines.MATH_SurfaceIsRectangular(Surfaces(n).Vertices, CShort(Surfaces(n).NumVertices)) Then
                   ' The search picks the first vertex whose z equals the minimum, so among
                   ' several low vertices the earliest in the array is used.
                   WallBottom = GetSurfaceLowestZcoord(Surfaces(n).Vertices)
                   If Surfaces(n).Vertices(0).z <> WallBottom Then
                       For i = 0 To Surfaces(n).NumVertices - 1
                           If Surfaces(n).Vertices(i).z = WallBottom Then
                               LowestVert = i
                               Exit For
                           End If
                       Next
                       ' The vertices are rotated cyclically so their winding is kept. Example:
                       ' five vertices with the lowest at index 2 become 2, 3, 4, 0, 1.
                       ReDim TempVertices(Surfaces(n).NumVertices - 1)

                       For i = 0 To Surfaces(n).NumVertices - 1
                           TempVertices(i) = Surfaces(n).Vertices((LowestVert + i) Mod Surfaces(n).NumVertices)
                       Next
                       Array.Copy(TempVertices, Surfaces(n).Vertices, TempVertices.Length)
                   End If

               End If
           End If
       Next
   End Sub

   ''' <summary>
   ''' Reads the Windows arrays of each wall, so overhangs are only made for windows that are
   ''' already placed.
   ''' </summary>
   Private Sub RenderObject_WindowsOverhangs()
       'Finds overhangs and adds them to the identified walls.  For the NEWS window facades one overhang may be designated. 
       'The overhang attaches to the highest story of the wall it is in facing and is cast on window openings of all stories.
       'In theory there can be an overhang on any story though the BEopt interface 
       'does not enable users to place overhangs on lower stories.
       Dim i As Integer
       Dim n As Integer
       Dim FloorNumber As Integer
       Dim WallLev As Integer
       Dim WallAzimuth As Surface.WallAz
       Dim OverhangAzimuth As Surface.WallAz
       Dim Window() As Geom.PolygonType
       ' Index 0 is a placeholder; only Window(1) is filled and converted.
       ReDim Window(1)
       Dim TempOverHang() As Geom.PolygonType

       ' A zero or negative depth means no overhangs.
       If Me.OverhangDepth <= 0 Then            'no overhangs
           Exit Sub
       End If
       ReDim Window(1).Vertices(3)

       For n = 0 To NumSurfaces - 1
           If Surfaces(n).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
               WallLev = Surfaces(n).SurfaceLevel
               ' The overhang lookup is keyed by level minus one, together with the facade number
               ' from FacadeNum.
               FloorNumber = WallLev - 1
               WallAzimuth = Surfaces(n).SurfaceAzimuth
               If Surfaces(n).WallHasWindow AndAlso OverhangAvailable(FloorNumber, FacadeNum(WallAzimuth)) Then
                   ' Each real window starts at index 1 and gets its own overhang.
                   For i = 1 To UBound(Surfaces(n).Windows)
                       'put together a window representation
                       Window(1).Vertices(0).x = Surfaces(n).Windows(i).Vertices(0).x - Me.OverhangWidthExtension / 2
                       ' The overhang line is widened by half the extension on each side. Example:
                       ' window x 4 to 7 with extension 1 gives 3.5 to 7.5.
                       Window(1).Vertices(1).x = Surfaces(n).Windows(i).Vertices(1).x + Me.OverhangWidthExtension / 2  'this window element is one that 'will hold an overhang
                       Window(1).Vertices(2).x = Window(1).Vertices(1).x
                       Window(1).Vertices(3).x = Window(1).Vertices(0).x
                       ' All four points sit OverhangOffset above the window top edge, so the
                       ' shape starts as a flat line along the wall.
                       Window(1).Vertices(0).y = Surfaces(n).Windows(i).Vertices(2).y + Me.OverhangOffset
                       Window(1).Vertices(1).y = Window(1).Vertices(0).y
                       Window(1).Vertices(2).y = Window(1).Vertices(0).y
                       Window(1).Vertices(3).y = Window(1).Vertices(0).y
                       ' Left and right walls are converted using the reversed azimuth, while
                       ' front and back use their own.
                       If WallAzimuth = Surface.WallAz.AzLeft OrElse WallAzimuth = Surface.WallAz.AzRight Then
                           OverhangAzimuth = Me.ReverseAzimuth(WallAzimuth)
                       Else
                           OverhangAzimuth = WallAzimuth
                       End If
                       ' Converts the wall-local line into model coordinates on this wall.
                       TempOverHang = REN_GetGlobalCoordsForSubsurface(Surfaces(n).Vertices, Window, OverhangAzimuth, Surfaces(n).SurfaceTilt)
                       ' Vertices 2 and 3 are pushed out from the wall by OverhangDepth, in the
                       ' plan direction matching the wall's facade. This turns the line into a
                       ' horizontal rectangle.
                       Select Case Surfaces(n).SurfaceAzimuth
                           Case Surface.WallAz.AzLeft
                               TempOverHang(1).Vertices(2).x = TempOverHang(1).Vertices(2).x - Me.OverhangDepth
                               TempOverHang(1).Vertices(3).x = TempOverHang(1).Vertices(3).x - Me.OverhangDepth
                           Case Surface.WallAz.AzRight
                               TempOverHang(1).Vertices(2).x = TempOverHang(1).Vertices(2).x + Me.OverhangDepth
                               TempOverHang(1).Vertices(3).x = TempOverHang(1).Vertices(3).x + Me.OverhangDepth
                           Case Surface.WallAz.AzFront
                               TempOverHang(1).Vertices(2).y = TempOverHang(1).Vertices(2).y + Me.OverhangDepth
                               TempOverHang(1).Vertices(3).y = TempOverHang(1).Vertices(3).y + Me.OverhangDepth
                           Case Surface.WallAz.AzBack
                               TempOverHang(1).Vertices(2).y = TempOverHang(1).Vertices(2).y - Me.OverhangDepth
                               TempOverHang(1).Vertices(3).y = TempOverHang(1).Vertices(3).y - Me.OverhangDepth
                       End Select
                       ' The overhang is stored as an eave surface on the wall's level.
                       RenderObject_AddEaveSurfaceSimple(TempOverHang(1).Vertices, CShort(WallLev))
                   Next i
               End If
           End If
       Next
   End Sub

   ''' <summary>
   ''' Maps a facade to 1 for front, 2 for back, 3 for left and 4 for right. Any other value is
   ''' treated as back.
   ''' </summary>
   Private Function FacadeNum(ByVal azimuth As Surface.WallAz) As Integer
       Dim i As Surface.WallAz
       Dim intFaceNum As Integer
       i = azimuth
       Select Case i
           Case Surface.WallAz.AzBack : intFaceNum = 2
           Case Surface.WallAz.AzFront : intFaceNum = 1
           Case Surface.WallAz.AzLeft : intFaceNum = 3
           Case Surface.WallAz.AzRight : intFaceNum = 4
           Case Else : intFaceNum = 2
       End Select
       FacadeNum = intFaceNum
   End Function
#End Region
   'Window calculations

   Public Function GetTotalExposedWallArea() As Single
       Dim i As Integer
       Dim TotalArea As Single = 0
       For i = 0 To NumSurfaces - 1
           With Surfaces(i)
               ' Counts walls that face outside and enclose a finished space, using each wall's
               ' stored SurfaceArea.
               If .SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside AndAlso spaces(.SpaceInterior).IsFinished Then
                   TotalArea += .SurfaceArea
               End If
           End With
       Next
       Return TotalArea
   End Function

   Public Function GetTotalExposedWallAreaByFacade() As Dictionary(Of Surface.WallAz, Single)
       Dim i As Integer
       Dim AreaByFacade As New Dictionary(Of Surface.WallAz, Single)
       ' All four facades are seeded with 0, so callers can read any of them even when no wall
       ' faces that way.
       AreaByFacade(Surface.WallAz.AzBack) = 0
       AreaByFacade(Surface.WallAz.AzFront) = 0
       AreaByFacade(Surface.WallAz.AzLeft) = 0
       AreaByFacade(Surface.WallAz.AzRight) = 0
       For i = 0 To NumSurfaces - 1
           With Surfaces(i)
               If .SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso spaces(.SpaceExterior).SpaceType = Space.SpaceTypeEnum.Outside AndAlso spaces(.SpaceInterior).IsFinished Then
                   AreaByFacade(.SurfaceAzimuth) += .SurfaceArea
               End If
           End With
       Next
       Return AreaByFacade
   End Function

   ''' <summary>
   ''' Works out a window area target per facade, spreads it over walls flagged WallHasWindow, and
   ''' then adds the window openings.
   ''' </summary>
   Private Sub RenderObject_GetSurfacesWindows(ByRef FrontDoorGapX As Single)
       Dim i As Integer
       Dim WindowAreas() As Single
       Dim GapX As Double
       Dim ReducedLinearAreaRequired(360) As Single
       ' Vertex 0 must be the lowest point before any window outline is measured against a wall.
       RenderObject_WallsEnsureVertexZeroIsLowest()

       'decide the average size of large window i.e. window area per window

       '*****************
       '***************** NOW WINDOW AREAS MUST BE DEFINED IN SQFT FROM USER DATA.
       '*****************
       ReDim WindowAreas(NumSurfaces)   'do for all, but only some will have windows

       ' GapX and GapY are passed unchanged to both the area measurement and the window placement,
       ' so both use the same margins.
       GapX = 3.999499968746093
       GapX = GapX + 1.05 'attempts to place it on the left side away from intersection with walls on all sides
       Dim af As Surface.WallAz
       Dim GapY As Single = 2.1001968

       Dim TotalWindowArea As Single
       ' Explicit per-facade areas take priority. If all are zero, the total comes from one
       ' fraction of all exposed wall, or failing that from a separate ratio per facade.
       TotalWindowArea = WindowAreaSqftBack + WindowAreaSqftFront + WindowAreaSqftLeft + WindowAreaSqftRight
       If TotalWindowArea = 0.0# Then
           If WindowAreaFractionOfWallArea <> 0.0# Then
               TotalWindowArea = GetTotalExposedWallArea() * WindowAreaFractionOfWallArea
           Else
               TotalWindowArea = GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzFront) * WindowAreaWallRatioFront + _
                                   GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzBack) * WindowAreaWallRatioBack + _
                                   GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzLeft) * WindowAreaWallRatioLeft + _
                                   GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzRight) * WindowAreaWallRatioRight
           End If
       End If


       Dim facindex As Integer
       ' Facades are visited in back, front, left, right order.
       For facindex = 1 To 4
           Select Case facindex
               Case 1
                   af = Surface.WallAz.AzBack
               Case 2
                   af = Surface.WallAz.AzFront
               Case 3
                   af = Surface.WallAz.AzLeft
               Case 4
                   af = Surface.WallAz.AzRight
           End Select

           For i = 0 To NumSurfaces - 1
               With Surfaces(i)
                   ' WindowAreas(i) is the usable area on wall i. ReducedLinearAreaRequired sums
                   ' that usable area per facade, indexed by the facade enum value.
                   If .WallHasWindow AndAlso .SurfaceAzimuth = af Then
                       WindowAreas(i) = GetWallAreaForWindows(Surfaces(i), CSng(GapX), True, FrontDoorGapX, GapY)
                       ReducedLinearAreaRequired(af) = ReducedLinearAreaRequired(af) + WindowAreas(i)
                   End If
               End With
           Next i
       Next facindex

       Dim NormalisedWindowAreaFractionFront As Single
       Dim NormalisedWindowAreaFractionBack As Single
       Dim NormalisedWindowAreaFractionLeft As Single
       Dim NormalisedWindowAreaFractionRight As Single
       Dim NormalisedWindowAreaFractionSum As Single
       NormalisedWindowAreaFractionFront = WindowAreaFractionOfTotalFront
       NormalisedWindowAreaFractionBack = WindowAreaFractionOfTotalBack
       NormalisedWindowAreaFractionLeft = WindowAreaFractionOfTotalLeft
       NormalisedWindowAreaFractionRight = WindowAreaFractionOfTotalRight
       ' The fractions are scaled to sum to 1. Example: 1, 1, 1, 1 become 0.25 each. If they are
       ' all zero, they stay zero.
       NormalisedWindowAreaFractionSum = NormalisedWindowAreaFractionFront + NormalisedWindowAreaFractionBack + NormalisedWindowAreaFractionLeft + NormalisedWindowAreaFractionRight

       If NormalisedWindowAreaFractionSum > 0.0# Then
           NormalisedWindowAreaFractionFront = NormalisedWindowAreaFractionFront / NormalisedWindowAreaFractionSum
           NormalisedWindowAreaFractionBack = NormalisedWindowAreaFractionBack / NormalisedWindowAreaFractionSum
           NormalisedWindowAreaFractionLeft = NormalisedWindowAreaFractionLeft / NormalisedWindowAreaFractionSum
           NormalisedWindowAreaFractionRight = NormalisedWindowAreaFractionRight / NormalisedWindowAreaFractionSum
       End If

       Dim WindowAreasTotalRequired As IDictionary(Of Surface.WallAz, Single) = New Dictionary(Of Surface.WallAz, Single)
       ' Each facade uses its explicit area. If that is zero, it uses its share of the total when
       ' a wall fraction is set, or otherwise its own wall-area ratio.
       For Each facade As Surface.WallAz In System.Enum.GetValues(GetType(Surface.WallAz))
           Select Case facade
               Case Surface.WallAz.AzFront
                   WindowAreasTotalRequired(facade) = WindowAreaSqftFront
                   If WindowAreasTotalRequired(facade) = 0.0# Then
                       If WindowAreaFractionOfWallArea <> 0.0# Then
                           WindowAreasTotalRequired(facade) = TotalWindowArea * NormalisedWindowAreaFractionFront
                       Else
                           WindowAreasTotalRequired(facade) = GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzFront) * WindowAreaWallRatioFront
                       End If
                   End If
               Case Surface.WallAz.AzBack
                   WindowAreasTotalRequired(facade) = WindowAreaSqftBack
                   If WindowAreasTotalRequired(facade) = 0.0# Then
                       If WindowAreaFractionOfWallArea <> 0.0# Then
                           WindowAreasTotalRequired(facade) = TotalWindowArea * NormalisedWindowAreaFractionBack
                       Else
                           WindowAreasTotalRequired(facade) = GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzBack) * WindowAreaWallRatioBack
                       End If
                   End If
               Case Surface.WallAz.AzLeft
                   WindowAreasTotalRequired(facade) = WindowAreaSqftLeft
                   If WindowAreasTotalRequired(facade) = 0.0# Then
                       If WindowAreaFractionOfWallArea <> 0.0# Then
                           WindowAreasTotalRequired(facade) = TotalWindowArea * NormalisedWindowAreaFractionLeft
                       Else
                           WindowAreasTotalRequired(facade) = GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzLeft) * WindowAreaWallRatioLeft
                       End If
                   End If
               Case Surface.WallAz.AzRight
                   WindowAreasTotalRequired(facade) = WindowAreaSqftRight
                   If WindowAreasTotalRequired(facade) = 0.0# Then
                       If WindowAreaFractionOfWallArea <> 0.0# Then
                           WindowAreasTotalRequired(facade) = TotalWindowArea * NormalisedWindowAreaFractionRight
                       Else
                           WindowAreasTotalRequired(facade) = GetTotalExposedWallAreaByFacade()(Surface.WallAz.AzRight) * WindowAreaWallRatioRight
                       End If
                   End If
           End Select
           'Eliminate decimals
           If WindowAreasTotalRequired(facade) <= Math.Floor(WindowAreasTotalRequired(facade)) + 0.01 Then
               ' Values within 0.01 of an integer are snapped to it. Example: 40.005 becomes 40,
               ' 39.995 becomes 40, and 40.5 is unchanged.
               WindowAreasTotalRequired(facade) = Int(WindowAreasTotalRequired(facade))
           ElseIf WindowAreasTotalRequired(facade) >= Math.Ceiling(WindowAreasTotalRequired(facade)) - 0.01 Then
               WindowAreasTotalRequired(facade) = CSng(Math.Ceiling(WindowAreasTotalRequired(facade)))
           End If
       Next

       ' The front requirement is compared with the usable area summed at index 180. When it is
       ' larger, doors on front living-space walls are given up to make room for windows.
       If WindowAreasTotalRequired(Surface.WallAz.AzFront) > ReducedLinearAreaRequired(180) Then
           For i = 0 To NumSurfaces - 1
               If Surfaces(i).SurfaceAzimuth = Surface.WallAz.AzFront AndAlso Surfaces(i).WallHasDoor AndAlso spaces(Surfaces(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.Living Then
                   ' The door is removed and the wall's usable area is measured again. Only the
                   ' change is added to the facade total, so other walls' shares are kept.
                   ReDim Surfaces(i).Doors(0)
                   Surfaces(i).WallHasDoor = False
                   'remove area claimed by door 
                   Dim areaorig As Single
                   areaorig = WindowAreas(i)
                   WindowAreas(i) = GetWallAreaForWindows(Surfaces(i), CSng(GapX), True, FrontDoorGapX, GapY)
                   ReducedLinearAreaRequired(Surface.WallAz.AzFront) = ReducedLinearAreaRequired(Surface.WallAz.AzFront) + WindowAreas(i) - areaorig
               End If
           Next
       End If

       Dim WindowAreaForWall() As Single
       ' This sizing is replaced at once by the array the next call returns.
       ReDim WindowAreaForWall(NumSurfaces)    'for each wall

       'determine number of windows to support facade
       WindowAreaForWall = RenderObject_WindowsGetWindowAreaForWall(WindowAreas, ReducedLinearAreaRequired, 5.333, TotalWindowArea, WindowAreasTotalRequired)

       For i = 0 To NumSurfaces - 1
           'add windows
           ReDim Surfaces(i).Windows(0)
           If Surfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
               If Surfaces(i).WallHasWindow Then
                   'currently a nominal 3' window width for walls supporting up to three smaller windows
                   'and currently a 4' unit window width for walls designed to hold 4 or more smaller windows
                   'currently a nominal 1.5' header over the window
                   RenderObject_WindowsAddForWall(WindowAreaForWall(i), i, 1.333, GapX, _
                       3.0, FrontDoorGapX, 1.0, 0.5, 21.0, 4.0 * 3, GapY)
               End If
           End If
       Next i

       ' Any surface left with only the placeholder, including non-walls, has WallHasWindow
       ' cleared. The overhang step then skips it.
       For i = 0 To NumSurfaces - 1
           'find walls without windows
           If UBound(Surfaces(i).Windows) = 0 Then
               'No window open for the wall
               Surfaces(i).WallHasWindow = False
           End If
       Next i

   End Sub
End Class
