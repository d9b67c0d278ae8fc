' Describes the kinds of building space, with their drawing flags and per-story arrays, and
' gathers geometry helpers built on RoofPoint and Tessellation data. TESS_TriangulateSurface takes
' a surface outline plus window and door polygons. It brings them into one frame as holes,
' triangulates through a single shared Tessellation object, and maps each triangle corner back to
' the original global points by matching positions. When the openings overlap, or lie outside the
' outline's x range, it triangulates the bare outline instead and reports this through
' WindowOffWall. EdgeType and Polygon carry RoofPoint data, and GeneratorFactory with
' EdgeGeneratorCOM supply a fresh IEdgeGenerator for each roof-edge request.
Imports System.Math
Imports MELTEBEX.BEopt.BEoptCommon
Imports OpenTK.Graphics.OpenGL
Imports System.Drawing

Public Class Space

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Both arrays get NumStories + 1 entries because New Boolean(n) {} spans indices 0 through n.
    ''' With NumStories = 3, each holds four flags, all False.
    ''' </summary>
    Public Sub New(ByVal NumStories As Short)
        Me.EnabledOnLevel = New Boolean(NumStories) {}
        Me.IsDefaultSpace = New Boolean(NumStories) {}
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' MemberwiseClone shares array fields, so EnabledOnLevel and IsDefaultSpace are re-created
    ''' below. The copy and the original therefore share neither array, and a change through one
    ''' does not show in the other.
    ''' </summary>
    Public Function DeepCopy(ByVal IsTempObject As Boolean) As Space
        Dim copy As Space = Me.MemberwiseClone()
        ' With IsTempObject False, the copy keeps whatever IsTemporary value the original had,
        ' since MemberwiseClone already copied it.
        If IsTempObject Then copy.IsTemporary = True

        'Deep-copy arrays
        If EnabledOnLevel.Length > 0 Then
            copy.EnabledOnLevel = New Boolean(EnabledOnLevel.Length - 1) {}
            Array.Copy(EnabledOnLevel, copy.EnabledOnLevel, EnabledOnLevel.Length)
        Else
            ' An empty EnabledOnLevel comes back as a one-element array holding False, not as an
            ' empty array.
            copy.EnabledOnLevel = New Boolean(0) {}
        End If
        ' Clone is called on IsDefaultSpace directly, so this array must exist; the constructor
        ' always creates it.
        copy.IsDefaultSpace = CType(IsDefaultSpace.Clone(), Boolean())
        
        Return copy
    End Function

    Private _IsVisible As Boolean
    Public Property IsVisible As Boolean
        Get
            Return Me._IsVisible
        End Get
        Set(ByVal value As Boolean)
            Me._IsVisible = value
        End Set
    End Property
    Private _IsTemporary As Boolean
    ''' <summary>
    ''' DeepCopy sets this on the copy when a temporary object is requested.
    ''' </summary>
    Public Property IsTemporary As Boolean
        Get
            Return Me._IsTemporary
        End Get
        Set(ByVal value As Boolean)
            Me._IsTemporary = value
        End Set
    End Property

#End Region

#Region "Properties"
    Public Name As String
    Public SpaceType As SpaceTypeEnum
    Public SaveChar As Char
    Public XMLname As String
    Public TooltipText As String
    Public PassToXML As Boolean
    Public Color As System.Drawing.Color
    Public Display As Boolean          'Whether this space type should be displayed in the window (only for exterior/exterior default spaces)
    ''' <summary>
    ''' There is one flag per story level, indices 0 to NumStories as sized by the constructor, and
    ''' IsDefaultSpace below uses the same layout.
    ''' </summary>
    Public EnabledOnLevel() As Boolean    '"Allowed"
    Public IsDefaultSpace() As Boolean
    Public IsUnderRoof As Boolean
    Public IsFinished As Boolean
    Public IsBasement As Boolean      'For editing
    Public IsCrawlspace As Boolean    'For editing
    Public IsPierBeam As Boolean      'For editing
    Public IsMultiSpace As Boolean
    Public CanHaveWindows As Boolean
    Public CanHaveDoors As Boolean
    Public IsFloorOnly As Boolean  'Only the floor is drawn
    Public IgnoreDrawingBorderOnAboveLevel As Boolean
    Public IgnoreDrawingBorderOnBelowLevel As Boolean
    Public IsFoundationSpace As Boolean    'To allow multispaces to contain a foundation level sub-space
    Public IsNoEavesWhenDetachedFromRoof As Boolean
    Public IsShading As Boolean
    Public IsMFSpace As Boolean
    Public IsCathedralSpace As Boolean
#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Several names are aliases that share a value. FinHeatedBasement equals FinishedBasement (4),
    ''' Attic equals UnfinishedAttic (9), Ambient equals Outside (20), and None, NA and Undefined
    ''' all equal EraseSpace (0). A stored number therefore maps back to several names, and which
    ''' alias Enum.ToString picks for a shared value is not fixed. UncondAttic and UncondHeatedAttic
    ''' take the next free values, 23 and 24.
    ''' </summary>
    Public Enum SpaceTypeEnum As UInt16
        'general types
        EraseSpace = 0
        'foundation type space
        Slab = 1
        Crawlspace = 2
        UnfinishedBasement = 3
        FinishedBasement = 4
        PierBeam = 5
        'primary living space
        Living = 6
        Garage = 7
        'secondary living space
        OpentoBelow = 8
        UnfinishedAttic = 9
        FinishedAttic = 10
        VaultedCeiling = 11
        GarageRoof = 12
        PorchRoofOverhang = 13
        FlatRoofDeck = 14
        MFAdiabatic = 15
        MFBufferSpace = 16
        MFHeatedSpace = 17
        MFNonFreezingSpace = 18
        Ground = 19
        Outside = 20
        Roof = 21
        MultipleSpaces = 22
        FinHeatedBasement = FinishedBasement
        UnfinHeatedBasement = UnfinishedBasement
        FinHeatedAttic = FinishedAttic
        Attic = UnfinishedAttic
        UncondAttic = 23
        UncondHeatedAttic = 24
        PierBeamSpace = PierBeam
        GarageAttic = GarageRoof
        Ambient = Outside
        Neighbors = MFAdiabatic
        OtherHeatedSpace = MFHeatedSpace
        OtherBufferSpace = MFBufferSpace
        OtherNonFreezingSpace = MFNonFreezingSpace
        None = 0
        NA = 0
        Undefined = 0
    End Enum

#End Region

End Class

#Region "Tools"
''' <summary>
''' Wraps one Tessellation object. TESS_TriangulateSurface resets and reads that object's
''' PolygonIntersection flag on every call, so every user of Instance shares both the object and the
''' flag.
''' </summary>
Class ClsBEopt_DrawingTesselation

    Private ReadOnly _tesseller As Tessellation

#Region "Constructors/Destructors"

    Public Sub New()

        _tesseller = New Tessellation

    End Sub


    Private Shared _instance As ClsBEopt_DrawingTesselation = Nothing
    Private Shared ReadOnly padlock As New Object()

    ''' <summary>
    ''' The instance is created lazily inside SyncLock padlock, so concurrent first calls still
    ''' build only one object. The public constructor can still make separate instances, each with
    ''' its own Tessellation.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As ClsBEopt_DrawingTesselation
        Get
            SyncLock padlock
                If _instance Is Nothing Then
                    _instance = New ClsBEopt_DrawingTesselation()
                End If
                Return _instance
            End SyncLock
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Windows, Doors and the hole arrays built from them keep their polygons from index 1, because
    ''' every loop over them starts at 1, so index 0 is never read as an opening. WindowOffWall is
    ''' only ever set to True here and never cleared, so a caller that reuses the variable keeps an
    ''' earlier True.
    ''' </summary>
    Public Function TESS_TriangulateSurface(ByRef Vertices() As Tessellation.Vertex, ByRef Windows() As Tessellation.PolygonType, _
                                            ByRef Doors() As Tessellation.PolygonType, ByRef WallAzimuth As Surface.WallAz, _
                                            ByRef RoofTilt As Single, ByRef WindowOffWall As Boolean) As Tessellation.PolygonType()
        'Triangulates the polygon surface (with any holes) defined by "Vertices"
        'Windows and Doors must be passed in local(xy) coordinates and are translated to global(xyz) coordinates

        Dim ResultTris() As Tessellation.PolygonType
        ReDim ResultTris(0)
        Dim SurfaceTris() As Tessellation.PolygonType
        ReDim SurfaceTris(0)
        Dim ctr As Integer

        ' With fewer than three vertices there is nothing to fill, so a single placeholder element
        ' whose Vertices array has one default entry is returned.
        If UBound(Vertices) < 2 Then
            ReDim ResultTris(0).Vertices(0)
            GoTo SkipSubroutine
        End If

        Dim TessWindows() As Tessellation.PolygonType = DrawingRendering.REN_GetGlobalCoordsForSubsurface(Vertices, Windows, WallAzimuth, RoofTilt)
        Dim TessDoors() As Tessellation.PolygonType = DrawingRendering.REN_GetGlobalCoordsForSubsurface(Vertices, Doors, WallAzimuth, RoofTilt)

        ' The outline and every opening go through MATH_GetLocalCoordinates with the same
        ' reference point, Vertices(0). The x/y matching further down compares points in that
        ' shared frame.
        Dim PolyVertices() As Tessellation.Vertex = MathRoutines.MATH_GetLocalCoordinates(Vertices, Vertices(0))

        ' The counter rises by one per window or door, so after both loops it equals the number of
        ' holes and the highest used index of PolyVerticesHoles.
        Dim numvertslocal As Short = 0       'Holds the totals number of vertices for all polygons
        Dim PolyVerticesHoles() As Tessellation.PolygonType
        ReDim PolyVerticesHoles(0)
        ' Windows are appended before doors, and this order fixes the combined vertex numbering
        ' that GetTrianglesForSurface decodes later. For example, two windows and one door fill
        ' holes 1, 2 and 3.
        For ctr = 1 To UBound(TessWindows)
            Dim PolyVerticesHole() As Tessellation.Vertex = MathRoutines.MATH_GetLocalCoordinates(TessWindows(ctr).Vertices, Vertices(0))
            numvertslocal += 1
            ReDim Preserve PolyVerticesHoles(numvertslocal)
            ' ReDim Preserve sizes the new slot's Vertices to this opening's vertex count before
            ' Array.Copy fills it.
            ReDim Preserve PolyVerticesHoles(numvertslocal).Vertices(UBound(PolyVerticesHole))
            System.Array.Copy(PolyVerticesHole, PolyVerticesHoles(numvertslocal).Vertices, PolyVerticesHole.Length)
        Next
        For ctr = 1 To UBound(TessDoors)
            Dim PolyVerticesHole() As Tessellation.Vertex = MathRoutines.MATH_GetLocalCoordinates(TessDoors(ctr).Vertices, Vertices(0))
            numvertslocal += 1
            ReDim Preserve PolyVerticesHoles(numvertslocal)
            ReDim Preserve PolyVerticesHoles(numvertslocal).Vertices(UBound(PolyVerticesHole))
            System.Array.Copy(PolyVerticesHole, PolyVerticesHoles(numvertslocal).Vertices, PolyVerticesHole.Length)
        Next

        'Tesselation functions tesselate polygons as if they looked down on them (like a plan view
        'or floor plan.  This is opposite of WallClockwise.  This we are making all the polygons
        'counterclockwise when looking down on them.
        Call ReversePolyPointsHoles(PolyVerticesHoles)

        ' The global window and door polygons are reversed just like the local holes. As a result,
        ' vertex l of hole m and vertex l of the matching TessWindows or TessDoors entry remain
        ' the same corner, which GetTrianglesForSurface relies on when it turns a combined index
        ' back into a global point.
        Call ReverseSubSurfaceAbs(TessWindows)
        Call ReverseSubSurfaceAbs(TessDoors)

        ' Only the x range is tested here; overlap between openings is detected later by
        ' Triangulate through PolygonIntersection.
        Dim isWinOffWall As Boolean = IsWindowOffWall(PolyVertices, PolyVerticesHoles, WindowOffWall)
        ReDim SurfaceTris(0)
        If Not isWinOffWall Then

            ' The flag is cleared before each Triangulate call, so a True afterwards comes from
            ' that call alone.
            _tesseller.PolygonIntersection = False
            SurfaceTris = _tesseller.Triangulate(PolyVertices, PolyVerticesHoles)
            If _tesseller.PolygonIntersection Then
                WindowOffWall = True
            End If

        End If

        'If the holes intersect or lie off the wall, then try without holes
        If _tesseller.PolygonIntersection OrElse isWinOffWall Then
            ' Shrinking to a single empty slot discards every hole. The fallback then fills the
            ' whole outline, and the index matching below finds only outline vertices, so the
            ' openings contribute no corners.
            ReDim PolyVerticesHoles(0)
            _tesseller.PolygonIntersection = False
            SurfaceTris = _tesseller.Triangulate(PolyVertices, PolyVerticesHoles)
            If _tesseller.PolygonIntersection Then
                WindowOffWall = True
            End If
        End If

        '---------------------------------------------------------------
        'Get the index into the Vertices array for each vertex in the triangles
        '---------------------------------------------------------------
        Dim TrianglesVertexNums(SurfaceTris.Length * 3 - 1) As Integer
        Dim j As Short
        ' Each triangle corner gets a number in one combined list: outline vertices 0 to n-1, then
        ' every vertex of hole 1, hole 2 and so on. For example, with a 4-point outline and a
        ' 4-point first window, that window's corner 2 becomes number 6. Corners match on x and y
        ' within 0.0001 and z is not compared. A later match overwrites an earlier one, and a
        ' corner that matches nothing keeps 0 and so maps to Vertices(0).
        For i As Integer = 0 To UBound(SurfaceTris)
            For j = 0 To 2
                Dim VertexIndex As Integer = -1   'Set to -1 because first thing done in loop is increment it by 1
                Dim k As Integer
                For k = 0 To UBound(PolyVertices)
                    VertexIndex += 1
                    If Abs(PolyVertices(k).x - SurfaceTris(i).Vertices(j).x) < 0.0001 AndAlso _
                        Abs(PolyVertices(k).y - SurfaceTris(i).Vertices(j).y) < 0.0001 Then
                        TrianglesVertexNums(i * 3 + j) = VertexIndex
                    End If
                Next k
                'Check the Holes
                Dim m As Integer
                ' VertexIndex is not reset before the holes, so hole numbers continue from the
                ' outline count, in the same window-then-door order as TessWindows followed by
                ' TessDoors.
                For m = 1 To UBound(PolyVerticesHoles)
                    Dim l As Integer
                    For l = 0 To UBound(PolyVerticesHoles(m).Vertices)
                        VertexIndex += 1
                        If Abs(PolyVerticesHoles(m).Vertices(l).x - SurfaceTris(i).Vertices(j).x) < 0.0001 AndAlso _
                            Abs(PolyVerticesHoles(m).Vertices(l).y - SurfaceTris(i).Vertices(j).y) < 0.0001 Then
                            TrianglesVertexNums(i * 3 + j) = VertexIndex
                        End If
                    Next l
                Next m
            Next j
        Next i

        ' Rebuilds the triangles from the global Vertices, TessWindows and TessDoors, so the
        ' output carries the original 3D points rather than the local ones used for matching.
        SurfaceTris = GetTrianglesForSurface(TrianglesVertexNums, Vertices, TessWindows, TessDoors)


        Dim i2 As Short
        For i2 = 0 To UBound(SurfaceTris)
            ' Each triangle that MATH_PolygonIsClockwise reports as clockwise is reversed in
            ' place, so every returned triangle has the same winding.
            If MathRoutines.MATH_PolygonIsClockwise(SurfaceTris(i2).Vertices) Then
                MathRoutines.MATH_ReversePolygon(SurfaceTris(i2).Vertices)
            End If
        Next i2

        ReDim ResultTris(SurfaceTris.Length - 1)
        Array.Copy(SurfaceTris, ResultTris, SurfaceTris.Length)

SkipSubroutine:
        Return ResultTris

    End Function

    ''' <summary>
    ''' Finds the outline's x range and returns True at the first hole vertex outside it, setting
    ''' WindowOffWall as well. Only x is checked: on an outline spanning x 0 to 10, a window corner
    ''' at x = 10.5 counts as off the wall, while one far beyond the outline in y does not.
    ''' </summary>
    Private Function IsWindowOffWall(ByRef PolyPoints() As Tessellation.Vertex, ByRef PolyPointsHoles() As Tessellation.PolygonType, ByRef WindowOffWall As Boolean) As Boolean
        ' The ±999999 starting bounds are replaced by the first outline vertex whenever its x lies
        ' within that range.
        Dim minX As Single = 999999.0
        Dim maxX As Single = -999999.0
        Dim i As Short
        For i = 0 To UBound(PolyPoints)
            If PolyPoints(i).x < minX Then minX = PolyPoints(i).x
            If PolyPoints(i).x > maxX Then maxX = PolyPoints(i).x
        Next i
        For j As Short = 1 To UBound(PolyPointsHoles)
            For i = 0 To UBound(PolyPointsHoles(j).Vertices)
                If PolyPointsHoles(j).Vertices(i).x < minX OrElse PolyPointsHoles(j).Vertices(i).x > maxX Then
                    WindowOffWall = True
                    Return True
                End If
            Next i
        Next j
        Return False
    End Function

    ''' <summary>
    ''' Writes each polygon from index 1 back in fully reversed order, so corners A, B, C, D become
    ''' D, C, B, A. Array.Copy then overwrites the caller's array, and slot 0 receives the default
    ''' element left in tempPolygons, so anything the caller held at index 0 is dropped.
    ''' </summary>
    Private Sub ReverseSubSurfaceAbs(ByRef SubSurfaces() As Tessellation.PolygonType)
        'Reverses everything except the first vertex in each polygon (Window/Doors)

        Dim tempPolygons(UBound(SubSurfaces)) As Tessellation.PolygonType
        Dim i As Short
        For i = 1 To UBound(SubSurfaces)
            ReDim tempPolygons(i).Vertices(UBound(SubSurfaces(i).Vertices))
            For j As Short = 0 To UBound(tempPolygons(i).Vertices)
                tempPolygons(i).Vertices(UBound(tempPolygons(i).Vertices) - j) = SubSurfaces(i).Vertices(j)
            Next j
        Next i
        Array.Copy(tempPolygons, SubSurfaces, tempPolygons.Length)
    End Sub

    ''' <summary>
    ''' Vertices 1 to n move to positions n-1 down to 0, and vertex 0 moves to the last position.
    ''' This is a full reversal, so A, B, C, D become D, C, B, A, the same order
    ''' ReverseSubSurfaceAbs produces. Slot 0 is replaced by a default element, as it is there.
    ''' </summary>
    Private Sub ReversePolyPointsHoles(ByRef PolyPointsHole() As Tessellation.PolygonType)
        Dim tempPolygons(UBound(PolyPointsHole)) As Tessellation.PolygonType
        Dim i As Short
        For i = 1 To UBound(PolyPointsHole)
            ReDim tempPolygons(i).Vertices(UBound(PolyPointsHole(i).Vertices))
            For j As Short = 0 To UBound(PolyPointsHole(i).Vertices) - 1
                tempPolygons(i).Vertices(UBound(tempPolygons(i).Vertices) - 1 - j) = PolyPointsHole(i).Vertices(j + 1)
            Next j
            tempPolygons(i).Vertices(UBound(tempPolygons(i).Vertices)) = PolyPointsHole(i).Vertices(0)
        Next i
        Array.Copy(tempPolygons, PolyPointsHole, tempPolygons.Length)
    End Sub

    Private Function GetTrianglesForSurface(ByRef TrianglesVertexNums() As Integer, ByRef origVertices() As Tessellation.Vertex, _
                                ByRef WindowsAbs() As Tessellation.PolygonType, ByRef DoorsAbs() As Tessellation.PolygonType) _
                                As Tessellation.PolygonType()
        'Given (1) the vertices for the original surface (without holes) in global coordinates and 
        '(2) the windows/doors/etc for that surface in global coordinates (in the order "Windows first, then Doors" for as many subsurfaces as there are)
        '(3)the indices of each triangle's vertices for the surface in the order Vertices, WindowVertices, Door Vertices and in local coordinates, 
        'returns the triangles for the surface in global coordinates.
        Dim tempTriangles() As Tessellation.PolygonType
        ReDim tempTriangles(0)

        ' A one-entry index list yields a single placeholder triangle holding one default vertex.
        If UBound(TrianglesVertexNums) = 0 Then
            ReDim tempTriangles(0).Vertices(0)
            GoTo SkipSubroutine
        End If

        ' Every three indices form one triangle, so six indices give Triangles(0 To 1).
        Dim Triangles(CInt((UBound(TrianglesVertexNums) + 1) / 3 - 1)) As Tessellation.PolygonType
        Dim i As Short = 0
        For j As Short = 0 To UBound(TrianglesVertexNums) Step 3
            ReDim Triangles(i).Vertices(2)
            For k As Short = 0 To 2
                If TrianglesVertexNums(j + k) <= UBound(origVertices) Then
                    Triangles(i).Vertices(k) = origVertices(TrianglesVertexNums(j + k))
                Else
                    ' OrigVerticesUB acts as a running offset: each window that does not contain
                    ' the index adds its vertex count. With a 4-point outline (UBound 3) and two
                    ' 4-point windows, index 6 is window 1 vertex 6 - 3 - 1 = 2. Index 9 passes
                    ' window 1, raising the offset to 7, and becomes window 2 vertex 9 - 7 - 1 =
                    ' 1.
                    Dim OrigVerticesUB As Short = CType(UBound(origVertices), Short)
                    Dim foundMatchingSubsurfaceVertex As Boolean = False
                    For l As Short = 1 To UBound(WindowsAbs)
                        If TrianglesVertexNums(j + k) <= OrigVerticesUB + UBound(WindowsAbs(l).Vertices) + 1 Then
                            Triangles(i).Vertices(k) = WindowsAbs(l).Vertices(TrianglesVertexNums(j + k) - OrigVerticesUB - 1)
                            foundMatchingSubsurfaceVertex = True
                            Exit For
                        End If
                        OrigVerticesUB += UBound(WindowsAbs(l).Vertices) + 1
                    Next l
                    ' Door numbering continues from the offset left after all windows. An index
                    ' found in neither keeps the default vertex.
                    If Not foundMatchingSubsurfaceVertex Then
                        For l As Integer = 1 To UBound(DoorsAbs)
                            If TrianglesVertexNums(j + k) <= OrigVerticesUB + UBound(DoorsAbs(l).Vertices) + 1 Then
                                Triangles(i).Vertices(k) = DoorsAbs(l).Vertices(TrianglesVertexNums(j + k) - OrigVerticesUB - 1)
                                foundMatchingSubsurfaceVertex = True
                                Exit For
                            End If
                            OrigVerticesUB += UBound(DoorsAbs(l).Vertices) + 1
                        Next l
                    End If
                End If
            Next k
            i += 1
        Next j
        ReDim tempTriangles(UBound(Triangles))
        Array.Copy(Triangles, tempTriangles, Triangles.Length)
SkipSubroutine:
        Return tempTriangles

    End Function

#End Region

End Class
#End Region

#Region "5K"

''' <summary>
''' EdgeType is a roof edge between two points, Item(0) and Item(1), also read as Vertex(0) and
''' Vertex(1). Any other index throws IndexOutOfRangeException.
''' </summary>
Public Class EdgeType
    ''' <summary>
    ''' Both ends start as fresh RoofPoint objects at (0,0,0), so neither end is Nothing until a
    ''' caller replaces it.
    ''' </summary>
    Public Sub New()
        _Pt(0) = New RoofPoint
        _Pt(1) = New RoofPoint
    End Sub

#Region "Methods"

    Private ReadOnly _Pt(1) As RoofPoint
    ''' <summary>
    ''' Item, Vertex and SetPt all read or write the same two-slot array. Assigning stores the
    ''' caller's RoofPoint object itself, so later changes to that object show up in this edge.
    ''' Assigning Nothing makes ToString and EdgeTypeDeepCopy throw NullReferenceException.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As RoofPoint
        Get
            Return _Pt(index)
        End Get
        Set(ByVal value As RoofPoint)
            _Pt(index) = value
        End Set
    End Property
    Public Property Vertex(ByVal index As Integer) As RoofPoint
        Get
            Return _Pt(index)
        End Get
        Set(ByVal value As RoofPoint)
            _Pt(index) = value
        End Set
    End Property

    Public Sub SetPt(ByVal index As Integer, ByVal value As RoofPoint)
        _Pt(index) = value
    End Sub

    ''' <summary>
    ''' Point 1 is printed before point 0.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Item(1).ToString & " " & Item(0).ToString
    End Function

    ''' <summary>
    ''' Copies the six coordinates into the new edge's own points, so the copy shares no RoofPoint
    ''' with this edge even where Item was set to an outside object.
    ''' </summary>
    Public Function EdgeTypeDeepCopy() As EdgeType
        'Returns a copy of the EdgeType that uses different memory
        Dim copy As New EdgeType
        copy._Pt(0).X = Me._Pt(0).X
        copy._Pt(0).Y = Me._Pt(0).Y
        copy._Pt(0).Z = Me._Pt(0).Z
        copy._Pt(1).X = Me._Pt(1).X
        copy._Pt(1).Y = Me._Pt(1).Y
        copy._Pt(1).Z = Me._Pt(1).Z
        Return copy
    End Function

#End Region

End Class

#End Region

#Region "Models"

''' <summary>
''' Holds a polygon's current and original vertices plus two integer step arrays. Nothing here ties
''' NumVertices to the array lengths. Each array property hands out the stored array itself, so
''' writes through the returned array change this object.
''' </summary>
Public Class Polygon

#Region "Constructors/Destructors"

    Public Sub New()

    End Sub

#End Region

#Region "Properties"
    Private _numvertices As Integer
    Private _verticesorig() As RoofPoint
    Private _vertices() As RoofPoint
    Private _stepx() As Integer
    Private _stepy() As Integer

    Public Property NumVertices() As Integer
        Get
            Return _numvertices
        End Get
        Set(ByVal value As Integer)
            _numvertices = value
        End Set
    End Property

    Public Property Vertices() As RoofPoint()
        Get
            Return _vertices
        End Get
        Set(ByVal value As RoofPoint())
            _vertices = value
        End Set
    End Property

    Public Property VerticesOrig() As RoofPoint()
        Get
            Return _verticesorig
        End Get
        Set(ByVal value As RoofPoint())
            _verticesorig = value
        End Set
    End Property

    Public Property StepX() As Integer()
        Get
            Return _stepx
        End Get
        Set(ByVal value As Integer())
            _stepx = value
        End Set
    End Property

    Public Property StepY() As Integer()
        Get
            Return _stepy
        End Get
        Set(ByVal value As Integer())
            _stepy = value
        End Set
    End Property
#End Region

End Class

#End Region

Public Class GeneratorFactory
    ''' <summary>
    ''' Each call builds a new EdgeGenerator, so no generator instance is reused between calls.
    ''' </summary>
    Public Shared Function GetInstance() As IEdgeGenerator
        Return New EdgeGenerator()
    End Function
End Class

Public Class EdgeGeneratorCOM

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Gets a new generator from GeneratorFactory on every call and returns its GetRoofEdges result
    ''' unchanged.
    ''' </summary>
    Public Function GetRoofEdgesCOM(ByVal roofVertices() As RoofPoint) As EdgeType()
        Dim roofmod As IEdgeGenerator = GeneratorFactory.GetInstance()
        Return roofmod.GetRoofEdges(roofVertices)
    End Function

End Class
