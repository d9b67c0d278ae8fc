' Holds the geometry and classification of one building surface: its vertices, its door, window
' and triangle polygons, its type, area and orientation, and the spaces on each side. DeepClone
' starts from a field-by-field copy and then gives the clone its own vertex arrays, so changing
' the clone's vertices leaves the original's unchanged. The nested enums supply the type and wall
' azimuth values that each surface stores.
Imports System.Math
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Tessellation

Public Class Surface
    Public NumVertices As Integer
    Public Vertices() As Tessellation.Vertex 'Dim these as doubles? Phast uses doubles for vertices and triangle vertices
    ''' <summary>
    ''' A new list is created for each instance, but DeepClone does not replace it, so a clone
    ''' refers to the same list as its source.
    ''' </summary>
    Public HorizGridCells As System.Collections.Generic.IList(Of Cell) = New System.Collections.Generic.List(Of Cell) 'cells as determined by visual grid
    Public Doors() As PolygonType
    Public Windows() As PolygonType
    Public rTriangles() As Tessellation.PolygonType 'DrawSurface
    Public SurfaceType As SurfaceTypeEnum
    Public SurfaceArea As Single
    Public SurfaceAzimuth As WallAz 'only walls
    Public SurfaceTilt As Single 'only roof surface in FBT
    Public SurfaceLevel As Short
    Public WallHasWindow As Boolean 'True iff wall has window(s)
    Public WallHasDoor As Boolean 'True iff wall has door(s)
    Public WallFoundationExtPerimeter As Single
    Public SpaceExterior As Integer
    Public SpaceInterior As Integer
    Public SpaceAbove As Integer
    Public SpaceBelow As Integer
    Public SlabFloorExtPerimeter As Single
    Public SlabFloorNumNetPerimeterCorners As Short
    Public RoofNoEave As Boolean
    Public IsGable As Boolean
    Public IsNeighborSurface As Boolean
    Public IsShade As Boolean
    Public IsFlatRoof As Boolean
    Public TempIsMultiSpaceFloor, TempWallCathedralInterior, TempWallCathedralExterior, TempWallFloorOnlyExterior, TempIslandEvaluated, TempDisconnectedSurface As Boolean
    Public Function DeepClone() As Surface
        ' MemberwiseClone copies every field, so value fields are done at this point, while array
        ' fields still point at the original's arrays until they are replaced below.
        Dim newSurf As Surface = CType(MemberwiseClone(), Surface)

        'Add clones of lists and arrays
        If Not Me.Vertices Is Nothing Then
            ' A fresh array of the same length breaks the link with the original before the
            ' elements are copied in.
            ReDim newSurf.Vertices(Me.Vertices.Length - 1)
            Array.Copy(Me.Vertices, newSurf.Vertices, Me.Vertices.Length)
        End If
        If Not Me.Doors Is Nothing Then
            ReDim newSurf.Doors(Me.Doors.Length - 1)
            ' Each door in the fresh array gets its own Vertices array sized to match the source
            ' door, and a door whose Vertices is Nothing is skipped.
            For i As Integer = 0 To Me.Doors.Length - 1
                If Not Me.Doors(i).Vertices Is Nothing Then
                    ReDim newSurf.Doors(i).Vertices(Me.Doors(i).Vertices.Length - 1)
                    Array.Copy(Me.Doors(i).Vertices, newSurf.Doors(i).Vertices, Me.Doors(i).Vertices.Length)
                End If
            Next
        End If
        If Not Me.Windows Is Nothing Then
            ReDim newSurf.Windows(Me.Windows.Length - 1)
            For i As Integer = 0 To Me.Windows.Length - 1
                If Not Me.Windows(i).Vertices Is Nothing Then
                    ReDim newSurf.Windows(i).Vertices(Me.Windows(i).Vertices.Length - 1)
                    Array.Copy(Me.Windows(i).Vertices, newSurf.Windows(i).Vertices, Me.Windows(i).Vertices.Length)
                End If
            Next
        End If
        ' Windows above and triangles here follow the door pattern: a new outer array, then a new
        ' vertex array for each entry.
        If Not Me.rTriangles Is Nothing Then
            ReDim newSurf.rTriangles(Me.rTriangles.Length - 1)
            For i As Integer = 0 To Me.rTriangles.Length - 1
                If Not Me.rTriangles(i).Vertices Is Nothing Then
                    ReDim newSurf.rTriangles(i).Vertices(Me.rTriangles(i).Vertices.Length - 1)
                    Array.Copy(Me.rTriangles(i).Vertices, newSurf.rTriangles(i).Vertices, Me.rTriangles(i).Vertices.Length)
                End If
            Next
        End If

        Return newSurf
    End Function

    Public Enum SurfaceTypeEnum
        'DONT CHANGE THE ORDER OF THESE
        Wall = 0
        ''' <summary>
        ''' Members after Wall take consecutive values, so Roof is 6 and NeighborCeiling is 14, and
        ''' inserting a member shifts every later value.
        ''' </summary>
        FloorSim
        FloorWhole
        FloorForRoof
        FloorSpace
        FloorForTooltips
        Roof
        Ceiling
        Eave
        Soffit
        NeighborWall
        NeighborFloorSim
        NeighborRoof
        NeighborEave
        NeighborCeiling
        ''' <summary>
        ''' An alias that shares FloorSim's value of 1 rather than adding a new type, so the two
        ''' compare equal.
        ''' </summary>
        ExposedFloor = FloorSim
    End Enum
    Public Enum WallAz
        ''' <summary>
        ''' The values are degrees spaced 90 apart, so the four walls cover a full turn that starts
        ''' from the back at 0.
        ''' </summary>
        AzFront = 180
        AzRight = 90
        AzBack = 0
        AzLeft = 270
    End Enum
End Class
