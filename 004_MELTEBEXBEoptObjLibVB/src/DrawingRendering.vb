' Builds and draws an OpenGL view of a building from a list of surfaces, and turns mouse drags,
' zoom presses and display toggles into camera and display-list changes. CreateObject clones the
' surfaces, centers them in x and y while recording a z shift and a zoom radius, and negates every
' y. It then triangulates each surface, picks random split colors and compiles one display list
' per kind of geometry. REN_Render places a look-at camera at distance zoomRadius / zoomFactor
' from the origin and calls those lists, opaque ones first and translucent ones last. The display
' flags, rSurfaces, ShiftZ and zoomRadius are shared instance state, so any change to them has to
' be followed by rebuilding the affected lists before rendering, and REN_DrawInit, which calls
' REN_Resize, must run on a current GL context first.
Imports OpenTK.Graphics.OpenGL
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation
Imports OpenTK
Imports System.Windows.Forms

Public Class DrawingRendering

#Region " Declarations "

    ''' <summary>
    ''' Control whose size sets the viewport and projection in REN_Resize and whose client width and
    ''' height convert mouse drags into angles; DeepCopy gives the copy a new control instead of
    ''' sharing this one.
    ''' </summary>
    Private _renControl As GLControl
    ''' <summary>
    ''' Random split colors, one row per surface index, with red, green and blue in columns 1 to 3
    ''' (column 0 is never written); only read while _showSurfaceSplit is on.
    ''' </summary>
    Public SurfaceColors(,) As Single

    ''' <summary>
    ''' zoomFactor is multiplied or divided by this, so each press changes the camera distance by a
    ''' factor of 1.2 unless REN_ZoomIn or REN_ZoomOut clamps it.
    ''' </summary>
    Private Const ZoomIncrement As Double = 1.2 'How much to zoom with each zoom in/out button press

    ''' <summary>
    ''' These values are used directly as OpenGL display-list names in GL.NewList and GL.CallList,
    ''' so they must stay distinct; each CreateRenderingListFor... call recompiles its name and
    ''' replaces the earlier contents.
    ''' </summary>
    Private Const BuildingTRI As Short = 1
    Private Const BuildingTRIroof As Short = 2
    Private Const BuildingGlass As Short = 3
    Private Const BuildingDoors As Short = 4
    Private Const BuildingEaves As Short = 5
    Private Const BuildingSoffits As Short = 6
    Private Const RoofGlass As Short = 7
    Private Const GroundPlane As Short = 8
    Private Const NorthArrow As Short = 9
    Private Const BuildingPierBeam As Short = 10

    ''' <summary>
    ''' Set by REN_MouseDown for the left or middle button and cleared by REN_MouseUp; REN_MouseMove
    ''' only changes the view while it is set.
    ''' </summary>
    Private Rotate As Boolean
    ''' <summary>
    ''' Pointer position when the drag began; angles come from the total offset from this point, not
    ''' from per-event steps.
    ''' </summary>
    Private MouseOrigX As Integer
    Private MouseOrigY As Integer
    ''' <summary>
    ''' Pointer y from the previous move event, used to slide MouseOrigY while the vertical angle is
    ''' pinned at a limit.
    ''' </summary>
    Private MouseLastY As Integer

    ' Angles are Public so they can be set by graphical entry forms

    Public RotateAngleVertical As Single ' Rotation up above the x-y plane
    Public RotateAngleZ As Single ' Spin on the z axis (like a globe)
    ''' <summary>
    ''' Angles captured at mouse down; every drag offset is added to these, so a drag that returns
    ''' to its start restores the view.
    ''' </summary>
    Private OrigRotateAngleVertical As Single
    Private OrigRotateAngleZ As Single
    ''' <summary>
    ''' Working copy of the surfaces, changed in place by centering, y negation and triangulation;
    ''' REN_GetRenderedSurfaces hands out this same reference.
    ''' </summary>
    Public rSurfaces As SurfaceArrayList
    ''' <summary>
    ''' Surface count that every loop uses instead of the collection size; it is a Short, so
    ''' CreateObject narrows the Integer count it receives.
    ''' </summary>
    Private rNumSurfaces As Short
    ''' <summary>
    ''' Base camera distance from PositionObjectAndDetermineZoomRadius; the eye sits at zoomRadius /
    ''' zoomFactor, so raising zoomFactor moves the camera closer.
    ''' </summary>
    Private zoomRadius As Single
    Public zoomFactor As Single
    ''' <summary>
    ''' Building azimuth in degrees; the north arrow points along BuildingOrientation + 90 degrees
    ''' in the x-y plane.
    ''' </summary>
    Private BuildingOrientation As Single
    ''' <summary>
    ''' One flag per surface, set when tessellation reports an error for that surface; windows and
    ''' doors of a flagged wall are drawn 0.05 units off the wall plane.
    ''' </summary>
    Public WindowIsOffWall() As Boolean
    ''' <summary>
    ''' Index of the surface being triangulated, so REN_SetWindowIsOffWall knows which flag to set.
    ''' </summary>
    Private RenderingSurfaceNum As Short
    ''' <summary>
    ''' Added to every z sent to OpenGL so the vertical middle of the bounding box lands at z = 0; x
    ''' and y are centered in the vertex data itself.
    ''' </summary>
    Private ShiftZ As Single

    ''' <summary>
    ''' These flags belong to each DrawingRendering, and each instance rebuilds its own lists.
    ''' </summary>
    Private _showNorthArrow As Boolean
    ''' <summary>
    ''' All flags start False; each REN_Set... method compares its argument and calls the matching
    ''' toggle only on a change.
    ''' </summary>
    Private _hideNeighbors As Boolean
    Private _showGroundPlane As Boolean
    Private _showRoof As Boolean
    Private _showSurfaceSplit As Boolean

#End Region

#Region " DrawingRendering Methods "

    ''' <summary>
    ''' Stores the control and the starting camera angles and zoom; no surfaces exist and zoomRadius
    ''' stays zero until CreateObject runs.
    ''' </summary>
    Public Sub New(ByVal renc As GLControl, ByVal AngleVertical As Single, ByVal AngleZ As Single, ByVal ZoomF As Single)
        _renControl = renc
        Me.RotateAngleVertical = AngleVertical
        Me.RotateAngleZ = AngleZ
        Me.zoomFactor = ZoomF
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies fields shallowly, so the copy shares rSurfaces, SurfaceColors and
    ''' WindowIsOffWall with this instance; only the control reference is replaced with a new
    ''' GLControl.
    ''' </summary>
    Public Function DeepCopy() As DrawingRendering
        Dim deep As DrawingRendering = DirectCast(Me.MemberwiseClone, DrawingRendering)
        deep._renControl = New GLControl  'Deep copy
        Return deep
    End Function

    ''' <summary>
    ''' dest must already have at least src.Length slots; each slot is first replaced by a new
    ''' WallEdgeType, then the surface number and the two edge points are copied field by field, and
    ''' the points are skipped when the source has no WallEdge.
    ''' </summary>
    Public Shared Sub WallEdgeTypeArrayCopy(ByRef src() As WallEdgeType, ByRef dest() As WallEdgeType)
        ' Sends source and destination as arguments; does deep copy from src to destination
        Dim i As Integer

        For i = 0 To src.Length - 1
            dest(i) = New WallEdgeType
        Next

        For i = 0 To src.Length - 1
            dest(i).WallSurfaceNum = src(i).WallSurfaceNum
            If src(i).WallEdge IsNot Nothing Then
                dest(i).WallEdge(0).X = src(i).WallEdge(0).X
                dest(i).WallEdge(0).Y = src(i).WallEdge(0).Y
                dest(i).WallEdge(0).Z = src(i).WallEdge(0).Z
                dest(i).WallEdge(1).X = src(i).WallEdge(1).X
                dest(i).WallEdge(1).Y = src(i).WallEdge(1).Y
                dest(i).WallEdge(1).Z = src(i).WallEdge(1).Z
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True when any surface was flagged by tessellation, and False when none was or when
    ''' Surfaces is Nothing. Centering runs before the y flip, and negating centered values keeps
    ''' them centered; WindowIsOffWall is reset before triangulation can flag surfaces; colors are
    ''' filled before the lists are built because the wall, roof and eave lists read them. The range
    ''' returned by the positioning step is not used here.
    ''' </summary>
    Public Function CreateObject(ByRef NumSurfaces As Integer, ByRef Surfaces As SurfaceArrayList, ByRef BldgAzimuth As Single) As Boolean

        Dim maxrange As Single

        If Surfaces Is Nothing Then
            Return False
        End If

        ' Later steps change rSurfaces in place, so they work on the clone returned by DeepClone
        ' rather than on the caller's list.
        rSurfaces = Surfaces.DeepClone
        rNumSurfaces = NumSurfaces
        BuildingOrientation = BldgAzimuth

        'Move y above half the height so that the object rotates around CL and not bottom
        PositionObjectAndDetermineZoomRadius(maxrange)

        'Flip to nonstandard coord system (nonstandard = "upside down" from standard coord system)
        FlipSurfaceYcoords()

        'Set WindowIsOffWall false to start
        ReDim WindowIsOffWall(NumSurfaces)

        ' Fills rTriangles for every surface and can set WindowIsOffWall entries through
        ' RenderingSurfaceNum.
        TriangulateSurfaces()

        ' Rows run from 0 to NumSurfaces and columns from 0 to 3; the loop fills columns 1 to 3 of
        ' rows 0 to NumSurfaces - 1 with the random value divided by 100, so 37 becomes 0.37.
        ReDim SurfaceColors(NumSurfaces, 3)
        Dim j As Integer, i As Integer
        For j = 0 To NumSurfaces - 1
            For i = 1 To 3
                SurfaceColors(j, i) = MathRoutines.MATH_Random(0, 100) / 100
            Next
        Next

        ' Compiles every list using the display flags as they are now.
        CreateRenderingLists()

        Dim k As Short
        ' Any single flagged surface makes the result True.
        For k = 0 To NumSurfaces - 1
            If WindowIsOffWall(k) = True Then
                Return True
            End If
        Next k

        Return False

    End Function

    ''' <summary>
    ''' Only meaningful while TriangulateSurfaces is running, because RenderingSurfaceNum holds the
    ''' surface being tessellated only during that loop.
    ''' </summary>
    Public Sub REN_SetWindowIsOffWall()

        WindowIsOffWall(RenderingSurfaceNum) = True

    End Sub

    ''' <summary>
    ''' Counts walls from 1 in surface order: with walls at surface indices 2, 5 and 6, a
    ''' TargetWallNum of 2 returns 5. Returns -1 when there are fewer walls than requested or
    ''' TargetWallNum is 0 or less.
    ''' </summary>
    Public Function GetSurfaceNumFromWallNum(ByRef TargetWallNum As Short) As Short
        'This Function takes a Wall number and returns the Surface Number

        Dim j As Short
        Dim i As Short

        For i = 0 To rNumSurfaces - 1
            If rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                j = j + 1
                If j = TargetWallNum Then
                    Return i
                End If
            End If
        Next i

        Return -1

    End Function

    ''' <summary>
    ''' The toggle rebuilds the lists and renders, so passing the current value does no GL work; the
    ''' final assignment leaves the flag equal to ShowGP whether or not the toggle ran.
    ''' </summary>
    Public Sub REN_SetShowGroundPlane(ByRef ShowGP As Boolean)

        If _showGroundPlane <> ShowGP Then
            REN_ToggleDisplayOfGroundPlane()
        End If

        _showGroundPlane = ShowGP

    End Sub

    ''' <summary>
    ''' A change toggles the flag and, through the toggle, re-centers the model, because the
    ''' bounding box ignores neighbor surfaces while they are hidden.
    ''' </summary>
    Public Sub REN_SetHideNeighbors(ByRef HideN As Boolean)

        If _hideNeighbors <> HideN Then
            REN_ToggleDisplayOfNeighbors()
        End If

        _hideNeighbors = HideN

    End Sub

    ''' <summary>
    ''' Only a change triggers the toggle, with its list rebuild and render.
    ''' </summary>
    Public Sub REN_SetShowNorthArrow(ByRef ShowNA As Boolean)

        If _showNorthArrow <> ShowNA Then
            REN_ToggleDisplayOfNorthArrow()
        End If

        _showNorthArrow = ShowNA

    End Sub

    ''' <summary>
    ''' Only a change triggers the toggle, which rebuilds the roof and eave lists along with all the
    ''' others.
    ''' </summary>
    Public Sub REN_SetShowRoof(ByRef ShowR As Boolean)

        If _showRoof <> ShowR Then
            REN_ToggleDisplayOfRoof()
        End If

        _showRoof = ShowR

    End Sub

    ''' <summary>
    ''' Only a change triggers the toggle, which recompiles the lists with or without the random
    ''' split colors.
    ''' </summary>
    Public Sub REN_SetShowSplitSurfaces(ByRef ShowSS As Boolean)

        If _showSurfaceSplit <> ShowSS Then
            REN_ToggleDisplayOfSurfaceSplit()
        End If

        _showSurfaceSplit = ShowSS

    End Sub

    ''' <summary>
    ''' Recompiles every display list from rSurfaces. The wall builder runs twice, once per list
    ''' name, so translucent pier-beam walls go into BuildingPierBeam and everything else into
    ''' BuildingTRI. The ground-plane builder returns without recompiling while the plane is hidden,
    ''' and REN_Render does not call that list then.
    ''' </summary>
    Public Sub CreateRenderingLists()

        'Walls and floors
        CreateRenderingListForWallsFloors(BuildingTRI)
        CreateRenderingListForWallsFloors(BuildingPierBeam)

        'Ground Plane
        CreateRenderingListForGroundPlane()

        'Roof
        CreateRenderingListForRoof()

        'Eaves
        CreateRenderingListForEaves()

        'Soffits
        CreateRenderingListForSoffits()

        'Doors
        CreateRenderingListForDoors()

        'Windows
        CreateRenderingListForWindows()

        'Create the north arrow rendering list
        CreateRenderingListForNorthLine()

    End Sub

    ''' <summary>
    ''' Negates y on every vertex of rSurfaces, so y = 12 becomes -12; calling it twice restores the
    ''' original values.
    ''' </summary>
    Public Sub FlipSurfaceYcoords()
        ' In BEoptPV's coordinate system, 
        ' 1) Y values increase from south to north and 
        ' 2) A wall vertex with Y = 0 for a south wall of the building
        ' However, in the OpenGL rendering coordinate system
        ' 1) Y values increase from north to the south and
        ' 2) A wall vertex with Y = 0 for a north wall of the building

        ' Flips the y coordinates so that they are OpenGL coordinates

        Dim i As Short, j As Short

        For i = 0 To rNumSurfaces - 1
            For j = 0 To rSurfaces(i).NumVertices - 1
                rSurfaces(i).Vertices(j).y = -1 * rSurfaces(i).Vertices(j).y
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Gives each surface a fresh rTriangles array. Surfaces with at least three vertices are sent
    ''' to the shared tessellation instance, with windows and doors only for walls that have them
    ''' and a placeholder otherwise. The output polygons are copied in order; a surface with nothing
    ''' usable keeps a single polygon whose Vertices array has one slot, and the list builders skip
    ''' it by testing UBound(...) &gt; 0.
    ''' </summary>
    Public Sub TriangulateSurfaces()

        Dim i As Short
        Dim j As Short
        Dim MyPolys() As PolygonType
        Dim GotError As Boolean
        ' One-element array passed in place of windows and doors; REN_GetGlobalCoordsForSubsurface
        ' skips index 0 of subsurface arrays, so a single slot carries no subsurfaces.
        Dim FakePoly(0) As PolygonType
        Dim ClsTess As ClsBEopt_DrawingTesselation
        ClsTess = ClsBEopt_DrawingTesselation.Instance

        'TRIANGULATION
        For i = 0 To rNumSurfaces - 1

            ' Discards triangles from any earlier run before this surface is processed.
            ReDim rSurfaces(i).rTriangles(0)

            If rSurfaces(i).NumVertices > 2 Then

                ' Set before the tessellation call so an error raised for this surface flags the
                ' right entry.
                RenderingSurfaceNum = i
                GotError = False

                ' Only walls have windows and doors.
                If rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                    If rSurfaces(i).WallHasDoor OrElse rSurfaces(i).WallHasWindow Then
                        MyPolys = ClsTess.TESS_TriangulateSurface _
                        (rSurfaces(i).Vertices, rSurfaces(i).Windows, rSurfaces(i).Doors, _
                        rSurfaces(i).SurfaceAzimuth, rSurfaces(i).SurfaceTilt, GotError)
                    Else
                        MyPolys = ClsTess.TESS_TriangulateSurface(rSurfaces(i).Vertices, FakePoly, FakePoly, _
                        rSurfaces(i).SurfaceAzimuth, rSurfaces(i).SurfaceTilt, GotError)
                    End If

                Else
                    MyPolys = ClsTess.TESS_TriangulateSurface(rSurfaces(i).Vertices, FakePoly, FakePoly, _
                    rSurfaces(i).SurfaceAzimuth, rSurfaces(i).SurfaceTilt, GotError)
                End If

                '********************NOTE******************
                'This is where space is put in for the windows to fall out of the wall
                '******************************************
                If GotError = True Then
                    ' A flagged wall gets its window and door quads drawn slightly off the wall
                    ' plane in the window and door lists.
                    REN_SetWindowIsOffWall()
                End If

                ' For three polygons, index 0 is written and the array grows to 2 slots, index 1
                ' is written and it grows to 3, and index 2 is written with no growth, leaving
                ' exactly three entries.
                If UBound(MyPolys) >= 0 Then
                    ' Only the first polygon is checked; if it holds a single vertex slot, the
                    ' surface is treated as having no triangles.
                    If UBound(MyPolys(0).Vertices) > 0 Then
                        For j = 0 To UBound(MyPolys)
                            Dim count As Integer = UBound(rSurfaces(i).rTriangles)
                            rSurfaces(i).rTriangles(count) = MyPolys(j)
                            If j <> UBound(MyPolys) Then
                                ReDim Preserve rSurfaces(i).rTriangles(count + 1)
                            End If
                        Next j
                    Else
                        ' The one-slot vertex array marks the surface as having nothing to draw.
                        ReDim rSurfaces(i).rTriangles(0).Vertices(0)
                    End If

                Else
                    ReDim rSurfaces(i).rTriangles(0).Vertices(0)
                End If

            Else
                ReDim rSurfaces(i).rTriangles(0).Vertices(0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the live reference, not a copy, so a caller's changes show up in the next list
    ''' rebuild.
    ''' </summary>
    Public Function REN_GetRenderedSurfaces() As SurfaceArrayList

        ' rSurfaces is a private variable of the class
        ' It is returned by a function call to the parent unit

        REN_GetRenderedSurfaces = rSurfaces

    End Function

    ''' <summary>
    ''' Returns the axis-aligned box of the vertices of the included surfaces. FloorWhole surfaces
    ''' are always left out; with ExcludeEavesGablesSoffits, eaves, gables and soffits are left out
    ''' too; neighbor surfaces are left out while _hideNeighbors is set. The surfaces come from the
    ''' argument, but the neighbor filter reads this instance's flag.
    ''' </summary>
    Public Sub REN_GetBoundingCoordinates(ByVal NumSurfaces As Integer, ByRef Surfaces As SurfaceArrayList, _
    ByRef returnMinX As Single, ByRef returnMaxX As Single, ByRef returnMinY As Single, ByRef returnMaxY As Single, _
    ByRef returnMinZ As Single, ByRef returnMaxZ As Single, Optional ByRef ExcludeEavesGablesSoffits As Boolean = False)

        Dim i As Short
        Dim j As Short

        'DONT SHIFT VERTICES
        returnMaxX = -999999
        returnMaxY = -999999
        returnMaxZ = -999999
        returnMinX = 999999
        returnMinY = 999999
        returnMinZ = 999999

        For i = 0 To NumSurfaces - 1
            ' The And and Or operators here evaluate every operand; the test keeps a surface
            ' unless it is FloorWhole or, when excluding, an eave, gable or soffit.
            If Surfaces(i).SurfaceType <> Surface.SurfaceTypeEnum.FloorWhole And (ExcludeEavesGablesSoffits = False Or (ExcludeEavesGablesSoffits = True And _
            Surfaces(i).SurfaceType <> Surface.SurfaceTypeEnum.Eave And Not Surfaces(i).IsGable And Surfaces(i).SurfaceType <> Surface.SurfaceTypeEnum.Soffit)) Then
                If Not _hideNeighbors OrElse (_hideNeighbors AndAlso Not Surfaces(i).IsNeighborSurface) Then
                    For j = 0 To Surfaces(i).NumVertices - 1
                        With Surfaces(i).Vertices(j)
                            If .x > returnMaxX Then returnMaxX = CSng(.x)
                            If .y > returnMaxY Then returnMaxY = CSng(.y)
                            If .z > returnMaxZ Then returnMaxZ = CSng(.z)
                            If .x < returnMinX Then returnMinX = CSng(.x)
                            If .y < returnMinY Then returnMinY = CSng(.y)
                            If .z < returnMinZ Then returnMinZ = CSng(.z)
                        End With
                    Next j
                End If
            End If
        Next i

        ' An axis that no vertex reached still holds its sentinel and is reported as 0, so an
        ' empty model gives an all-zero box and a range of 0.
        If returnMaxX = -999999 Then returnMaxX = 0
        If returnMaxY = -999999 Then returnMaxY = 0
        If returnMaxZ = -999999 Then returnMaxZ = 0
        If returnMinX = 999999 Then returnMinX = 0
        If returnMinY = 999999 Then returnMinY = 0
        If returnMinZ = 999999 Then returnMinZ = 0

    End Sub

    ''' <summary>
    ''' Moves x and y so the box center sits at the origin, and records ShiftZ instead of moving z.
    ''' A second call finds a center near zero unless the set of included surfaces has changed, for
    ''' example when neighbors are hidden. The largest box extent sets zoomRadius: 3 times it above
    ''' 100, 200 when it is 0, and 4 times it otherwise, so 40 gives 160 and 150 gives 450.
    ''' </summary>
    Public Sub PositionObjectAndDetermineZoomRadius(ByRef ReturnMaxRange As Single)

        Dim i As Short
        Dim j As Short
        Dim minX As Single
        Dim minY As Single
        Dim minZ As Single
        Dim maxX As Single
        Dim maxY As Single
        Dim maxZ As Single
        Dim maxrange As Single
        Dim center As Vertex

        'SHIFT VERTICES
        REN_GetBoundingCoordinates(rNumSurfaces, rSurfaces, minX, maxX, minY, maxY, minZ, maxZ)

        ' z is not centered here; ShiftZ does that when vertices are drawn.
        center.x = (maxX + minX) / 2
        center.y = (maxY + minY) / 2

        For i = 0 To rNumSurfaces - 1
            For j = 0 To rSurfaces(i).NumVertices - 1
                With rSurfaces(i).Vertices(j)
                    .x = .x - center.x
                    .y = .y - center.y
                End With
            Next j
        Next

        ' Calculate the maximum distance (range) of the object on either the X, Y, or Z axis
        maxrange = Math.Abs(maxX - minX)
        If Math.Abs(maxY - minY) > maxrange Then maxrange = Math.Abs(maxY - minY)
        If Math.Abs(maxZ - minZ) > maxrange Then maxrange = Math.Abs(maxZ - minZ)

        If maxrange > 100 Then
            zoomRadius = maxrange * 3
        ElseIf maxrange = 0 Then
            zoomRadius = 200
        Else
            zoomRadius = maxrange * 4
        End If

        ReturnMaxRange = maxrange
        ' A box from z = 0 to 25 gives ShiftZ = -12.5, which puts the middle height at the origin
        ' that the camera looks at.
        ShiftZ = -(maxZ + minZ) / 2

    End Sub

    ''' <summary>
    ''' Clears the buffers, turns on lighting and color-tracked materials, and resets the current
    ''' matrix, which REN_Resize leaves as the modelview. Then it sets the camera and calls the
    ''' lists in a fixed order. Lists are only called here; their contents reflect the flags that
    ''' were set when they were last compiled.
    ''' </summary>
    Public Sub REN_Render()

        Const Pi As Double = 3.14159265358979
        Dim NewProj As Matrix4d
        Dim ViewPointX As Double
        Dim ViewPointY As Double
        Dim ViewPointZ As Double
        Dim TempV(3) As Single

        GL.Clear(ClearBufferMask.ColorBufferBit Or ClearBufferMask.DepthBufferBit Or ClearBufferMask.AccumBufferBit Or ClearBufferMask.StencilBufferBit)

        GL.Enable(EnableCap.Normalize)
        GL.Enable(EnableCap.Lighting)
        GL.Enable(EnableCap.Light0)
        GL.Enable(EnableCap.ColorMaterial)

        GL.ColorMaterial(MaterialFace.FrontAndBack, ColorMaterialParameter.AmbientAndDiffuse)
        GL.LoadIdentity()

        ' Calculate the view point

        ViewPointX = -1 * Math.Cos(RotateAngleZ * Pi / 180)
        ' The eye direction is (-cos Z, -sin Z, sin V), normalized. For Z = 45 and V = 45 that is
        ' about (-0.577, -0.577, 0.577), placed 160 units out when zoomRadius is 160 and
        ' zoomFactor is 1. The horizontal part is not scaled by cos V, so the eye's elevation is
        ' atan(sin V), which is 45 degrees when V is 90.
        ViewPointY = -1 * Math.Sin(RotateAngleZ * Pi / 180)
        ViewPointZ = Math.Sin(RotateAngleVertical * Pi / 180)
        MathRoutines.MATH_NormalizeVector(ViewPointX, ViewPointY, ViewPointZ)
        ViewPointX = ViewPointX * zoomRadius / zoomFactor
        ViewPointY = ViewPointY * zoomRadius / zoomFactor
        ViewPointZ = ViewPointZ * zoomRadius / zoomFactor

        ' Looks at the origin with z as the up axis, where PositionObjectAndDetermineZoomRadius
        ' and ShiftZ have placed the center of the model.
        NewProj = Matrix4d.LookAt _
        (ViewPointX, ViewPointY, ViewPointZ, _
        0, 0, 0, _
        0, 0, 1)

        GL.MultMatrix(NewProj)

        ' Light direction taken from the eye position with y scaled by 1.2 and z by 2; the fourth
        ' element stays 0.
        TempV(0) = 1 * ViewPointX
        TempV(1) = 1.2 * ViewPointY
        TempV(2) = 2 * ViewPointZ

        ' The spot direction is only sent when its x part is nonzero; otherwise that zero x value
        ' is passed as the quadratic attenuation.
        If TempV(0) <> 0 Then
            GL.Light(LightName.Light0, LightParameter.SpotDirection, TempV)
        Else
            GL.Light(LightName.Light0, LightParameter.QuadraticAttenuation, TempV(0))
        End If

        ' Opaque lists are drawn first with lighting and depth testing, so the translucent lists
        ' drawn afterwards blend over surfaces already in the depth buffer.
        GL.PolygonMode(MaterialFace.FrontAndBack, PolygonMode.Fill)
        GL.Enable(EnableCap.LineSmooth)

        'Walls
        GL.CallList(BuildingTRI)

        'Ground plane
        If _showGroundPlane = True Then GL.CallList(GroundPlane)

        'North Arrow
        If _showNorthArrow Then GL.CallList(NorthArrow)

        'Roof, eaves & soffits
        GL.CallList(BuildingTRIroof)
        ' Eave and roof lists are empty of main-roof surfaces when they were compiled with
        ' _showRoof off, so no flag test is needed here.
        GL.CallList(BuildingEaves)
        GL.CallList(BuildingSoffits)

        'doors
        GL.CallList(BuildingDoors)

        ' Finish with objects that are partially transparent
        GL.Disable(EnableCap.Lighting)
        ' Lighting is turned off for this pass, and the alpha values set by Color4 in the glass
        ' and pier-beam lists control the blending.
        GL.Enable(EnableCap.Blend)
        GL.BlendFunc(BlendingFactorSrc.SrcAlpha, BlendingFactorDest.OneMinusSrcAlpha)

        'Glass
        GL.CallList(BuildingGlass)

        'Roof Glass
        GL.CallList(RoofGlass)

        'Wall Pier Beam and Roof Purlins
        GL.CallList(BuildingPierBeam)

        GL.Disable(EnableCap.Blend)
        ' Presents the frame on whichever context is current, which must be this control's
        ' context.
        OpenTK.Graphics.GraphicsContext.CurrentContext.SwapBuffers()

    End Sub


    ''' <summary>
    ''' Each toggle flips its flag and then recompiles all the lists before redrawing, because the
    ''' flag is only read at compile time.
    ''' </summary>
    Public Sub REN_ToggleDisplayOfSurfaceSplit()
        _showSurfaceSplit = Not _showSurfaceSplit

        'Recreate the rendering lists
        CreateRenderingLists()
        REN_Render()
    End Sub


    Public Sub REN_ToggleDisplayOfRoof()
        _showRoof = Not _showRoof

        'Recreate the rendering lists
        CreateRenderingLists()
        REN_Render()
    End Sub

    ''' <summary>
    ''' Hiding or showing neighbors changes the bounding box, so the model is re-centered and
    ''' zoomRadius and ShiftZ are recomputed before the lists are rebuilt.
    ''' </summary>
    Public Sub REN_ToggleDisplayOfNeighbors()
        _hideNeighbors = Not _hideNeighbors

        'Locate the object in the viewing window
        Dim dime As Single
        PositionObjectAndDetermineZoomRadius(dime)

        'Recreate the rendering lists
        CreateRenderingLists()
        REN_Render()
    End Sub

    Public Sub REN_ToggleDisplayOfNorthArrow()
        _showNorthArrow = Not _showNorthArrow

        'Recreate the rendering lists
        CreateRenderingLists()
        REN_Render()
    End Sub

    ''' <summary>
    ''' Recomputes the centering, zoomRadius and ShiftZ from the current box before recompiling, so
    ''' the ground plane and the other lists share the same ShiftZ.
    ''' </summary>
    Public Sub REN_ToggleDisplayOfGroundPlane()
        _showGroundPlane = Not _showGroundPlane

        'Locate the object in the viewing window
        Dim dime As Single
        PositionObjectAndDetermineZoomRadius(dime)

        'Recreate the rendering lists 
        CreateRenderingLists()
        REN_Render()
    End Sub

    ''' <summary>
    ''' Gives -1 for front and right walls and +1 for every other azimuth;
    ''' REN_GetGlobalCoordsForSubsurface uses it to set which way the horizontal part of a tilted
    ''' subsurface's height points.
    ''' </summary>
    Public Shared Sub REN_SubsurfaceGetTiltMultiplier(ByRef SurfaceAzimuth As Surface.WallAz, ByRef RetMultXY As Short)
        'gets the x,y multiplier for finding window vertices for windows on tilted surfaces

        If SurfaceAzimuth = Surface.WallAz.AzFront Then
            RetMultXY = -1
        ElseIf SurfaceAzimuth = Surface.WallAz.AzRight Then
            RetMultXY = -1
        Else
            RetMultXY = 1
        End If

    End Sub

    ''' <summary>
    ''' Unit step along the wall in plan: front is +x, back is -x, left is -y, right is +y. Any
    ''' other value leaves both outputs unchanged.
    ''' </summary>
    Public Shared Sub REN_SubsurfaceGetMultiplier(ByRef SurfaceAzimuth As Surface.WallAz, ByRef RetMultX As Integer, ByRef RetMultY As Integer)
        'gets the x,y multiplier for finding window vertices
        Select Case SurfaceAzimuth
            Case Surface.WallAz.AzFront
                RetMultX = 1
                RetMultY = 0
            Case Surface.WallAz.AzBack
                RetMultX = -1
                RetMultY = 0
            Case Surface.WallAz.AzLeft
                RetMultX = 0
                RetMultY = -1
            Case Surface.WallAz.AzRight
                RetMultX = 0
                RetMultY = 1
        End Select

    End Sub

    ''' <summary>
    ''' Compiles the north arrow as line pairs in the x-y plane along angle BuildingOrientation +
    ''' 90. The arrow starts 10 units past the point where that direction leaves the box, and its
    ''' size follows the camera distance, so it keeps about the same size on screen. REN_ZoomIn,
    ''' REN_ZoomOut and REN_ResetRotation recompile it for that reason.
    ''' </summary>
    Private Sub CreateRenderingListForNorthLine()

        Const Pi As Double = 3.14159265358979
        Dim shiftx1 As Single
        Dim shiftx2 As Single
        Dim shiftx3 As Single
        Dim shifty1 As Single
        Dim shifty2 As Single
        Dim shifty3 As Single
        Dim minX As Single
        Dim minY As Single
        Dim minZ As Single
        Dim maxX As Single
        Dim maxY As Single
        Dim maxZ As Single
        Dim PixSizeInFtAtDist40 As Single
        Dim tempdist1 As Single
        Dim tempdist2 As Single
        Dim NLLength As Single

        'Things we need to determine:
        'Pixel size on the screen

        'SHIFT VERTICES
        REN_GetBoundingCoordinates(rNumSurfaces, rSurfaces, minX, maxX, minY, maxY, minZ, maxZ, True)

        'For now make the length of the NL line go 10 ft beyond the far edge
        'Place the tip of the arrow at the first point where the north line passes the bounding box (ie not the min/max dimension)in the x or y directions
        'Make sure the tip of the arrow is above the ground plane.
        If Math.Abs(Math.Sin(((BuildingOrientation + 90) Mod 360) * Pi / 180)) = 0 Then
            ' tempdist1 is the distance along the arrow direction to the box's maxY, and tempdist2
            ' the distance to its maxX; an exact zero sine or cosine means that edge is never
            ' reached, so it is replaced by 99999.
            tempdist1 = 99999
        Else
            tempdist1 = CSng((maxY / Math.Abs(Math.Sin(((BuildingOrientation + 90) Mod 360) * Pi / 180))))
        End If
        If Math.Abs(Math.Cos(((BuildingOrientation + 90) Mod 360) * Pi / 180)) = 0 Then
            tempdist2 = 99999
        Else
            tempdist2 = CSng((maxX / Math.Abs(Math.Cos(((BuildingOrientation + 90) Mod 360) * Pi / 180))))
        End If

        ' The nearer crossing wins: with orientation 0 the direction is +y, and a maxY of 15 gives
        ' NLLength 25, because the cosine of 90 degrees is only near zero and makes tempdist2
        ' huge.
        If tempdist1 < tempdist2 Then
            NLLength = tempdist1 + 10
        Else
            NLLength = tempdist2 + 10
        End If

        '=====================================

        'START THE NEW RENDERING LIST
        GL.NewList(NorthArrow, ListMode.Compile)
        'START THE LINE DEFINITIONS
        GL.Begin(PrimitiveType.Lines)


        ' black lines

        GL.Color3(0, 0, 0)

        ' The arrow sits 0.15 above the model's base height, while the ground plane sits at 0.01,
        ' so the arrow is drawn above the plane.
        Dim shiftlinez As Single = 0.15 'Set level of north arrow.  Believe north arrow was above grid.

        ' One thirty-second of the eye distance; for an eye distance of 160 this is 5 units of
        ' shaft length.
        PixSizeInFtAtDist40 = zoomRadius / zoomFactor / 32.0!


        shiftx1 = Math.Cos(((BuildingOrientation + 90) Mod 360) * Pi / 180) * (NLLength + PixSizeInFtAtDist40)
        shifty1 = Math.Sin(((BuildingOrientation + 90) Mod 360) * Pi / 180) * (NLLength + PixSizeInFtAtDist40)

        Dim shiftxback As Single = Math.Cos(((BuildingOrientation + 90) Mod 360) * Pi / 180) * NLLength
        Dim shiftyback As Single = Math.Sin(((BuildingOrientation + 90) Mod 360) * Pi / 180) * NLLength
        ' In line mode every two vertices form a segment; this first pair is the shaft, from
        ' NLLength out to NLLength plus the arrow size.
        GL.Vertex3(shiftxback, shiftyback, shiftlinez + ShiftZ) 'tip
        GL.Vertex3(shiftx1, shifty1, shiftlinez + ShiftZ)

        ' The tip is repeated to start the next segment, the barb at +20 degrees.
        GL.Vertex3(shiftx1, shifty1, shiftlinez + ShiftZ)

        ' Barbs are one third of the arrow size, so 5 units gives barbs about 1.67 long, and the
        ' crossbar that follows joins their ends.
        tempdist1 = PixSizeInFtAtDist40 / 3
        shiftx2 = shiftx1 - Math.Cos(((BuildingOrientation + 90 + 20) Mod 360) * Pi / 180) * (tempdist1)
        shifty2 = shifty1 - Math.Sin(((BuildingOrientation + 90 + 20) Mod 360) * Pi / 180) * (tempdist1)
        GL.Vertex3(shiftx2, shifty2, shiftlinez + ShiftZ)
        GL.Vertex3(shiftx1, shifty1, shiftlinez + ShiftZ)

        shiftx3 = shiftx1 - Math.Cos(((BuildingOrientation + 90 - 20) Mod 360) * Pi / 180) * (tempdist1)
        shifty3 = shifty1 - Math.Sin(((BuildingOrientation + 90 - 20) Mod 360) * Pi / 180) * (tempdist1)
        GL.Vertex3(shiftx3, shifty3, shiftlinez + ShiftZ)

        GL.Vertex3(shiftx2, shifty2, shiftlinez + ShiftZ)
        GL.Vertex3(shiftx3, shifty3, shiftlinez + ShiftZ)

        ' The last three segments are two parallel strokes behind the head, each offset 8 degrees
        ' from the shaft and half of PixSize / 1.9 long, plus a diagonal between them, which
        ' together form an N-shaped mark.
        tempdist1 = PixSizeInFtAtDist40 / 1.9
        shiftx2 = shiftx1 - Math.Cos(((BuildingOrientation + 90 + 8) Mod 360) * Pi / 180) * tempdist1
        shifty2 = shifty1 - Math.Sin(((BuildingOrientation + 90 + 8) Mod 360) * Pi / 180) * tempdist1

        GL.Vertex3(shiftx2, shifty2, shiftlinez + ShiftZ)

        shiftx3 = shiftx2 + Math.Cos(((BuildingOrientation + 90 + 180) Mod 360) * Pi / 180) * tempdist1 / 2
        shifty3 = shifty2 + Math.Sin(((BuildingOrientation + 90 + 180) Mod 360) * Pi / 180) * tempdist1 / 2
        GL.Vertex3(shiftx3, shifty3, shiftlinez + ShiftZ)

        shiftx2 = shiftx1 - Math.Cos(((BuildingOrientation + 90 - 8) Mod 360) * Pi / 180) * tempdist1
        shifty2 = shifty1 - Math.Sin(((BuildingOrientation + 90 - 8) Mod 360) * Pi / 180) * tempdist1
        GL.Vertex3(shiftx2, shifty2, shiftlinez + ShiftZ)

        shiftxback = shiftx2 + Math.Cos(((BuildingOrientation + 90 + 180) Mod 360) * Pi / 180) * tempdist1 / 2
        shiftyback = shifty2 + Math.Sin(((BuildingOrientation + 90 + 180) Mod 360) * Pi / 180) * tempdist1 / 2
        GL.Vertex3(shiftxback, shiftyback, shiftlinez + ShiftZ)

        GL.Vertex3(shiftx2, shifty2, shiftlinez + ShiftZ)
        GL.Vertex3(shiftx3, shifty3, shiftlinez + ShiftZ)

        '=====================================

        'END THE LINE DEFINITIONS
        GL.End()
        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub

    ''' <summary>
    ''' Returns before compiling while the plane is hidden, so the list keeps its old contents,
    ''' which REN_Render does not call then. The quad extends the bounding box by 60 on every side,
    ''' so x from -20 to 20 becomes -80 to 80, at height 0.01 plus ShiftZ.
    ''' </summary>
    Private Sub CreateRenderingListForGroundPlane()

        Dim minX As Single
        Dim minY As Single
        Dim minZ As Single
        Dim maxX As Single
        Dim maxY As Single
        Dim maxZ As Single
        Dim fin(3) As Vertex
        Dim FlatRoof As Boolean

        If Not _showGroundPlane Then Exit Sub

        Dim count As Integer

        ' FlatRoof stays True unless some FloorForTooltips surface at level 1 has a SpaceAbove
        ' outside 15 to 18; when it stays True and surfaces exist, the list is compiled empty.
        FlatRoof = True
        For count = 0 To rNumSurfaces - 1
            If rSurfaces(count).SurfaceType = Surface.SurfaceTypeEnum.FloorForTooltips AndAlso (rSurfaces(count).SurfaceLevel = 1) AndAlso _
                rSurfaces(count).SpaceAbove <> 15 AndAlso rSurfaces(count).SpaceAbove <> 16 AndAlso rSurfaces(count).SpaceAbove <> 17 AndAlso _
                rSurfaces(count).SpaceAbove <> 18 Then

                FlatRoof = False
            End If
        Next count

        'SHIFT VERTICES
        REN_GetBoundingCoordinates(rNumSurfaces, rSurfaces, minX, maxX, minY, maxY, minZ, maxZ)

        For count = 0 To 3
            fin(count).z = 0.01
        Next

        'see W&B Pg116
        'FIN IS THE ARRAY OF VERTICIES.  WE ALWAYS USE AT LEAST 40 FT
        'OF FLAT EXPOSED GROUND IN FRONT OF WALLS.
        'HOWEVER, WE MAY MAKE THE FRONTAGE GREATER IF THERE ARE BUILDINGS
        'DISCONNECTED FROM LIVING SPACE (BSMT, ETC) WHICH REACH TO EDGE
        'OF SURSTRUCTURE

        fin(0).x = minX - 60
        fin(0).y = minY - 60

        fin(1).x = maxX + 60
        fin(1).y = minY - 60

        fin(2).x = maxX + 60
        fin(2).y = maxY + 60

        fin(3).x = minX - 60
        fin(3).y = maxY + 60

        'START THE NEW RENDERING LIST
        GL.NewList(GroundPlane, ListMode.Compile)
        'START THE QUAD DEFINITIONS
        GL.Begin(PrimitiveType.Quads)
        GL.Normal3(0.0, 0.0, 1.0)

        GL.Color3(0.6, 0.7, 0.6) 'EARTH

        ' A model with no surfaces still gets the quad, built around the all-zero box, so it spans
        ' -60 to 60 in x and y.
        If Not FlatRoof OrElse rNumSurfaces = 0 Then
            GL.Vertex3(fin(0).x, fin(0).y, fin(0).z + ShiftZ) 'LeftTopFront
            GL.Vertex3(fin(1).x, fin(1).y, fin(1).z + ShiftZ)
            GL.Vertex3(fin(2).x, fin(2).y, fin(2).z + ShiftZ)
            GL.Vertex3(fin(3).x, fin(3).y, fin(3).z + ShiftZ)

        End If
        'END THE QUAD DEFINITIONS
        GL.End()
        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub


    ''' <summary>
    ''' Compiles either the main wall list or the pier-beam list from the same pass. It covers
    ''' walls, simulated floors and ceilings, and their neighbor forms while neighbors are shown.
    ''' Each surface gets a single normal, fixed by wall azimuth or set to +z for floors and
    ''' ceilings, and a color chosen by the first matching rule. Only level-1 walls whose
    ''' SpaceInterior is 5 count as pier-beam and go into BuildingPierBeam; every other drawn
    ''' surface goes into BuildingTRI.
    ''' </summary>
    Private Sub CreateRenderingListForWallsFloors(ByVal openglList As Short)

        Dim i As Short
        Dim j As Short
        Dim NX As Double
        Dim NY As Double
        Dim NZ As Double
        Dim IsPierBeamSurf As Boolean = False
        Dim PB_Int_lower As Short = 1
        Dim PB_Int_upper As Short = 2

        'START THE NEW RENDERING LIST
        GL.NewList(openglList, ListMode.Compile)
        'START THE TRIANGLE DEFINITIONS
        GL.Begin(PrimitiveType.Triangles)

        'Rendering walls, floors and ceilings
        For i = 0 To rNumSurfaces - 1

            IsPierBeamSurf = False

            If rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Or _
                (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim) _
                 Or (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Ceiling) _
                 Or (Not _hideNeighbors AndAlso (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborWall Or rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborFloorSim Or rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborCeiling)) Then
                ' Skips surfaces that triangulation marked with a single vertex slot.
                If UBound(rSurfaces(i).rTriangles(0).Vertices) > 0 Then
                    NX = 0
                    NY = 0
                    NZ = 0
                    If (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall) OrElse (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborWall) Then
                        'Set the correct normal vectors
                        Select Case rSurfaces(i).SurfaceAzimuth
                            'Overriding wall coordinates
                            Case Surface.WallAz.AzFront : NY = -1
                            ' These normals match the outward offsets in
                            ' GetOffsetValuesForSubSurfaces, for example -y for front walls.
                            Case Surface.WallAz.AzBack : NY = 1
                            Case Surface.WallAz.AzRight : NX = 1
                            Case Surface.WallAz.AzLeft : NX = -1
                        End Select
                    ElseIf (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim) OrElse (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborFloorSim) Then
                        NZ = 1
                    ElseIf (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Ceiling) OrElse (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborCeiling) Then
                        NZ = 1
                    End If

                    ' Split colors override every other rule; the space checks 15, 16, 17 and 18
                    ' then run in that order, so a surface matching more than one takes the first.
                    If _showSurfaceSplit = True Then
                        GL.Color3(SurfaceColors(i, 1), SurfaceColors(i, 2), SurfaceColors(i, 3))
                    ElseIf (rSurfaces(i).SpaceExterior = 15) OrElse (rSurfaces(i).SpaceAbove = 15) OrElse (rSurfaces(i).SpaceBelow = 15) Then
                        GL.Color3(0.0, 0.0, 0.0) 'BLACK
                    ElseIf (rSurfaces(i).SpaceExterior = 16) OrElse (rSurfaces(i).SpaceAbove = 16) OrElse (rSurfaces(i).SpaceBelow = 16) Then
                        GL.Color3(0.16, 0.16, 0.16) 'VERY DARK GREY
                    ElseIf (rSurfaces(i).SpaceExterior = 17) OrElse (rSurfaces(i).SpaceAbove = 17) OrElse (rSurfaces(i).SpaceBelow = 17) Then
                        GL.Color3(0.32, 0.32, 0.32) 'DARK GREY
                    ElseIf (rSurfaces(i).SpaceExterior = 18) OrElse (rSurfaces(i).SpaceAbove = 18) OrElse (rSurfaces(i).SpaceBelow = 18) Then
                        GL.Color3(0.5, 0.5, 0.5) ' GREY
                        ' Shows building interior neighbors from the selected ambient
                    ElseIf rSurfaces(i).IsNeighborSurface Then
                        GL.Color3(0.5, 0.5, 0.5) ' GREY
                    ElseIf rSurfaces(i).SurfaceLevel = PB_Int_lower OrElse (rSurfaces(i).SurfaceLevel = PB_Int_upper AndAlso (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Ceiling OrElse rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim)) Then
                        If (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall) AndAlso (rSurfaces(i).SpaceInterior = 5) Then
                            ' Alpha 0.4 only has an effect in REN_Render's blended pass, where the
                            ' pier-beam list is called.
                            GL.Color4(0.4, 0.6, 0.4, 0.4) 'LIGHT BROWN TRANSLUCENT
                            IsPierBeamSurf = True
                        Else
                            GL.Color3(0.3, 0.3, 0.3) ' VERY DARK GREY
                        End If
                    ElseIf (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim) AndAlso (rSurfaces(i).IsShade) Then 'is shade
                        If rSurfaces(i).IsFlatRoof AndAlso Not _showRoof Then
                            ' Flat-roof shades are dropped from both lists while the roof is
                            ' hidden, so they reappear only after the lists are rebuilt with
                            ' _showRoof on.
                            Continue For ' Don't show flat roof if _showRoof is false 
                        Else
                            GL.Color3(0.42, 0.3, 0.26) 'DARK BROWISH
                        End If
                    Else 'Main walls
                        GL.Color3(0.74, 0.64, 0.37) 'ORANGEISH LIGHT BROWN
                    End If
                    ' A color is set for every qualifying surface, but its triangles are only
                    ' emitted into the list that matches its pier-beam status.
                    If (IsPierBeamSurf AndAlso (openglList = BuildingPierBeam)) OrElse (Not IsPierBeamSurf AndAlso (openglList = BuildingTRI)) Then
                        For j = 0 To UBound(rSurfaces(i).rTriangles)
                            GL.Normal3(NX, NY, NZ)
                            With rSurfaces(i).rTriangles(j)
                                GL.Vertex3(.Vertices(0).x, .Vertices(0).y, .Vertices(0).z + ShiftZ)
                                GL.Vertex3(.Vertices(1).x, .Vertices(1).y, .Vertices(1).z + ShiftZ)
                                GL.Vertex3(.Vertices(2).x, .Vertices(2).y, .Vertices(2).z + ShiftZ)
                            End With
                        Next
                    End If
                End If
            End If
        Next

        'END THE TRIANGLE DEFINITIONS
        GL.End()

        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub

    ''' <summary>
    ''' Compiles translucent quads for the windows of walls flagged WallHasWindow, converted to
    ''' global coordinates by REN_GetGlobalCoordsForSubsurface. Each quad takes the wall's normal
    ''' from its first three vertices and is pushed 0.05 units off the wall when that wall was
    ''' flagged by tessellation. Index 0 of the converted array is skipped, matching how that
    ''' function fills it.
    ''' </summary>
    Private Sub CreateRenderingListForWindows()

        Dim i As Short
        Dim j As Short
        Dim nx As Double
        Dim ny As Double
        Dim nz As Double
        Dim SubPoly() As PolygonType
        Dim OffsetForWindowsOffWallY As Single
        Dim OffsetForWindowsOffWallX As Single


        'START THE NEW RENDERING LIST
        GL.NewList(BuildingGlass, ListMode.Compile)
        'START THE QUAD DEFINITIONS
        GL.Begin(PrimitiveType.Quads)

        'Window surfaces, not including roof glass
        For i = 0 To rNumSurfaces - 1

            If rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso rSurfaces(i).WallHasWindow Then

                'This subpoly is in global coordinates
                SubPoly = REN_GetGlobalCoordsForSubsurface _
                (rSurfaces(i).Vertices, rSurfaces(i).Windows, _
                rSurfaces(i).SurfaceAzimuth, rSurfaces(i).SurfaceTilt)

                ' Visual Basic names are not case sensitive, so NY and NX are the locals ny and
                ' nx; the swapped order here and in GL.Normal3 cancels out, so GL.Normal3 gets the
                ' components in the order the routine returns them.
                MathRoutines.MATH_GetPolygonNormalVector(rSurfaces(i).Vertices(0), _
                rSurfaces(i).Vertices(1), rSurfaces(i).Vertices(2), NY, NX, NZ)

                For j = 1 To UBound(SubPoly)
                    GL.Normal3(NY, NX, NZ)
                    ' Alpha 0.7 takes effect because this list is called in the blended pass.
                    GL.Color4(0.45, 0.62, 0.67, 0.7)
                    If WindowIsOffWall(i) = True Then
                        GetOffsetValuesForSubSurfaces(rSurfaces(i).SurfaceAzimuth, OffsetForWindowsOffWallX, OffsetForWindowsOffWallY)
                    Else
                        OffsetForWindowsOffWallX = 0
                        OffsetForWindowsOffWallY = 0
                    End If

                    With SubPoly(j)
                        GL.Vertex3(.Vertices(0).x + OffsetForWindowsOffWallX, .Vertices(0).y + OffsetForWindowsOffWallY, .Vertices(0).z + ShiftZ)
                        GL.Vertex3(.Vertices(1).x + OffsetForWindowsOffWallX, .Vertices(1).y + OffsetForWindowsOffWallY, .Vertices(1).z + ShiftZ)
                        GL.Vertex3(.Vertices(2).x + OffsetForWindowsOffWallX, .Vertices(2).y + OffsetForWindowsOffWallY, .Vertices(2).z + ShiftZ)
                        GL.Vertex3(.Vertices(3).x + OffsetForWindowsOffWallX, .Vertices(3).y + OffsetForWindowsOffWallY, .Vertices(3).z + ShiftZ)
                    End With

                Next j

            End If

        Next i

        'END THE QUAD DEFINITIONS
        GL.End()

        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub

    ''' <summary>
    ''' Moves a subsurface 0.05 units along the outward normal of its wall's azimuth; an azimuth not
    ''' listed gives no offset.
    ''' </summary>
    Private Sub GetOffsetValuesForSubSurfaces(ByRef SubAz As Surface.WallAz, ByRef RetOffsetX As Single, ByRef RetOffsetY As Single)

        RetOffsetX = 0
        RetOffsetY = 0
        Select Case SubAz
            Case Surface.WallAz.AzFront : RetOffsetY = -0.05
            Case Surface.WallAz.AzBack : RetOffsetY = 0.05
            Case Surface.WallAz.AzLeft : RetOffsetX = -0.05
            Case Surface.WallAz.AzRight : RetOffsetX = 0.05
        End Select

    End Sub

    ''' <summary>
    ''' Builds the door list the same way as the window list, from the Doors array, but with an
    ''' opaque dark grey, so it is called in REN_Render's opaque pass.
    ''' </summary>
    Private Sub CreateRenderingListForDoors()

        Dim i As Short
        Dim j As Short
        Dim nx As Double
        Dim ny As Double
        Dim nz As Double
        Dim SubPoly() As PolygonType
        Dim OffsetForWindowsOffWallY As Single
        Dim OffsetForWindowsOffWallX As Single


        GL.NewList(BuildingDoors, ListMode.Compile)
        'START THE QUAD DEFINITIONS
        GL.Begin(PrimitiveType.Quads)

        'Door surfaces
        For i = 0 To rNumSurfaces - 1

            If rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Wall AndAlso rSurfaces(i).WallHasDoor Then

                'This subpoly is in global coordinates
                SubPoly = REN_GetGlobalCoordsForSubsurface _
                (rSurfaces(i).Vertices, rSurfaces(i).Doors, _
                rSurfaces(i).SurfaceAzimuth, rSurfaces(i).SurfaceTilt)

                MathRoutines.MATH_GetPolygonNormalVector(rSurfaces(i).Vertices(0), _
                rSurfaces(i).Vertices(1), rSurfaces(i).Vertices(2), NY, NX, NZ)

                ' Index 0 of the converted door array is a placeholder, so quads start at 1.
                For j = 1 To UBound(SubPoly)
                    GL.Normal3(NY, NX, NZ)
                    GL.Color3(0.3, 0.3, 0.3) 'DARK GREY
                    If WindowIsOffWall(i) = True Then
                        GetOffsetValuesForSubSurfaces(rSurfaces(i).SurfaceAzimuth, OffsetForWindowsOffWallX, OffsetForWindowsOffWallY)
                    Else
                        OffsetForWindowsOffWallX = 0
                        OffsetForWindowsOffWallY = 0
                    End If

                    With SubPoly(j)
                        GL.Vertex3(.Vertices(0).x + OffsetForWindowsOffWallX, .Vertices(0).y + OffsetForWindowsOffWallY, .Vertices(0).z + ShiftZ)
                        GL.Vertex3(.Vertices(1).x + OffsetForWindowsOffWallX, .Vertices(1).y + OffsetForWindowsOffWallY, .Vertices(1).z + ShiftZ)
                        GL.Vertex3(.Vertices(2).x + OffsetForWindowsOffWallX, .Vertices(2).y + OffsetForWindowsOffWallY, .Vertices(2).z + ShiftZ)
                        GL.Vertex3(.Vertices(3).x + OffsetForWindowsOffWallX, .Vertices(3).y + OffsetForWindowsOffWallY, .Vertices(3).z + ShiftZ)
                    End With

                Next j

            End If

        Next i

        'END THE QUAD DEFINITIONS
        GL.End()

        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub

    ''' <summary>
    ''' Compiles roof surfaces while _showRoof is on, plus neighbor roofs while neighbors are shown.
    ''' Each surface is drawn with one normal and one color, so its triangles share a single shade.
    ''' </summary>
    Private Sub CreateRenderingListForRoof()

        Dim i As Short
        Dim j As Short
        Dim nx As Double
        Dim ny As Double
        Dim nz As Double

        'START THE NEW RENDERING LIST
        GL.NewList(BuildingTRIroof, ListMode.Compile)
        'START THE TRIANGLE DEFINITIONS
        GL.Begin(PrimitiveType.Triangles)

        'Roof
        For i = 0 To rNumSurfaces - 1

            If (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Roof AndAlso _showRoof) OrElse (Not _hideNeighbors AndAlso rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborRoof) Then

                If UBound(rSurfaces(i).rTriangles(0).Vertices) > 0 Then

                    'Get good normal vector (not vertical)
                    For j = 0 To UBound(rSurfaces(i).rTriangles)
                        MathRoutines.MATH_GetPolygonNormalVector _
                        (rSurfaces(i).rTriangles(j).Vertices(0), rSurfaces(i).rTriangles(j).Vertices(1), _
                        rSurfaces(i).rTriangles(j).Vertices(2), nx, ny, nz)
                        If nx <> 0 OrElse ny <> 0 OrElse nz <> 0 Then
                            Exit For
                        End If
                    Next j

                    If _showSurfaceSplit = True Then
                        GL.Color3(SurfaceColors(i, 1), SurfaceColors(i, 2), SurfaceColors(i, 3))
                        ' Distinguishes shading neighbor surfaces
                    ElseIf rSurfaces(i).IsNeighborSurface Then
                        GL.Color3(0.5, 0.5, 0.5)
                    Else
                        GL.Color3(0.56, 0.33, 0.33) 'RED-BROWN
                    End If

                    For j = 0 To UBound(rSurfaces(i).rTriangles)
                        GL.Normal3(nx, ny, nz)
                        With rSurfaces(i).rTriangles(j)
                            GL.Vertex3(.Vertices(0).x, .Vertices(0).y, .Vertices(0).z + ShiftZ)
                            GL.Vertex3(.Vertices(1).x, .Vertices(1).y, .Vertices(1).z + ShiftZ)
                            GL.Vertex3(.Vertices(2).x, .Vertices(2).y, .Vertices(2).z + ShiftZ)
                        End With
                    Next

                End If

            End If

        Next

        'END THE TRIANGLE DEFINITIONS
        GL.End()

        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub

    ''' <summary>
    ''' Same as the roof list but for eaves, and the normal always comes from the first triangle,
    ''' with no search for a nonzero one.
    ''' </summary>
    Private Sub CreateRenderingListForEaves()

        Dim i As Short
        Dim j As Short
        Dim nx As Double
        Dim ny As Double
        Dim nz As Double

        'START THE NEW RENDERING LIST
        GL.NewList(BuildingEaves, ListMode.Compile)
        'START THE TRIANGLE DEFINITIONS
        GL.Begin(PrimitiveType.Triangles)

        'Rendering eaves
        For i = 0 To rNumSurfaces - 1

            If (rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Eave AndAlso _showRoof) OrElse (Not _hideNeighbors AndAlso rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborEave) Then

                If UBound(rSurfaces(i).rTriangles(0).Vertices) > 0 Then

                    'Get normal vector
                    MathRoutines.MATH_GetPolygonNormalVector _
                    (rSurfaces(i).rTriangles(0).Vertices(0), _
                    rSurfaces(i).rTriangles(0).Vertices(1), _
                    rSurfaces(i).rTriangles(0).Vertices(2), nx, ny, nz)

                    If _showSurfaceSplit = True Then
                        GL.Color3(SurfaceColors(i, 1), SurfaceColors(i, 2), SurfaceColors(i, 3))
                    ElseIf rSurfaces(i).IsNeighborSurface Then
                        GL.Color3(0.5, 0.5, 0.5)
                    Else
                        GL.Color3(0.56, 0.33, 0.33) 'RED-BROWN
                    End If

                    For j = 0 To UBound(rSurfaces(i).rTriangles)
                        GL.Normal3(nx, ny, nz)
                        With rSurfaces(i).rTriangles(j)
                            GL.Vertex3(.Vertices(0).x, .Vertices(0).y, .Vertices(0).z + ShiftZ)
                            GL.Vertex3(.Vertices(1).x, .Vertices(1).y, .Vertices(1).z + ShiftZ)
                            GL.Vertex3(.Vertices(2).x, .Vertices(2).y, .Vertices(2).z + ShiftZ)
                        End With
                    Next

                End If

            End If

        Next

        'END THE TRIANGLE DEFINITIONS
        GL.End()

        'END THE NEW RENDERING LIST
        GL.EndList()

    End Sub

    ''' <summary>
    ''' Soffits are included whatever _showRoof and _hideNeighbors are set to, and always in the
    ''' same light brown as the main walls.
    ''' </summary>
    Private Sub CreateRenderingListForSoffits()

        Dim i As Short
        Dim j As Short
        Dim nx As Double
        Dim ny As Double
        Dim nz As Double

        'START THE NEW RENDERING LIST
        GL.NewList(BuildingSoffits, ListMode.Compile)
        'START THE TRIANGLE DEFINITIONS
        GL.Begin(PrimitiveType.Triangles)

        'Rendering soffits
        For i = 0 To rNumSurfaces - 1

            If rSurfaces(i).SurfaceType = Surface.SurfaceTypeEnum.Soffit Then

                If UBound(rSurfaces(i).rTriangles(0).Vertices) > 0 Then

                    GL.Color3(0.74, 0.64, 0.37) 'ORANGEISH LIGHT BROWN

                    'Get normal vector
                    MathRoutines.MATH_GetPolygonNormalVector _
                    (rSurfaces(i).rTriangles(0).Vertices(0), _
                    rSurfaces(i).rTriangles(0).Vertices(1), _
                    rSurfaces(i).rTriangles(0).Vertices(2), nx, ny, nz)

                    For j = 0 To UBound(rSurfaces(i).rTriangles)
                        GL.Normal3(nx, ny, nz)
                        With rSurfaces(i).rTriangles(j)
                            GL.Vertex3(.Vertices(0).x, .Vertices(0).y, .Vertices(0).z + ShiftZ)
                            GL.Vertex3(.Vertices(1).x, .Vertices(1).y, .Vertices(1).z + ShiftZ)
                            GL.Vertex3(.Vertices(2).x, .Vertices(2).y, .Vertices(2).z + ShiftZ)
                        End With
                    Next

                End If

            End If

        Next

        'END THE TRIANGLE DEFINITIONS
        GL.End()

        'END THE NEW RENDERING LIST
        GL.EndList()


    End Sub

    ''' <summary>
    ''' Sets the viewport to the control's size and loads a 20 degree perspective with near plane 1
    ''' and far plane 10000, then returns to the modelview matrix so REN_Render's LoadIdentity
    ''' resets the camera and not the projection.
    ''' </summary>
    Public Sub REN_Resize()

        Dim Asp As Double
        Dim w As Integer
        Dim h As Integer
        Dim NewProj As Matrix4d

        w = _renControl.Width
        h = _renControl.Height

        ' Guards the aspect division against a minimized or collapsed control.
        If h = 0 Then h = 1

        Asp = w / h

        GL.Viewport(0, 0, w, h)
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        NewProj = Matrix4d.Perspective(20 / 180.0 * 3.1415, Asp, 1, 10000)
        GL.LoadMatrix(NewProj)
        GL.MatrixMode(MatrixMode.Modelview)
        GL.LoadIdentity()

        REN_Render()

    End Sub

    ''' <summary>
    ''' Re-centers and recomputes zoomRadius first, then stops the eye from coming closer than 1.5
    ''' times the model range. With range 40 and zoomRadius 160 the minimum is 60: a press from
    ''' factor 1 gives 1.2, and a press that would pass 60 sets the factor to 160 / 60, about 2.67,
    ''' so the eye lands at exactly 60.
    ''' </summary>
    Public Sub REN_ZoomIn()

        Dim maxrange As Single
        Dim minzoomradius As Single

        If rNumSurfaces <> 0 Then

            PositionObjectAndDetermineZoomRadius(maxrange)
            minzoomradius = maxrange * 1.5

            If zoomRadius / (zoomFactor * ZoomIncrement) >= minzoomradius Then
                zoomFactor = zoomFactor * ZoomIncrement
            Else
                zoomFactor = zoomRadius / minzoomradius
            End If

            ' The arrow's size depends on zoomFactor, so its list is rebuilt with each zoom.
            CreateRenderingListForNorthLine()
            REN_Render()

        End If

    End Sub
    ''' <summary>
    ''' The mirror of REN_ZoomIn, with the eye kept within 10 times the model range: range 40 and
    ''' zoomRadius 160 allow a factor down to 0.4, an eye distance of 400.
    ''' </summary>
    Public Sub REN_ZoomOut()

        Dim maxrange As Single
        Dim maxzoomradius As Single

        If rNumSurfaces <> 0 Then

            PositionObjectAndDetermineZoomRadius(maxrange)
            maxzoomradius = maxrange * 10

            If zoomRadius / (zoomFactor / ZoomIncrement) <= maxzoomradius Then
                zoomFactor = zoomFactor / ZoomIncrement
            Else
                zoomFactor = zoomRadius / maxzoomradius
            End If

            CreateRenderingListForNorthLine()
            REN_Render()

        End If

    End Sub

    ''' <summary>
    ''' One-time GL state: background color, smooth shading, depth test with Less, stencil test and
    ''' the perspective hint. It seeds the Visual Basic random generator and then sizes the viewport
    ''' through REN_Resize, which also renders.
    ''' </summary>
    Public Sub REN_DrawInit()

        GL.ClearColor(0.82, 0.82, 0.73, 0.0)
        GL.ShadeModel(ShadingModel.Smooth)

        'DEPTH BUFFER
        GL.ClearDepth(1.0)
        GL.Enable(EnableCap.DepthTest)
        GL.DepthFunc(DepthFunction.Less)

        'PERSPECTIVE CORRECTION
        GL.Enable(EnableCap.StencilTest)
        GL.Hint(HintTarget.PerspectiveCorrectionHint, HintMode.Nicest)
        Randomize()
        REN_Resize()

    End Sub

    ''' <summary>
    ''' Returns to a 45 degree spin and 45 degree elevation at zoom factor 1, and rebuilds the arrow
    ''' list, whose size follows zoomFactor.
    ''' </summary>
    Public Sub REN_ResetRotation()

        RotateAngleZ = 45
        RotateAngleVertical = 45
        zoomFactor = 1
        CreateRenderingListForNorthLine()
        REN_Render()

    End Sub

    ''' <summary>
    ''' Starts a drag only for the left or middle button and records the pointer and angles as the
    ''' base for REN_MouseMove.
    ''' </summary>
    Public Sub REN_MouseDown(ByRef Button As MouseButtons, ByRef X As Integer, ByRef y As Integer)

        If Button = MouseButtons.Left OrElse Button = MouseButtons.Middle Then
            Rotate = True
            Me.MouseOrigX = X
            Me.MouseOrigY = y
            Me.OrigRotateAngleZ = RotateAngleZ
            Me.OrigRotateAngleVertical = RotateAngleVertical

        End If

    End Sub

    ''' <summary>
    ''' Dragging across the full client width adds 360 degrees of spin in the opposite direction,
    ''' and across the full height adds 180 degrees of elevation. With width 800, a 200-pixel drag
    ''' to the right gives -90, stored as 270, so a start at 45 becomes 315. Elevation is limited to
    ''' -30 to 90 degrees.
    ''' </summary>
    Public Sub REN_MouseMove(ByRef X As Integer, ByRef y As Integer)

        Dim AngleZAdj As Single
        Dim AngleVerticalAdj As Single

        If Rotate Then

            AngleZAdj = CSng(-1 * (X - Me.MouseOrigX) / _renControl.ClientRectangle.Width * 360)
            ' Adding 360 keeps the sum non-negative, so Mod 360 returns a value from 0 to under
            ' 360 when the starting angle is in that range.
            If AngleZAdj < 0 Then AngleZAdj += 360
            Me.RotateAngleZ = Me.OrigRotateAngleZ + AngleZAdj
            Me.RotateAngleZ = Me.RotateAngleZ Mod 360

            AngleVerticalAdj = CSng((y - Me.MouseOrigY) / _renControl.ClientRectangle.Height * 180)
            Me.RotateAngleVertical = Me.OrigRotateAngleVertical + AngleVerticalAdj

            'Stop the spin about the y and declare defeat
            If Me.RotateAngleVertical > 90 Then
                Me.RotateAngleVertical = 90
                Me.MouseOrigY += (y - Me.MouseLastY)
            End If
            If Me.RotateAngleVertical < -30 Then
                Me.RotateAngleVertical = -30
                Me.MouseOrigY += (y - Me.MouseLastY)
            End If

            Me.MouseLastY = y
            REN_Render()

        End If

    End Sub

    ''' <summary>
    ''' Only the buttons that can start a drag end it.
    ''' </summary>
    Public Sub REN_MouseUp(ByRef Button As MouseButtons)

        If Button = MouseButtons.Left OrElse Button = MouseButtons.Middle Then
            Rotate = False
        End If

    End Sub

    ''' <summary>
    ''' Converts window or door quads from wall-local coordinates to global ones. Local x runs along
    ''' the wall from its first vertex, in the direction given by REN_SubsurfaceGetMultiplier, and
    ''' local y runs up the wall, split into a z part by the tilt sine and a horizontal part by the
    ''' tilt cosine. Only vertices 0 to 3 of each subsurface are read. Index 0 of the input is
    ''' skipped, and the output has the same bounds with element 0 left empty.
    ''' </summary>
    Public Shared Function REN_GetGlobalCoordsForSubsurface(ByRef SurfaceVertices() As Vertex, ByRef SubSurfaces() As PolygonType, _
    ByRef SurfaceAzimuth As Surface.WallAz, ByRef SurfaceTilt As Single) As PolygonType()

        'Returns a fully detailed window or door (SubSurfaces) in global coordinates
        'This is done by translating the window or door on a given relative wall (SurfaceVertices)
        'to it's correct locaiton relative to the global origin.

        Const Pi As Double = 3.14159265358979
        Dim MultX As Integer
        Dim MultY As Integer
        Dim MultT As Short
        Dim i As Short
        Dim j As Short
        Dim NewPoly() As PolygonType = Nothing

        ' A one-slot input has no real subsurfaces, so the result is a single empty polygon that
        ' callers' loops from 1 never reach.
        If UBound(SubSurfaces) = 0 Then
            ReDim NewPoly(0)
            ReDim REN_GetGlobalCoordsForSubsurface(UBound(NewPoly))
            Array.Copy(NewPoly, REN_GetGlobalCoordsForSubsurface, NewPoly.Length)
        Else

            Dim SurfaceTilt_cos As Single, SurfaceTilt_sin As Single

            ' Exactly 90 degrees uses cos 0 and sin 1 so a vertical wall gets no floating-point
            ' horizontal drift.
            If SurfaceTilt = 90 Then
                SurfaceTilt_cos = 0
                SurfaceTilt_sin = 1
            Else
                SurfaceTilt_cos = Math.Cos(SurfaceTilt * Pi / 180)
                SurfaceTilt_sin = Math.Sin(SurfaceTilt * Pi / 180)
            End If

            'Initialize multipliers X and Y
            REN_SubsurfaceGetMultiplier(SurfaceAzimuth, MultX, MultY)
            REN_SubsurfaceGetTiltMultiplier(SurfaceAzimuth, MultT)

            For j = 1 To UBound(SubSurfaces)

                ' Growing by one with each j leaves element 0 as an empty polygon.
                ReDim Preserve NewPoly(j)
                ReDim Preserve NewPoly(j).Vertices(3)

                ' For a front wall starting at (0, 0, 0) with tilt 90 and a local point (3, 2), x
                ' is 3, y stays 0 because the cosine is 0, and z is 2.
                For i = 0 To 3

                    'DONT TOUCH (Fortran code, I don't know what the code does, just that it works.
                    NewPoly(j).Vertices(i).x = SurfaceVertices(0).x + MultX * SubSurfaces(j).Vertices(i).x
                    NewPoly(j).Vertices(i).y = SurfaceVertices(0).y + MultY * SubSurfaces(j).Vertices(i).x

                    If MultX = 0 Then
                        NewPoly(j).Vertices(i).x += MultT * SurfaceTilt_cos * SubSurfaces(j).Vertices(i).y
                    ElseIf MultY = 0 Then
                        NewPoly(j).Vertices(i).y += MultT * SurfaceTilt_cos * SubSurfaces(j).Vertices(i).y
                    End If
                    NewPoly(j).Vertices(i).z = SurfaceVertices(0).z + SurfaceTilt_sin * SubSurfaces(j).Vertices(i).y
                Next i
            Next j

            ' The result is a fresh array of the same length as NewPoly; Array.Copy copies the
            ' elements into it.
            ReDim REN_GetGlobalCoordsForSubsurface(UBound(NewPoly))
            Array.Copy(NewPoly, REN_GetGlobalCoordsForSubsurface, NewPoly.Length)

        End If

    End Function

    ''' <summary>
    ''' Sets a level view along one axis: index 0 puts the eye on the -y side, since the eye
    ''' direction is (-cos 90, -sin 90, 0). Any other index keeps the current spin but still levels
    ''' the view.
    ''' </summary>
    Public Sub REN_SetElevationView(ByRef Index As Short)

        RotateAngleVertical = 0
        Select Case Index
            Case 0 : RotateAngleZ = 90 'Front elevation
            Case 1 : RotateAngleZ = 180 'Right elevation
            Case 2 : RotateAngleZ = 270 'Rear elevation
            Case 3 : RotateAngleZ = 0 'Left elevation
        End Select

        ' Puts input focus on the drawing control before redrawing.
        _renControl.Focus()

        REN_Render()

    End Sub

    ''' <summary>
    ''' Copies the three coordinates field by field from the RoofPoint into a new Vertex.
    ''' </summary>
    Public Shared Function RoofPointToVertex(ByVal rp As RoofPoint) As Vertex

        ' RoofPoint is a generalization for several tab classes
        RoofPointToVertex.x = rp.X
        RoofPointToVertex.y = rp.Y
        RoofPointToVertex.z = rp.Z

    End Function

    ''' <summary>
    ''' The reverse conversion, building a new RoofPoint from the vertex's x, y and z.
    ''' </summary>
    Public Shared Function VertexToRoofPoint(ByVal v As Vertex) As RoofPoint

        ' RoofPoint is a generalization for several tab classes
        Dim RoofPointTmp As New RoofPoint

        RoofPointTmp.X = v.x
        RoofPointTmp.Y = v.y
        RoofPointTmp.Z = v.z

        Return RoofPointTmp

    End Function

#End Region

#Region " DrawingRendering Methods 2.0 "

    ''' <summary>
    ''' Exposes the control that the viewport and mouse scaling depend on.
    ''' </summary>
    Public ReadOnly Property RenControl() As GLControl
        Get
            Return _renControl
        End Get
    End Property

#End Region

End Class
