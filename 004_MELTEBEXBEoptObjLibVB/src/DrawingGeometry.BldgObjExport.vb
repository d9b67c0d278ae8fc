' Converts the drawn building into the bldgdesc export object and also holds grid helpers used
' while drawing. AddVarsToBldgObj takes the renderer's surfaces and computes per-space areas and
' volumes. It then rewrites slab and deck surfaces and fills geometry(0) with the floor shape,
' spaces, walls with windows and doors, floors, roofs and eaves. Finally it hands the same surface
' list to AddNeighborGeometryVarsToBldgObj for geometry(1). Surface lists in the export are
' indexed by surface number, so each list holds Nothing wherever that surface is of another type.
' The remaining functions read GridSpaceNumStored, a level-by-cell grid of space numbers, to
' detect borders between spaces, report drawn sizes and find the highest drawn level or a roof.
Imports MELTEBEX.BEopt.BEoptCommon
Imports System.Drawing

Partial Public Class DrawingGeometry
    Inherits DBProjectObject

    ''' <summary>
    ''' Builds geometry(0) afresh on each call and fills it only when the renderer has surfaces;
    ''' otherwise bldgObj comes back with one empty geometry entry. RefreshRendering rebuilds the
    ''' render object first so the surfaces match the current drawing, and isRetrofit only decides
    ''' whether the age of home is written.
    ''' </summary>
    Public Sub AddVarsToBldgObj(ByVal RefreshRendering As Boolean, ByVal isRetrofit As Boolean, Optional ByRef bldgObj As bldgdesc = Nothing)
        'Load vars for grade/area/perim/volume, geometry, mf pads, attics, and dwelling connections to walls and roofs
        '       Exclude zones and rooms

        Dim SpaceTotalAreaByLevel(0, 0) As Single
        Dim SpaceAreaByLevel(0, 0) As Single
        Dim SpaceTotalArea(0) As Single
        Dim SpaceTotalPerimeter(0) As Single
        Dim SpaceTotalAreaByLevelFromSurfaces(0, 0) As Single
        ' Sized to one element here; GetSpaceVolumes ReDims it to NumSpaces + 1 entries before
        ' filling it.
        Dim SpaceVolume(0) As Single

        If bldgObj Is Nothing Then bldgObj = New bldgdesc
        ' ReDim discards any geometry already on a passed bldgdesc, so a repeated call rebuilds
        ' geometry(0) and drops an earlier neighbor entry in geometry(1).
        ReDim bldgObj.geometry(0)
        bldgObj.geometry(0) = New bldgdescGeometry

        If RefreshRendering Then
            RenderObject_Create(False, False)
        End If

        If DwgRenderer.REN_GetRenderedSurfaces IsNot Nothing Then
            ' All later rewrites of space numbers and surface types act on rSurfacesTmp, and the
            ' area and volume calls run before those rewrites, so they see the surfaces as
            ' rendered.
            Dim rSurfacesTmp As SurfaceArrayList = DwgRenderer.REN_GetRenderedSurfaces.DeepClone
            GetSpaceAreasByLevel(SpaceAreaByLevel, SpaceTotalAreaByLevel)
            GetSpaceAreas(SpaceTotalArea, SpaceTotalAreaByLevel)
            GetSpaceAreasByLevelFromSurfaces(SpaceTotalAreaByLevelFromSurfaces, rSurfacesTmp)
            ' SpaceAreaByLevel, not the total-by-level array, is what feeds the height times area
            ' volume sum.
            GetSpaceVolumes(SpaceVolume, SpaceAreaByLevel, rSurfacesTmp)
            GetFinishedFloorArea(False, SpaceTotalArea)
            ' After these rewrites, surfaces over slab spaces name space 20 above, and slab
            ' references below, inside or outside name space 19, so the exported adjacency ids
            ' point to those two spaces instead of the slab spaces.
            ReplaceUncoveredSlabSpaceNums(rSurfacesTmp) 'space above slabs is "s20"
            ReplaceSlabSpaceNums(rSurfacesTmp) 'replace slab space nums with "s19"
            ' Runs after the slab rewrites, so a floor converted here is exported in the roofs
            ' list and not in the floors list.
            ReplaceDeckOverLivingWithRoof(rSurfacesTmp)
            'start of add geometry to bldgdesc
            If bldgObj.misc Is Nothing Then bldgObj.misc = New bldgdescMisc
            'add Retrofit Age Of Home only when Retrofit project type is selected
            If isRetrofit Then
                bldgObj.misc.AgeOfHome = RetrofitAgeOfHome
                bldgObj.misc.AgeOfHomeSpecified = True
            End If
            bldgObj.geometry(0).num_bedrooms = NumBeds
            bldgObj.geometry(0).num_bathrooms = NumBaths
            'add number of occupants if # occupants has been set
            If NumOccupants IsNot Nothing Then
                bldgObj.geometry(0).num_occupants = NumOccupants.Value
                bldgObj.geometry(0).num_occupantsSpecified = True
            End If
            'convert surface arrays to bldgobj
            Dim i, j, k, l As Integer
            'floor_shape
            For i = 0 To NumSurfaces - 1
                ' Only the first whole floor on level 2 is used; story numbers in this export are
                ' SurfaceLevel - 1, so level 2 is story 1. Vertices are copied in reverse: for v0
                ' to v3 floor_shape holds v3, v2, v1, v0. With no such surface floor_shape stays
                ' unset.
                If rSurfacesTmp(i).SurfaceType = Surface.SurfaceTypeEnum.FloorWhole AndAlso rSurfacesTmp(i).SurfaceLevel = 2 Then
                    ReDim bldgObj.geometry(0).floor_shape(rSurfacesTmp(i).NumVertices - 1)
                    k = rSurfacesTmp(i).NumVertices - 1
                    For j = 0 To rSurfacesTmp(i).NumVertices - 1
                        'get surface vertices for floor shape on first story
                        bldgObj.geometry(0).floor_shape(j) = New coord With {
                            .x = CType(rSurfacesTmp(i).Vertices(k).X, Single),
                            .y = CType(rSurfacesTmp(i).Vertices(k).Y, Single)
                        }
                        k -= 1
                    Next
                    Exit For
                End If
            Next
            ' spaces
            ReDim bldgObj.geometry(0).spaces(NumSpaces)
            Dim CurrentSpaceTypeId As Integer = 0
            Dim CurrentSpaceTypeDict As IDictionary(Of Space.SpaceTypeEnum, Integer) = New Dictionary(Of Space.SpaceTypeEnum, Integer)
            ' The spaces array has NumSpaces + 1 slots indexed by space number, so the loop runs
            ' to NumSpaces inclusive; spaces with PassToXML False leave their slot Nothing.
            For j = 0 To NumSpaces
                If spaces(j).PassToXML = False Then Continue For
                bldgObj.geometry(0).spaces(j) = New bldgdescGeometrySpace

                ' Ids count 1, 2, 3 over passed spaces only, so they differ from space numbers
                ' when spaces are skipped: if spaces 0 and 1 are skipped, space 2 gets id 1.
                CurrentSpaceTypeId += 1
                bldgObj.geometry(0).spaces(j).id = CurrentSpaceTypeId
                ' Keyed by SpaceType, so Add throws if two passed spaces share a type, and the
                ' surface loops below throw KeyNotFoundException when a surface refers to a space
                ' whose type was never added.
                CurrentSpaceTypeDict.Add(spaces(j).SpaceType, CurrentSpaceTypeId) 'keep track of ids so they can be referenced in space adjacencies
                bldgObj.geometry(0).spaces(j).spacetype = Utility.GetSpaceTypeTypeFromString(spaces(j).SpaceType)

                bldgObj.geometry(0).spaces(j).finished = spaces(j).IsFinished
                If spaces(j).EnabledOnLevel(1) = True Then
                    ' Level 1 holds the foundation area; the area arrays are indexed (level, space
                    ' number).
                    bldgObj.geometry(0).spaces(j).floor_area_foundation = SpaceTotalAreaByLevel(1, j)
                Else
                    bldgObj.geometry(0).spaces(j).floor_area_foundation = 0.0F
                End If

                Dim CurrentLevelNum As Integer = 0
                ' Levels 2 to 5 map to floor_area_level(0) to (3): for k = 3 the level-3 area
                ' lands in floor_area_level(1). ReDim Preserve grows the array by one slot per
                ' level, and these values come from the surface-based totals, unlike the
                ' foundation area.
                For k = 2 To 5
                    ReDim Preserve bldgObj.geometry(0).spaces(j).floor_area_level(CurrentLevelNum)
                    bldgObj.geometry(0).spaces(j).floor_area_level(CurrentLevelNum) = SpaceTotalAreaByLevelFromSurfaces(k, j)
                    CurrentLevelNum += 1
                Next k
                bldgObj.geometry(0).spaces(j).volume = SpaceVolume(j)
                bldgObj.geometry(0).spaces(j).coord = New coord With {.x = 0, .y = 0, .z = 0}
                ' For every space but 20, the reference point is vertex 0 of the first simulated
                ' floor whose space above is this space; if none is found the point stays at 0, 0,
                ' 0, and zSpecified is set either way.
                If j <> 20 Then 'do not specify for space s20 (coord.z = 0 is specified by default)
                    For i = 0 To NumSurfaces - 1
                        If rSurfacesTmp(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim AndAlso rSurfacesTmp(i).SpaceAbove = j Then
                            bldgObj.geometry(0).spaces(j).coord.x = CType(rSurfacesTmp(i).Vertices(0).X, Single)
                            bldgObj.geometry(0).spaces(j).coord.y = CType(rSurfacesTmp(i).Vertices(0).Y, Single)
                            bldgObj.geometry(0).spaces(j).coord.z = CType(rSurfacesTmp(i).Vertices(0).Z, Single)
                            Exit For
                        End If
                    Next
                End If
                bldgObj.geometry(0).spaces(j).coord.zSpecified = True
            Next j
            'replace space id's in walls, floors, et al references based on space_type
            'walls
            ReDim bldgObj.geometry(0).walls(NumSurfaces)
            ' Each walls slot matches the surface index, so non-wall surfaces leave Nothing in
            ' their slot and the array has one slot more than there are surfaces.
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp(i).SurfaceType = Surface.SurfaceTypeEnum.Wall Then
                    'space_ext_id, space_int_id
                    bldgObj.geometry(0).walls(i) = New bldgdescGeometryWall With {
                        .space_ext_id = CurrentSpaceTypeDict.Item(spaces(rSurfacesTmp(i).SpaceExterior).SpaceType),
                        .space_ext_idSpecified = True,
                        .space_int_id = CurrentSpaceTypeDict.Item(spaces(rSurfacesTmp(i).SpaceInterior).SpaceType),
                        .space_int_idSpecified = True,
                        .azimuth = rSurfacesTmp(i).SurfaceAzimuth,
                        .area = rSurfacesTmp(i).SurfaceArea,
                        .areaSpecified = True
                    }
                    ' Story is the surface level minus one, as for the floor shape.
                    k = rSurfacesTmp(i).SurfaceLevel - 1
                    bldgObj.geometry(0).walls(i).story = k.ToString()

                    'vertices
                    ReDim bldgObj.geometry(0).walls(i).vertices(rSurfacesTmp(i).NumVertices - 1)
                    For j = 0 To rSurfacesTmp(i).NumVertices - 1
                        bldgObj.geometry(0).walls(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp(i).Vertices(j).X, Single),
                            .y = CType(rSurfacesTmp(i).Vertices(j).Y, Single),
                            .z = CType(rSurfacesTmp(i).Vertices(j).Z, Single),
                            .zSpecified = True
                        }
                    Next
                    'foundation_ext_perimeter and foundation_ext_perimeterSpecified
                    bldgObj.geometry(0).walls(i).foundation_ext_perimeter = rSurfacesTmp(i).WallFoundationExtPerimeter
                    bldgObj.geometry(0).walls(i).foundation_ext_perimeterSpecified = True
                    'windows
                    ReDim bldgObj.geometry(0).walls(i).window(UBound(rSurfacesTmp(i).Windows))
                    'init each object
                    For l = 1 To UBound(rSurfacesTmp(i).Windows)
                        ' Windows and doors are read from index 1 to UBound, so slot 0 of each
                        ' exported array stays Nothing, and a wall whose upper bound is 0 gets a
                        ' one-slot array holding only Nothing.
                        bldgObj.geometry(0).walls(i).window(l) = New bldgdescGeometryWallWindow With {.coord = New coord}
                    Next
                    For l = 1 To UBound(rSurfacesTmp(i).Windows)
                        bldgObj.geometry(0).walls(i).window(l).coord.x = Math.Round(rSurfacesTmp(i).Windows(l).Vertices(0).X, 3)
                        bldgObj.geometry(0).walls(i).window(l).coord.y = Math.Round(rSurfacesTmp(i).Windows(l).Vertices(0).Y, 3)
                        ' Origin is vertex 0; width is the X distance from vertex 0 to vertex 1
                        ' and height the Y distance from vertex 0 to vertex 3, each rounded to
                        ' three decimals. Example: vertices (2, 3), (5, 3), …, (2, 7) give width 3
                        ' and height 4.
                        bldgObj.geometry(0).walls(i).window(l).width = Math.Round(Math.Abs(rSurfacesTmp(i).Windows(l).Vertices(0).X - rSurfacesTmp(i).Windows(l).Vertices(1).X), 3)
                        bldgObj.geometry(0).walls(i).window(l).height = Math.Round(Math.Abs(rSurfacesTmp(i).Windows(l).Vertices(0).Y - rSurfacesTmp(i).Windows(l).Vertices(3).Y), 3)
                    Next
                    'doors
                    ReDim bldgObj.geometry(0).walls(i).door(UBound(rSurfacesTmp(i).Doors))
                    'init each object
                    For l = 1 To UBound(rSurfacesTmp(i).Doors)
                        bldgObj.geometry(0).walls(i).door(l) = New bldgdescGeometryWallDoor With {.coord = New coord}
                    Next
                    For l = 1 To UBound(rSurfacesTmp(i).Doors)
                        bldgObj.geometry(0).walls(i).door(l).coord.x = Math.Round(rSurfacesTmp(i).Doors(l).Vertices(0).X, 3)
                        bldgObj.geometry(0).walls(i).door(l).coord.y = Math.Round(rSurfacesTmp(i).Doors(l).Vertices(0).Y, 3)
                        bldgObj.geometry(0).walls(i).door(l).width = Math.Round(Math.Abs(rSurfacesTmp(i).Doors(l).Vertices(0).X - rSurfacesTmp(i).Doors(l).Vertices(1).X), 3)
                        bldgObj.geometry(0).walls(i).door(l).height = Math.Round(Math.Abs(rSurfacesTmp(i).Doors(l).Vertices(0).Y - rSurfacesTmp(i).Doors(l).Vertices(3).Y), 3)
                    Next
                End If
            Next
            'floors
            ReDim bldgObj.geometry(0).floors(NumSurfaces)
            Dim SurfType As Surface.SurfaceTypeEnum = Surface.SurfaceTypeEnum.FloorSim
            ' The floors array is sized in any case but filled only when at least one simulated
            ' floor remains after the deck rewrite.
            If GetNumSurfacesByType(SurfType, rSurfacesTmp) > 0 Then
                For i = 0 To NumSurfaces - 1
                    If rSurfacesTmp(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim Then
                        bldgObj.geometry(0).floors(i) = New bldgdescGeometryFloor
                        'vertices
                        ReDim bldgObj.geometry(0).floors(i).vertices(rSurfacesTmp(i).NumVertices - 1)
                        ' Vertex order is reversed here as in floor_shape, while walls, roofs and
                        ' eaves keep the surface's own order.
                        l = rSurfacesTmp(i).NumVertices - 1
                        For j = 0 To rSurfacesTmp(i).NumVertices - 1
                            bldgObj.geometry(0).floors(i).vertices(j) = New coord With {
                                .x = CType(rSurfacesTmp(i).Vertices(l).X, Single),
                                .y = CType(rSurfacesTmp(i).Vertices(l).Y, Single),
                                .z = CType(rSurfacesTmp(i).Vertices(l).Z, Single),
                                .zSpecified = True
                            }
                            l -= 1
                        Next
                        ' After the slab rewrites the space above may be 20 and the space below
                        ' 19, so their ids come from the types of those spaces.
                        bldgObj.geometry(0).floors(i).space_above_id = CurrentSpaceTypeDict.Item(spaces(rSurfacesTmp(i).SpaceAbove).SpaceType)
                        bldgObj.geometry(0).floors(i).space_above_idSpecified = True
                        bldgObj.geometry(0).floors(i).space_below_id = CurrentSpaceTypeDict.Item(spaces(rSurfacesTmp(i).SpaceBelow).SpaceType)
                        bldgObj.geometry(0).floors(i).space_below_idSpecified = True
                        bldgObj.geometry(0).floors(i).area = rSurfacesTmp(i).SurfaceArea
                        bldgObj.geometry(0).floors(i).areaSpecified = True
                        k = rSurfacesTmp(i).SurfaceLevel - 1
                        bldgObj.geometry(0).floors(i).story = k.ToString
                        bldgObj.geometry(0).floors(i).slab_ext_perimeter = rSurfacesTmp(i).SlabFloorExtPerimeter
                        bldgObj.geometry(0).floors(i).slab_ext_perimeterSpecified = True
                        bldgObj.geometry(0).floors(i).slab_num_net_perimeter_corners = rSurfacesTmp(i).SlabFloorNumNetPerimeterCorners
                        bldgObj.geometry(0).floors(i).slab_num_net_perimeter_cornersSpecified = True
                    End If
                Next
            End If
            'roofs
            ReDim bldgObj.geometry(0).roofs(NumSurfaces)
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp(i).SurfaceType = Surface.SurfaceTypeEnum.Roof Then
                    bldgObj.geometry(0).roofs(i) = New bldgdescGeometryRoof
                    'vertices
                    ReDim bldgObj.geometry(0).roofs(i).vertices(rSurfacesTmp(i).NumVertices - 1)
                    For j = 0 To rSurfacesTmp(i).NumVertices - 1
                        bldgObj.geometry(0).roofs(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp(i).Vertices(j).X, Single),
                            .y = CType(rSurfacesTmp(i).Vertices(j).Y, Single),
                            .z = CType(rSurfacesTmp(i).Vertices(j).Z, Single),
                            .zSpecified = True
                        }
                    Next
                    bldgObj.geometry(0).roofs(i).space_below_id = CurrentSpaceTypeDict.Item(spaces(rSurfacesTmp(i).SpaceBelow).SpaceType)
                    bldgObj.geometry(0).roofs(i).space_below_idSpecified = True
                    bldgObj.geometry(0).roofs(i).azimuth = rSurfacesTmp(i).SurfaceAzimuth
                    bldgObj.geometry(0).roofs(i).tilt = rSurfacesTmp(i).SurfaceTilt
                    'roof structure: rafter or truss/cantilever
                    If stories(rSurfacesTmp(i).SurfaceLevel).RoofStructure = Story.RoofStructureType.Rafter Then
                        ' Structure and type come from the story at the roof surface's level;
                        ' every structure other than Rafter is written as truss/cantilever and
                        ' every roof type other than Gable as hip.
                        bldgObj.geometry(0).roofs(i).structure = bldgdescGeometryRoofStructure.rafter
                    Else
                        bldgObj.geometry(0).roofs(i).structure = bldgdescGeometryRoofStructure.trusscantilever
                    End If
                    bldgObj.geometry(0).roofs(i).structureSpecified = True
                    If stories(rSurfacesTmp(i).SurfaceLevel).RoofType = Story.RoofTypeNum.Gable Then
                        bldgObj.geometry(0).roofs(i).roof_type = bldgdescGeometryRoofRoof_type.gable
                    Else
                        bldgObj.geometry(0).roofs(i).roof_type = bldgdescGeometryRoofRoof_type.hip
                    End If
                    bldgObj.geometry(0).roofs(i).roof_typeSpecified = True
                    bldgObj.geometry(0).roofs(i).area = rSurfacesTmp(i).SurfaceArea
                    bldgObj.geometry(0).roofs(i).areaSpecified = True
                    k = rSurfacesTmp(i).SurfaceLevel - 1
                    bldgObj.geometry(0).roofs(i).story = k.ToString
                End If
            Next
            'eaves
            ReDim bldgObj.geometry(0).eaves(NumSurfaces)
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp(i).SurfaceType = Surface.SurfaceTypeEnum.Eave Then
                    ' Eaves carry geometry, azimuth, tilt and area only, with no space ids or
                    ' story.
                    bldgObj.geometry(0).eaves(i) = New bldgdescGeometryEave
                    'vertices
                    ReDim bldgObj.geometry(0).eaves(i).vertices(rSurfacesTmp(i).NumVertices - 1)
                    For j = 0 To rSurfacesTmp(i).NumVertices - 1
                        bldgObj.geometry(0).eaves(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp(i).Vertices(j).X, Single),
                            .y = CType(rSurfacesTmp(i).Vertices(j).Y, Single),
                            .z = CType(rSurfacesTmp(i).Vertices(j).Z, Single),
                            .zSpecified = True
                        }
                    Next
                    bldgObj.geometry(0).eaves(i).azimuth = rSurfacesTmp(i).SurfaceAzimuth
                    bldgObj.geometry(0).eaves(i).tilt = rSurfacesTmp(i).SurfaceTilt
                    bldgObj.geometry(0).eaves(i).area = rSurfacesTmp(i).SurfaceArea
                    bldgObj.geometry(0).eaves(i).areaSpecified = True
                End If
            Next
            'neighbor walls, floors, roofs, eaves
            AddNeighborGeometryVarsToBldgObj(rSurfacesTmp, bldgObj)
        End If
    End Sub

    ''' <summary>
    ''' Adds a second geometry entry marked neighbor and fills walls, floors, roofs and eaves from
    ''' the Neighbor surface types, with vertices and, for walls, roofs and eaves, azimuth, plus
    ''' tilt for roofs and eaves; no space ids, areas or stories. It returns unchanged when no
    ''' neighbor wall exists, even if other neighbor surfaces do.
    ''' </summary>
    Public Sub AddNeighborGeometryVarsToBldgObj(ByRef rSurfacesTmp As SurfaceArrayList, Optional ByRef bldgObj As bldgdesc = Nothing)
        Dim i, j As Integer

        Dim SurfType As Surface.SurfaceTypeEnum = Surface.SurfaceTypeEnum.NeighborWall
        If GetNumSurfacesByType(SurfType, rSurfacesTmp) = 0 Then Exit Sub 'exit if the surface type does not exist

        'start of add geometry to bldgdesc
        With bldgObj
            'Extend geometry array for 2nd item in array, neighbor walls/floors/...
            ReDim Preserve .geometry(1)
            ' Needs a bldgObj whose geometry array already exists; ReDim Preserve keeps
            ' geometry(0) and this assignment fills the new slot 1.
            bldgObj.geometry(1) = New bldgdescGeometry With {
                .house = bldgdescGeometryHouse.neighbor
            }
            'walls
            ReDim bldgObj.geometry(1).walls(NumSurfaces)
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborWall Then
                    bldgObj.geometry(1).walls(i) = New bldgdescGeometryWall
                    'vertices
                    ReDim bldgObj.geometry(1).walls(i).vertices(rSurfacesTmp.Item(i).NumVertices - 1)
                    For j = 0 To rSurfacesTmp.Item(i).NumVertices - 1
                        bldgObj.geometry(1).walls(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp.Item(i).Vertices(j).X, Single),
                            .y = CType(rSurfacesTmp.Item(i).Vertices(j).Y, Single),
                            .z = CType(rSurfacesTmp.Item(i).Vertices(j).Z, Single),
                            .zSpecified = True
                        }
                    Next
                    bldgObj.geometry(1).walls(i).azimuth = rSurfacesTmp.Item(i).SurfaceAzimuth
                End If
            Next
            'floors
            ReDim bldgObj.geometry(1).floors(NumSurfaces)
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborFloorSim Then
                    bldgObj.geometry(1).floors(i) = New bldgdescGeometryFloor
                End If
            Next
            ' Floors, roofs and eaves are created in one pass and filled in a second; the second
            ' pass relies on the first having created an object at every matching index.
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborFloorSim Then
                    'vertices
                    ReDim bldgObj.geometry(1).floors(i).vertices(rSurfacesTmp.Item(i).NumVertices - 1)
                    ' Neighbor floor vertices are reversed, matching the main building's floors.
                    Dim k As Integer = rSurfacesTmp.Item(i).NumVertices - 1
                    For j = 0 To rSurfacesTmp.Item(i).NumVertices - 1
                        bldgObj.geometry(1).floors(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp.Item(i).Vertices(k).X, Single),
                            .y = CType(rSurfacesTmp.Item(i).Vertices(k).Y, Single),
                            .z = CType(rSurfacesTmp.Item(i).Vertices(k).Z, Single),
                            .zSpecified = True
                        }
                        k -= 1
                    Next
                End If
            Next
            'roofs
            ReDim bldgObj.geometry(1).roofs(NumSurfaces)
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborRoof Then
                    bldgObj.geometry(1).roofs(i) = New bldgdescGeometryRoof
                End If
            Next
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborRoof Then
                    'vertices
                    ReDim bldgObj.geometry(1).roofs(i).vertices(rSurfacesTmp.Item(i).NumVertices - 1)
                    For j = 0 To rSurfacesTmp.Item(i).NumVertices - 1
                        bldgObj.geometry(1).roofs(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp.Item(i).Vertices(j).X, Single),
                            .y = CType(rSurfacesTmp.Item(i).Vertices(j).Y, Single),
                            .z = CType(rSurfacesTmp.Item(i).Vertices(j).Z, Single),
                            .zSpecified = True
                        }
                    Next
                    bldgObj.geometry(1).roofs(i).azimuth = rSurfacesTmp.Item(i).SurfaceAzimuth
                    bldgObj.geometry(1).roofs(i).tilt = rSurfacesTmp.Item(i).SurfaceTilt
                End If
            Next
            'eaves
            ReDim bldgObj.geometry(1).eaves(NumSurfaces)
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborEave Then
                    bldgObj.geometry(1).eaves(i) = New bldgdescGeometryEave
                End If
            Next
            For i = 0 To NumSurfaces - 1
                If rSurfacesTmp.Item(i).SurfaceType = Surface.SurfaceTypeEnum.NeighborEave Then
                    'vertices
                    ReDim bldgObj.geometry(1).eaves(i).vertices(rSurfacesTmp.Item(i).NumVertices - 1)
                    For j = 0 To rSurfacesTmp.Item(i).NumVertices - 1
                        bldgObj.geometry(1).eaves(i).vertices(j) = New coord With {
                            .x = CType(rSurfacesTmp.Item(i).Vertices(j).X, Single),
                            .y = CType(rSurfacesTmp.Item(i).Vertices(j).Y, Single),
                            .z = CType(rSurfacesTmp.Item(i).Vertices(j).Z, Single),
                            .zSpecified = True
                        }
                    Next
                    bldgObj.geometry(1).eaves(i).azimuth = rSurfacesTmp.Item(i).SurfaceAzimuth
                    bldgObj.geometry(1).eaves(i).tilt = rSurfacesTmp.Item(i).SurfaceTilt
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Under-roof spaces take their volume from GetSpaceVolumeForSpaceUnderRoof over the surfaces;
    ''' every other space sums height times area over levels 1 to 5. Example: area 1000 on level 2
    ''' and 500 on level 3, height 8 on each, give 8 × 1000 + 8 × 500 = 12000; a level with zero
    ''' area adds zero whatever its height.
    ''' </summary>
    Private Sub GetSpaceVolumes(ByRef SpaceVolume() As Single, ByRef SpaceTotalAreaByLevel(,) As Single, ByRef rSurfaces As SurfaceArrayList)
        Dim LevelNum As Short
        Dim SpaceNum As Integer

        ReDim SpaceVolume(NumSpaces)

        For SpaceNum = 0 To NumSpaces
            SpaceVolume(SpaceNum) = 0
            If spaces(SpaceNum).IsUnderRoof Then
                SpaceVolume(SpaceNum) = GetSpaceVolumeForSpaceUnderRoof(SpaceNum, rSurfaces)
            Else
                For LevelNum = 1 To 5
                    'SpaceVolume in ft^3: add the height differential * the footprint area
                    SpaceVolume(SpaceNum) += (GetSpaceHeight(LevelNum, SpaceNum) * SpaceTotalAreaByLevel(LevelNum, SpaceNum))
                Next LevelNum
            End If
        Next SpaceNum
    End Sub

    Private Sub ReplaceUncoveredSlabSpaceNums(ByRef rSurfaces As SurfaceArrayList)
        '       -reassign all slab space_above numbers to s20 (outdoor space)

        Dim i As Integer

        For i = 0 To NumSurfaces - 1
            ' The test is on the type of the space above, not its number, and applies to surfaces
            ' of every type.
            If spaces.Item(rSurfaces.Item(i).SpaceAbove).SpaceType = Space.SpaceTypeEnum.Slab Then
                rSurfaces.Item(i).SpaceAbove = 20 '"s20"
            End If
        Next
    End Sub

    Private Sub ReplaceSlabSpaceNums(ByRef rSurfaces As SurfaceArrayList)
        '       -reassign all slab space_below numbers to s19
        '       -reassign all slab space_interior and space_exterior numbers to s19

        Dim i As Integer

        ' The three references are checked independently, so one surface can have several of them
        ' set to 19.
        For i = 0 To NumSurfaces - 1
            If spaces.Item(rSurfaces.Item(i).SpaceBelow).SpaceType = Space.SpaceTypeEnum.Slab Then
                rSurfaces.Item(i).SpaceBelow = 19 '"s19"
            End If
            If spaces.Item(rSurfaces.Item(i).SpaceInterior).SpaceType = Space.SpaceTypeEnum.Slab Then
                rSurfaces.Item(i).SpaceInterior = 19 '"s19"
            End If
            If spaces.Item(rSurfaces.Item(i).SpaceExterior).SpaceType = Space.SpaceTypeEnum.Slab Then
                rSurfaces.Item(i).SpaceExterior = 19 '"s19"
            End If
        Next
    End Sub

    Private Sub ReplaceDeckOverLivingWithRoof(ByRef rSurfaces As SurfaceArrayList)
        '       -Change all sim floors below floor-only shading (decks) and not above s20 to roofs

        Dim i As Integer

        For i = 0 To NumSurfaces - 1
            If rSurfaces.Item(i).SurfaceType = Surface.SurfaceTypeEnum.FloorSim Then
                ' Only simulated floors qualify: the space above must be both shading and
                ' floor-only and the space below must not be 20. Running after the slab rewrite, a
                ' floor whose space above became 20 is judged by the flags of space 20.
                If spaces.Item(rSurfaces.Item(i).SpaceAbove).IsShading AndAlso spaces.Item(rSurfaces.Item(i).SpaceAbove).IsFloorOnly AndAlso rSurfaces.Item(i).SpaceBelow <> 20 Then
                    rSurfaces.Item(i).SurfaceType = Surface.SurfaceTypeEnum.Roof
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' GridSpaceNumStored keeps levels 0 to 7 with cells 0 to NumGridCells + 1 in each direction,
    ''' one beyond the highest cell the border checks read; undo and redo each get 16 slots, and all
    ''' stored drawing is lost.
    ''' </summary>
    Public Sub ResetGridSpaceNums()
        'Clears Grid Space Num Arrays and UndoRedoStates array
        ReDim GridSpaceNumStored(7, NumGridCells.X + 1, NumGridCells.Y + 1)
        ReDim GridSpaceNumNew(NumGridCells.X + 1, NumGridCells.Y + 1)
        ReDim GridSpaceNumDisplayed(NumGridCells.X + 1, NumGridCells.Y + 1)
        ReDim UndoStates(15)
        ReDim RedoStates(15)
    End Sub

    ''' <summary>
    ''' Compares the space in cell (CellX, CellY) with its neighbour on CellSide at the same level.
    ''' Levels 0 and above 6 always give False, and the ByRef arguments are only read.
    ''' </summary>
    Public Function AdjacentCellDiffers(ByVal LevelNum As Integer, ByRef SpaceNum As UInt16, ByRef CellX As Integer, ByRef CellY As Integer, ByRef CellSide As Short) As Boolean
        'CellSide: 0=top, 1=bottom, 2=left, 3=right
        If LevelNum = 0 OrElse LevelNum > 6 Then Return False 'If under or over story shading, always return false

        Dim AdjSpaceNum As UInt16

        Select Case CellSide
            Case 0
                If CellY > 0 Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX, CellY - 1)
                End If
            Case 1
                If CellY < NumGridCells.Y Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX, CellY + 1)
                End If
            Case 2
                If CellX > 0 Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX - 1, CellY)
                End If
            Case 3
                If CellX < NumGridCells.X Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX + 1, CellY)
                End If
        End Select

        ' At the grid edge, or for a CellSide outside 0 to 3, AdjSpaceNum keeps its default 0, so
        ' the result is True whenever SpaceNum is not 0: space 3 at CellY = 0 with side 0 differs.
        If AdjSpaceNum <> SpaceNum Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same neighbour lookup and edge behaviour as AdjacentCellDiffers, with exceptions driven by
    ''' the ignore-border flags of this space and of its neighbour.
    ''' </summary>
    Public Function AdjacentCellDiffersAboveBelow(ByVal LevelNum As Integer, ByRef SpaceNum As UInt16, ByRef CellX As Integer, ByRef CellY As Integer, ByRef CellSide As Short, ByRef isBelowLevel As Boolean) As Boolean
        'CellSide: 0=top, 1=bottom, 2=left, 3=right
        If LevelNum = 0 OrElse LevelNum > 6 Then Return False 'If under or over story shading, always return false
        ' With isBelowLevel, the IgnoreDrawingBorderOnAboveLevel flag of this space suppresses the
        ' border; without it, the IgnoreDrawingBorderOnBelowLevel flag does.
        If (isBelowLevel AndAlso spaces(SpaceNum).IgnoreDrawingBorderOnAboveLevel) OrElse
            (Not isBelowLevel AndAlso spaces(SpaceNum).IgnoreDrawingBorderOnBelowLevel) Then
            Return False 'nudged draw above or nudge draw below exception found -  prevents unwanted surface borders on above or below story levels
        End If

        Dim AdjSpaceNum As UInt16

        Select Case CellSide
            Case 0
                If CellY > 0 Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX, CellY - 1)
                End If
            Case 1
                If CellY < NumGridCells.Y Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX, CellY + 1)
                End If
            Case 2
                If CellX > 0 Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX - 1, CellY)
                End If
            Case 3
                If CellX < NumGridCells.X Then
                    AdjSpaceNum = GridSpaceNumStored(LevelNum, CellX + 1, CellY)
                End If
        End Select

        ' With isBelowLevel, a differing neighbour counts unless it carries
        ' IgnoreDrawingBorderOnAboveLevel while this space is of type NA; without it, a differing
        ' neighbour that carries IgnoreDrawingBorderOnBelowLevel gives no border.
        If AdjSpaceNum <> SpaceNum Then
            If isBelowLevel Then
                If spaces(AdjSpaceNum).IgnoreDrawingBorderOnAboveLevel AndAlso spaces(SpaceNum).SpaceType = Space.SpaceTypeEnum.NA Then
                    Return False
                Else
                    Return True
                End If
            Else
                If spaces(AdjSpaceNum).IgnoreDrawingBorderOnBelowLevel = False Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Public Function SpaceDims(ByVal MaxCell As Point, ByVal MinCell As Point) As String
        'Called by DrawEndPanForm to add length and width dims of an item being drawn
        Dim SpaceLength As Single = (MaxCell.X - MinCell.X + 1) / NumGridCells.X * DrawingAreaSize
        ' Cell ranges are inclusive, hence + 1, and each cell spans DrawingAreaSize / NumGridCells
        ' in that direction; / is floating division, so nothing is truncated. Example: cells 10 to
        ' 19 on a 100-cell axis with DrawingAreaSize 100 give 10.
        Dim SpaceWidth As Single = (MaxCell.Y - MinCell.Y + 1) / NumGridCells.Y * DrawingAreaSize
        Dim SpaceArea As Single = SpaceLength * SpaceWidth

        ' Example: a 10 by 20 extent gives "200 sqft   (10 x 20)".
        SpaceDims = CStr(SpaceArea) + " sqft" & "   (" & CStr(SpaceLength) & " x " & CStr(SpaceWidth) & ")"
    End Function

    ''' <summary>
    ''' Scans levels 5 down to 1, cells 0 to NumGridCells inclusive, and returns the first level
    ''' holding any space whose type is not NA; returns 0 when nothing is drawn, and levels 0, 6 and
    ''' 7 are never checked.
    ''' </summary>
    Private Function GetHighestLevelDrawn() As Integer
        Dim LevelNum As Integer = 0
        Dim CellX, CellY As Integer
        For i As Integer = 5 To 1 Step -1
            For CellX = 0 To _NumGridCells.X
                For CellY = 0 To _NumGridCells.Y
                    If spaces(GridSpaceNumStored(i, CellX, CellY)).SpaceType <> Space.SpaceTypeEnum.NA Then Return i
                Next
            Next
        Next
        Return LevelNum
    End Function

    ''' <summary>
    ''' True when every non-NA cell on LevelNum belongs to a space flagged
    ''' IgnoreDrawingBorderOnAboveLevel; an empty level also gives True, and LevelNum is only read.
    ''' </summary>
    Private Function GetHighestLevelDrawnIsOnlyUnderRoof(ByRef LevelNum As Integer) As Boolean
        Dim CellX, CellY As Integer
        For CellX = 0 To _NumGridCells.X
            For CellY = 0 To _NumGridCells.Y
                Dim SpaceNum As Integer = GridSpaceNumStored(LevelNum, CellX, CellY)
                If spaces(SpaceNum).SpaceType <> Space.SpaceTypeEnum.NA AndAlso spaces(SpaceNum).IgnoreDrawingBorderOnAboveLevel = False Then Return False
            Next
        Next
        Return True 'only under roof shading items were found at this level
    End Function

    ''' <summary>
    ''' Only levels 5 down to 3 are searched; the first cell whose space is under a roof, or is
    ''' floor-only shading, returns True.
    ''' </summary>
    Private Function GetRoofExists() As Boolean
        For LevelNum As Integer = 5 To 3 Step -1
            For CellX As Integer = 0 To _NumGridCells.X
                For CellY As Integer = 0 To _NumGridCells.Y
                    Dim SpaceNum As Integer = GridSpaceNumStored(LevelNum, CellX, CellY)
                    If spaces(SpaceNum).IsUnderRoof OrElse (spaces(SpaceNum).IsShading AndAlso spaces(SpaceNum).IsFloorOnly) Then Return True
                Next
            Next
        Next
        Return False
    End Function

End Class
