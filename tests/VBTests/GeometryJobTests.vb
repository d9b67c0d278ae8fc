Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Properties
Imports MELTEBEX.BEopt.BEoptUIVB
Imports MELTEBEX.BEopt.ObjLibCS

''' <summary>
''' The geometry jobs of the main program: a geometry input file opened or converted, and the plan view's undo and redo.
''' </summary>
<Collection("Main form")>
Public Class GeometryJobTests
    ' A 30 x 20 ft living space and a 12 x 20 ft garage on a slab, under an attic and a garage roof.
    Friend Shared ReadOnly HouseFile As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(GeometryJobTests).Assembly.Location), "..", "..", "..", "data", "geometry", "00001_house.inp"))

    <Fact>
    Public Sub GeometryInputFile_ConvertsToTheBuildingDescriptionOfItsSpaces()
        Using form = MainFormTests.StartMainForm()
            ' As --geoInput with --geoOutput converts it, into the first case.
            Dim xml = XElement.Parse(BEoptXML.CreateXMLFromGeometry(BEoptProject.Cases(0), BEoptProject.Cases(0).DwgGeo, False, HouseFile, "3.0.0"))

            Dim space = Function(type As String) xml.<geometry>.<spaces>.<space>.Single(Function(s) s.@spacetype = type)
            Dim areas = Function(type As String) space(type).<floor_area_level>.<item>.Select(Function(i) CSng(i.Value))
            Assert.Equal({600.0F, 0, 0, 0}, areas("Living"))
            Assert.Equal({240.0F, 0, 0, 0}, areas("Garage"))
            Assert.Equal({0.0F, 600, 0, 0}, areas("UnfinishedAttic"))
            Assert.Equal("4800", space("Living").@volume)
            Assert.Equal("3", xml.<geometry>.@num_bedrooms)
            ' The file's time step becomes the case's.
            Assert.Equal(60, BEoptProject.Cases(0).Timestep)

            ' A two-story wing beside a one-story part with 1.25 ft eaves: the lower roof cuts the
            ' wing's side wall between two height samples.
            xml = XElement.Parse(BEoptXML.CreateXMLFromGeometry(BEoptProject.Cases(0), BEoptProject.Cases(0).DwgGeo, False, Path.Combine(Path.GetDirectoryName(HouseFile), "00002_two_story_wing.inp"), "3.0.0"))
            Assert.Equal({1200.0F, 300, 0, 0}, areas("Living"))
            Assert.Equal({0.0F, 900, 300, 0}, areas("UnfinishedAttic"))
            ' The next main form's new project would ask to save this one.
            ApplicationInfo.IsProjectDirty = False
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DrawnSpace_IsTakenAwayByUndoAndBroughtBackByRedo()
        ' --geoInput alone opens the file in the first case's drawing.
        Using form = MainFormTests.StartMainForm("--geoInput", HouseFile)
            Dim geo = CType(form.tbCases.TabPages(0), CaseTabPage).GeoControl
            Dim view = geo.PlanView
            Assert.Equal("600", geo.txt_FFA.Text)
            Assert.True(BEoptProject.Cases(0).WeatherFileName.EndsWith("USA_CO_Denver.epw"))

            ' A 10 x 5 ft living space dragged out beside the house on the first story.
            Dim at = Function(cellX As Integer, cellY As Integer) New MouseEventArgs(MouseButtons.Left, 1, CInt(view.DwgGeo.CellPos.LeftGS(cellX)) + 2, CInt(view.DwgGeo.CellPos.TopGS(cellY)) + 2, 0)
            Dim mouse = Sub(name As String, e As MouseEventArgs) GetType(Drawing).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {e})
            mouse("OnMouseDown", at(60, 60))
            mouse("OnMouseMove", at(69, 64))
            mouse("OnMouseUp", at(69, 64))
            Assert.Equal("650", geo.txt_FFA.Text)

            geo.UndoButton.PerformClick()
            Assert.Equal("600", geo.txt_FFA.Text)
            geo.RedoButton.PerformClick()
            Assert.Equal("650", geo.txt_FFA.Text)
            ' The next main form's new project would ask to save this one.
            ApplicationInfo.IsProjectDirty = False
            form.Close()
        End Using
    End Sub
End Class
