' Declares the command-line options that the CommandLine library fills from arguments through the
' Option attributes, and builds the help screen that library shows. All options are optional, so
' absent arguments leave the field defaults of Nothing or False.
Imports CommandLine
Imports CommandLine.Text
Imports System.Windows.Forms

Public Class cmdLineOptions

    ''' <summary>
    ''' The heading uses the running application's product name and version.
    ''' </summary>
    Private _headingInfo As CommandLine.Text.HeadingInfo = New HeadingInfo(Application.ProductName, Application.ProductVersion)

    ''' <summary>
    ''' Passing Nothing as the short name means only the long form, such as --project, is
    ''' recognized.
    ''' </summary>
    <[Option](Nothing, "project", Required:=False, HelpText:="BEopt project file to load.")> _
    Public projectFile As String = Nothing

    <[Option](Nothing, "geoInput", Required:=False, HelpText:="Geometry input file or path.")> _
    Public InputFile As String = Nothing

    <[Option](Nothing, "geoOutput", Required:=False, HelpText:="Geometry output file or path.")> _
    Public XMLOutputFile As String = Nothing

    ''' <summary>
    ''' A Boolean option acts as a switch: giving the flag sets it to True.
    ''' </summary>
    <[Option](Nothing, "simTestSuite", Required:=False, HelpText:="Generate simulation test suite XMLs.")> _
    Public simTestSuite As Boolean = False

    <[Option](Nothing, "geoTestSuite", Required:=False, HelpText:="Run the geometry test suite.")> _
    Public geoTestSuite As Boolean = False

    <[Option](Nothing, "local", Required:=False, HelpText:="Run using local developers' files.")> _
    Public isLocal As Boolean = False

    <HelpOption(HelpText:="Display this help screen.")> _
    Public Function GetUsage() As String
        Dim help As New HelpText(_headingInfo)

        help.AdditionalNewLineAfterOption = True
        help.Copyright = New CopyrightInfo("MELTEBEX", 2013)

        help.AddPreOptionsLine("")
        help.AddPreOptionsLine("Usage: BEopt.exe")
        help.AddPreOptionsLine("Usage: BEopt.exe --project=""project.BEopt""")
        help.AddPreOptionsLine("Usage: BEopt.exe --geoInput=""geo.inp""")
        help.AddPreOptionsLine("Usage: BEopt.exe --geoInput=""geo.inp"" --geoOutput=""geo.xml""")
        help.AddPreOptionsLine("Usage: BEopt.exe --geoInput=""C:\GeoInputFiles\"" --geoOutput=""C:\GeoOutputFiles\""")

        ' Lists each Option-attributed member of this instance with its HelpText.
        help.AddOptions(Me)

        help.AddPostOptionsLine("File names must include the complete path and extension. Be sure to quote paths that have spaces in them.")

        Return help
    End Function

End Class
