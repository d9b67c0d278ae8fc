Imports System.Windows.Forms
Imports MELTEBEX.BEopt.ObjLibVB

Public Class GeometryTests
    ' An L-shaped one-story house on a slab with an unfinished attic, saved as a case stores it:
    ' levels joined by "^", rows by "|" (with or without one after the last row), one space
    ' character per 1 ft cell.
    Private Shared Function LShapedHouse(lastRowEnd As String) As String
        Dim level = Function(c As Char) String.Join("|", Enumerable.Range(1, 40).Select(Function(y) New String(c, If(y <= 20, 40, 20)))) & lastRowEnd
        Return "0|^" & level("S"c) & "^" & level("L"c) & "^" & level("A"c)
    End Function

    ''' <summary>The house loaded as the project loads a case, with stories 0 to 6 and pitch 0.5 roofs.</summary>
    Private Shared Function LoadedHouse(lastRowEnd As String) As DrawingGeometry
        Dim geo As New DrawingGeometry(1, 50, 4, 8, 1, 0, 0, 3, LShapedHouse(lastRowEnd), 1, 0, 0, 0, 0, 1, 3, 2, Nothing)
        For lvl As Short = 0 To 6
            geo.stories.Add(New Story(lvl, If(lvl >= 2 AndAlso lvl <= 5, 8.0, CType(Nothing, Double?)), Story.RoofTypeNum.Gable,
                                      Story.RoofStructureType.TrussCantilever, If(lvl >= 3 AndAlso lvl <= 5, 0.5, CType(Nothing, Double?)), CType(lvl, Story.StoryTypeEnum)))
        Next
        geo.UpdateCellPos(2000, 2000, 10, 10)
        Return geo
    End Function

    <Theory>
    <InlineData("|")>
    <InlineData("")>
    Public Sub SavedDrawing_GivesTheBuildingDescriptionOfItsSurfaces(lastRowEnd As String)
        Dim geo As DrawingGeometry = LoadedHouse(lastRowEnd)
        Using form As New Form(), view As New OpenTK.GLControl()
            form.Controls.Add(view)
            form.Show()
            geo.DwgRenderer = New DrawingRendering(view, 0, 0, 1)
            Dim bldg As bldgdesc = Nothing
            geo.AddVarsToBldgObj(True, False, bldg)

            With bldg.geometry(0)
                Dim living = .spaces.First(Function(s) s IsNot Nothing AndAlso s.spacetype = spacetypeType.Living)
                Assert.Equal(1200.0F, living.floor_area_level(0))
                Assert.Equal(9600.0F, living.volume)
                Dim walls = .walls.Where(Function(w) w IsNot Nothing).ToList()
                Assert.Equal(1280.0F, walls.Where(Function(w) w.story = "1").Sum(Function(w) w.area))
                ' Each of the three wing ends is a 20 ft gable, 5 ft high.
                Assert.Equal({50.0F, 50.0F, 50.0F}, walls.Where(Function(w) w.story = "2").Select(Function(w) w.area))
                Dim roofs = .roofs.Where(Function(r) r IsNot Nothing).ToList()
                Assert.All(roofs, Sub(r) Assert.Equal(bldgdescGeometryRoofRoof_type.gable, r.roof_type))
                Assert.Equal(1200 * Math.Sqrt(1.25), roofs.Sum(Function(r) r.area), 1)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub CellsInTheLastColumnAndRow_AreKeptOnSaveAndReload()
        Dim geo As DrawingGeometry = LoadedHouse("|")
        Dim living As UShort = geo.GridSpaceNumStored(2, 10, 10)
        geo.GridSpaceNumStored(2, 200, 10) = living
        geo.GridSpaceNumStored(2, 10, 200) = living

        geo.SetSpaceStrings(geo.SpacesDrawnRepresentation)

        Assert.Equal({living, living}, {geo.GridSpaceNumStored(2, 200, 10), geo.GridSpaceNumStored(2, 10, 200)})
    End Sub

    <Fact>
    Public Sub AnAtticDrawnBesideTheHouse_GetsAStoryAndAFoundationUnderIt()
        Dim geo As DrawingGeometry = LoadedHouse("|")
        ' As the drawing view edits the attic level: one undo step, then the cell painted with the house's attic space.
        geo.SetActiveLevel(3)
        Array.Copy(geo.GridSpaceNumNew, geo.GridSpaceNumDisplayed, geo.GridSpaceNumNew.Length)
        geo.SaveUndoState(New List(Of UndoRedoCell))
        geo.GridSpaceNumDisplayed(40, 40) = geo.GridSpaceNumStored(3, 10, 10)

        geo.AutoDraw()

        ' Level 0 holds no space; the house's foundation (1) and unfinished story (6) fill the levels under the attic.
        Assert.Equal({0, 1, 6, geo.GridSpaceNumStored(3, 10, 10)}, Enumerable.Range(0, 4).Select(Function(l) CInt(geo.GridSpaceNumStored(l, 40, 40))))
    End Sub

    <Fact>
    Public Sub RoofEdges_OfAnLShapedOutline_AreItsHipsValleyAndRidges()
        Dim outline = {New RoofPoint(0, 0, 0), New RoofPoint(40, 0, 0), New RoofPoint(40, 20, 0),
                       New RoofPoint(20, 20, 0), New RoofPoint(20, 40, 0), New RoofPoint(0, 40, 0)}
        Dim edges = New EdgeGeneratorCOM().GetRoofEdgesCOM(outline).
            Select(Function(e) String.Join("-", {e(0), e(1)}.Select(Function(p) $"{p.X},{p.Y}").OrderBy(Function(s) s))).OrderBy(Function(s) s)
        ' Two ridges meet where the valley from the inside corner ends; every outer corner has a hip.
        Assert.Equal({"0,0-10,10", "0,40-10,30", "10,10-10,30", "10,10-20,20", "10,10-30,10", "10,30-20,40", "30,10-40,0", "30,10-40,20"}, edges)
    End Sub
End Class
