Imports System.Drawing
Imports System.Reflection
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Properties
Imports MELTEBEX.BEopt.BEoptUIVB
Imports MELTEBEX.BEopt.ObjLibCS

''' <summary>
''' The Site screen of a case of a new project made from the shipped library.
''' </summary>
<Collection("Main form")>
Public Class SiteTests

    ''' <summary>
    ''' Tests in the "Main form" collection run one after another under xUnit, which matters because
    ''' each one changes the shared Settings.Default and the start-up path.
    ''' </summary>
    <Fact>
    Public Sub ChoosingAWeatherFileSetsTheCasesWeather()
        Dim dir As String = Path.GetDirectoryName(GetType(SiteTests).Assembly.Location)
        ' Reflection writes the private static start-up path so that it names the test assembly's
        ' folder.
        GetType(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, dir)
        ' The user's weather and emissions as the program's start leaves them, and a downloaded weather file.
        Dim data As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        ' Both settings point at a fresh random temp folder, so only the three files copied below
        ' sit there.
        Settings.Default.EPWdir = data
        Settings.Default.EmissionsDir = data
        File.Copy(Path.Combine(dir, "Weather", "USA_CO_Denver.epw"), Path.Combine(data, "USA_CO_Denver.epw"))
        File.Copy(Path.Combine(dir, "Weather", "Download", "USA_CO_Golden.epw"), Path.Combine(data, "USA_CO_Golden.epw"))
        ' The emissions file is saved under the name that the settings give as the default, not
        ' under its shipped name.
        File.Copy(Path.Combine(dir, "Emissions", "Default.csv"), Path.Combine(data, Settings.Default.defaultCambiumCSV))
        BEoptProject.InitializeProject(String.Empty)
        Dim aCase As BEoptCase = BEoptProject.CreateCase(Settings.Default.DefaultWeatherFile)

        Using site As New SiteControl(aCase, SystemFonts.DefaultFont)
            ' Choosing the file by its bare name must leave the case holding its full path in the
            ' data folder.
            site.cmbEPWLocation.SelectedItem = "USA_CO_Golden.epw"
        End Using

        Assert.Equal(Path.Combine(data, "USA_CO_Golden.epw"), aCase.WeatherFileName)
    End Sub

    <Fact>
    Public Sub ANewCaseGetsItsRatesFromTheTariffScriptInAFolderWithASpace()
        Dim dir As String = Path.GetDirectoryName(GetType(SiteTests).Assembly.Location)
        GetType(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, dir)
        Dim tool As String = Settings.Default.OpenStudioExe
        ' The copy sits under a folder whose name has a space, so any command line built from this
        ' path must quote it.
        Dim copy As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "open studio")).FullName, "openstudio")
        File.Copy(Path.Combine(dir, tool), copy)
        Settings.Default.OpenStudioExe = copy
        Try
            BEoptProject.InitializeProject(String.Empty)
            Dim aCase As BEoptCase = BEoptProject.CreateCase(Settings.Default.DefaultWeatherFile)
            ' Zeroing the rate first makes the assertion show that building the control alone set
            ' it.
            aCase.CaseFuelOil.AvgRate = 0
            Using site As New SiteControl(aCase, SystemFonts.DefaultFont)
            End Using
            ' The script's typical fuel oil rate, with no fixed charge.
            Assert.Equal(3.0F, aCase.CaseFuelOil.AvgRate)
        Finally
            ' The setting is restored in Finally so that a failed assertion does not leave later
            ' tests using the temp copy.
            Settings.Default.OpenStudioExe = tool
        End Try
    End Sub
End Class
