' Declares the application's command-line switches and builds its help screen. The parser library
' fills the public fields from the switches and, when help is requested, calls GetUsage, which
' assembles a heading, usage examples, the generated option list and a closing note.
Imports CommandLine
Imports CommandLine.Text

Public Class CmdLineOptions
    ''' <summary>
    ''' The heading uses the application's own product name and version, read once when the options
    ''' object is created.
    ''' </summary>
    Private ReadOnly _headingInfo As New HeadingInfo(Application.ProductName, Application.ProductVersion)

    ''' <summary>
    ''' Passing Nothing as the short name makes every switch long-form only, as in --project=value,
    ''' and any switch left out keeps its default.
    ''' </summary>
    <[Option](Nothing, "project", Required:=False, HelpText:="BEopt project file to load.")> Public projectFile As String = Nothing
    <[Option](Nothing, "geoInput", Required:=False, HelpText:="Geometry input file or path.")> Public InputFile As String = Nothing
    <[Option](Nothing, "geoOutput", Required:=False, HelpText:="Geometry output file or path.")> Public XMLOutputFile As String = Nothing
    <[Option](Nothing, "simTestSuite", Required:=False, HelpText:="Generate simulation test suite XMLs.")> Public simTestSuite As Boolean = False
    <[Option](Nothing, "geoTestSuite", Required:=False, HelpText:="Run the geometry test suite.")> Public geoTestSuite As Boolean = False
    <[Option](Nothing, "local", Required:=False, HelpText:="Run using local developers' files.")> Public isLocal As Boolean = False

    <HelpOption(HelpText:="Display this help screen.")>
    Public Function GetUsage() As String
        Dim help As New HelpText(_headingInfo) With {
          .AdditionalNewLineAfterOption = True,
          .Copyright = New CopyrightInfo("TALLEVAN", 2025)
        }
        help.AddPreOptionsLine("")
        help.AddPreOptionsLine("Usage: BEopt.exe")
        help.AddPreOptionsLine("Usage: BEopt.exe --project=""project.BEopt""")
        help.AddPreOptionsLine("Usage: BEopt.exe --geoInput=""geo.inp""")
        help.AddPreOptionsLine("Usage: BEopt.exe --geoInput=""geo.inp"" --geoOutput=""geo.xml""")
        help.AddPreOptionsLine("Usage: BEopt.exe --geoInput=""C:\GeoInputFiles\"" --geoOutput=""C:\GeoOutputFiles\""")
        ' Option lines come from the attributes on this instance's fields, so a newly added field
        ' shows up here without further changes.
        help.AddOptions(Me)
        help.AddPostOptionsLine("File names must include the complete path and extension. Be sure to quote paths that have spaces in them.")
        Return help
    End Function
End Class
