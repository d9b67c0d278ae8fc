' Parses the program's command-line arguments once into a shared options object, then sends the
' run down one of three paths. The paths are headless geometry-to-XML conversion, opening one
' geometry file in the main form's plan view, or generating the simulation test-suite XMLs. Init
' must run before Process or any query, because every query reads the options object that Init
' creates on the single shared instance. Process dispatches through a table of subs filled in the
' constructor, and DefaultProcess stores the resolved geometry paths that MakeGeoXML later reads.
' Both batch paths write their XML files, dispose the main form and end the process, so they never
' return to the caller.
Imports System.IO
Imports NLog
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.ObjLibVB

Public Class CmdLineArgManager
    ''' <summary>
    ''' Created on the first call to GetCmdLineArgManagerInstance; every Shared member reads and
    ''' writes options through this one object.
    ''' </summary>
    Private Shared _instance As CmdLineArgManager
    Private _beoptOptions As CmdLineOptions
    ''' <summary>
    ''' Built in Init with settings that send parse errors to Console.Error.
    ''' </summary>
    Private _beoptParser As CommandLine.ICommandLineParser

    ''' <summary>
    ''' Copied from InputFile in DefaultProcess; it may name a file or a directory, and MakeGeoXML
    ''' branches on which one it is.
    ''' </summary>
    Private _geoInputFileOrPath As String
    Private _geoOutputFileOrPath As String

    ''' <summary>
    ''' Registers DefaultProcess under "default", the only key Process invokes; the cmdLineSubs
    ''' initializer runs before this body, so the dictionary already exists here.
    ''' </summary>
    Private Sub New()
        cmdLineSubs.Add("default", AddressOf DefaultProcess)
    End Sub

    Public Shared Function GetCmdLineArgManagerInstance() As CmdLineArgManager
        If _instance Is Nothing Then
            _instance = New CmdLineArgManager
        End If
        Return _instance
    End Function

    ''' <summary>
    ''' Replaces any earlier options and parser, then throws InvalidCmdLineArgs carrying the usage
    ''' text when parsing fails or when a project file and a geometry input are both given.
    ''' </summary>
    Public Shared Sub Init()
        Dim i = 0
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        mgr._beoptOptions = New CmdLineOptions
        mgr._beoptParser = New CommandLine.CommandLineParser(New CommandLine.CommandLineParserSettings(Console.Error))
        ' The upper bound is Count - 1, so with no arguments this is a zero-length array rather
        ' than an error.
        Dim str_Array(My.Application.CommandLineArgs.Count - 1) As String
        For Each str As String In My.Application.CommandLineArgs
            str_Array(i) = str
            i = i + 1
        Next
        If Not mgr._beoptParser.ParseArguments(str_Array, mgr._beoptOptions) Then
            Throw New InvalidCmdLineArgs(mgr._beoptOptions.GetUsage())
        End If
        ' A project file and --geoInput cannot be combined; for example, passing both stops
        ' startup here with the usage text.
        If mgr._beoptOptions.projectFile IsNot Nothing And mgr._beoptOptions.InputFile IsNot Nothing Then
            Throw New InvalidCmdLineArgs(mgr._beoptOptions.GetUsage())
        End If
    End Sub

    ''' <summary>
    ''' True only for the headless conversion case: an input and an XML output are both given and
    ''' the simulation test suite is not requested. Input alone, or the test-suite flag, keeps the
    ''' UI visible.
    ''' </summary>
    Public Shared Function HideUI() As Boolean
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        If mgr._beoptOptions.InputFile IsNot Nothing And mgr._beoptOptions.XMLOutputFile IsNot Nothing And Not mgr._beoptOptions.simTestSuite Then
            HideUI = True
        Else
            HideUI = False
        End If
    End Function

    Public Shared Function ProjectFile() As String
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        Return mgr._beoptOptions.projectFile
    End Function

    ''' <summary>
    ''' Returns the input path only when no XML output was given, meaning the file should be opened
    ''' in the UI; otherwise it returns an empty string, so callers can test it with
    ''' String.IsNullOrEmpty.
    ''' </summary>
    Public Shared Function GeoInputArgOnly() As String
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        If mgr._beoptOptions.InputFile IsNot Nothing And mgr._beoptOptions.XMLOutputFile Is Nothing Then
            Return mgr._beoptOptions.InputFile
        Else
            Return String.Empty
        End If
    End Function

    Public Shared Function RunGeoTestSuite() As Boolean
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        Return mgr._beoptOptions.geoTestSuite
    End Function

    Public Shared Function IsSimTestSuite() As Boolean
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        Return mgr._beoptOptions.simTestSuite
    End Function
    Public Shared Function IsLocal() As Boolean
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        Return mgr._beoptOptions.isLocal
    End Function

    ''' <summary>
    ''' Runs DefaultProcess through the dispatch table; Init must have run first or the options are
    ''' Nothing.
    ''' </summary>
    Public Shared Sub Process()
        Dim mgr = CmdLineArgManager.GetCmdLineArgManagerInstance()
        Dim cmdLineSubs = mgr.cmdLineSubs
        cmdLineSubs("default").Invoke()
    End Sub

    ''' <summary>
    ''' Loads geometry from the file into the first case, applies the timestep and weather file read
    ''' from it, then redraws the plan view on the first case tab. The main form must already exist,
    ''' and its first tab must be a CaseTabPage.
    ''' </summary>
    Friend Shared Sub OpenSingleFileDrawing(ByVal inputFile As String)
        Dim weatherFile As String
        Dim timestepFromInputFile As Integer

        With BEoptProject.Cases(0)
            Dim caseInput As Tuple(Of String, Integer) = DrawingGeometry.RetrieveCaseInput(.DwgGeo, inputFile) 'allow weather file to populate in dialog
            weatherFile = caseInput.Item1
            timestepFromInputFile = caseInput.Item2
            ' A timestep of 0 from the file means none was given, so the case keeps its current
            ' timestep.
            If timestepFromInputFile <> 0 Then
                BEoptProject.Cases(0).Timestep = timestepFromInputFile
            End If
            ' Only the file name is kept and re-rooted in the EPWdir setting; for example, a
            ' stored path ending in abc.epw becomes EPWdir\abc.epw.
            If Not String.IsNullOrEmpty(weatherFile) Then BEoptProject.Cases(0).WeatherFileName = IO.Path.Combine(Properties.Settings.Default.EPWdir, IO.Path.GetFileName(weatherFile))
        End With

        BEoptProject.Cases(0).DwgGeo.AddVarsToBldgObj(True, False)
        CType(BEopt_MainForm.tbCases.TabPages(0), CaseTabPage).GeoControl.PlanView.Draw()
    End Sub

    ''' <summary>
    ''' MakeSimTestSuiteXMLs ends the process when it completes, so the path checks and geometry
    ''' steps below run only when the test-suite flag is off.
    ''' </summary>
    Private Sub DefaultProcess()
        If _beoptOptions.simTestSuite Then
            MakeSimTestSuiteXMLs()
        End If

        _geoInputFileOrPath = _beoptOptions.InputFile
        _geoOutputFileOrPath = _beoptOptions.XMLOutputFile

        If _geoInputFileOrPath IsNot Nothing OrElse _beoptOptions.simTestSuite Then
            If Not IO.File.Exists(_geoInputFileOrPath) AndAlso Not IO.Directory.Exists(_geoInputFileOrPath) Then
                Throw New InvalidCmdLineArgs("Could not find geometry input file: " + _geoInputFileOrPath + ". Aborting...")
            End If
            ' A directory input needs an output that is given and is not an existing file; the
            ' output directory itself may not exist yet, because MakeGeoXML creates it.
            If IO.Directory.Exists(_geoInputFileOrPath) Then
                If _geoOutputFileOrPath Is Nothing OrElse IO.File.Exists(_geoOutputFileOrPath) Then
                    Throw New InvalidCmdLineArgs("If --geoInput is a directory, --geoOutput must be provided as a directory. Aborting...")
                End If
            End If
            ' A file input with an existing directory as the output is rejected; a new output path
            ' is treated as a file name.
            If IO.File.Exists(_geoInputFileOrPath) AndAlso IO.Directory.Exists(_geoOutputFileOrPath) Then
                Throw New InvalidCmdLineArgs("If --geoInput is a file, --geoOutput must also be a file. Aborting...")
            End If
            ' With an output the run converts to XML and exits; without one, the single file is
            ' opened in the UI instead.
            If _geoOutputFileOrPath IsNot Nothing Then
                MakeGeoXML()
            Else
                OpenSingleFileDrawing(_geoInputFileOrPath)
            End If
        End If
    End Sub

    'No option assigned for a category (in the test inputs file) will be represented by selecting the first option for that category (done in code below) 
    'Note also that for the set of buildings provided here (and for now, existing buildings), no design options are selected.
    Private Sub MakeSimTestSuiteXMLs()

        ' The test folders are shipped beside the program with its other data.
        Dim testInpDir As String = IO.Path.Combine({ApplicationInfo.StartupPath, "Tests", "Simulation"})
        ' Inputs holds the *.inp geometry files and Dependents.txt; Outputs is deleted and rebuilt
        ' with one subfolder per input file.
        Dim testIndDir As String = Path.Combine(testInpDir, "Inputs")
        Dim testOutDir As String = Path.Combine(testInpDir, "Outputs")
        If Not IO.Directory.Exists(testIndDir) Then Throw New Exception("Cannot find Simulation Test input dir.")

        'Clear entire output directory first
        CommonMethods.DirDeleteIfExists(testOutDir)

        ' The same case and default design are reused for every input file; OpenSingleFileDrawing
        ' reloads case 0's geometry on each pass.
        Dim case1 = BEoptProject.Cases(0)
        Dim design As BEoptDesign = BEoptProject.Cases(0).GetDesign(BEoptDesign.DesignTypeEnum.Default)

        'Get dependents (if any) that need to be addressed
        Dim simTestSelectionDependents As IList(Of Tuple(Of OptionType, [Option])) = GetDependents(testIndDir)

        ' Each input gets its own output folder named after the file, so Ranch.inp writes into
        ' Outputs\Ranch.
        For Each filename As String In IO.Directory.GetFiles(testIndDir, "*.inp")
            OpenSingleFileDrawing(filename)
            ' Created fresh for each input file and shared by every option's XML generated for
            ' that file.
            Dim bldgSchedList As IDictionary(Of String, bldgdesc) = New Dictionary(Of String, bldgdesc)
            Dim outFileDir = Path.Combine(testOutDir, Path.GetFileNameWithoutExtension(filename))
            CommonMethods.MkDirIfNotExists(outFileDir)
            ' Each visible category yields one XML for each of its options flagged
            ' RunInSimulationTests.
            For Each cc In case1.CaseCategories
                If cc.IsCategoryVisible Then
                    'If the category provides types (e.g., BuildingType), then cc.RequiresDesignOptions. Equipment, however, might provide some HVAC categories (which do not
                    'require a selection in the tests file because a choice is automatic depending on what is selected in another category, e.g., refrig. charge only in a system with refrig.)
                    'So, in this next loop, cc.RequiresDesignOptions is determined on the basis of whether the category provides other categories.

                    'Determine if this category is an HVAC category, i.e., if because it is an HVAC category, no type requires a selection and, therefore, this category is not selectable
                    Dim allTypesAreNone As Boolean = False

                    ' Set when any type this category provides has RequiresOption; for such
                    ' categories the None option is skipped below.
                    For Each categoryProvideType In cc.Category.ProvideTypes
                        If categoryProvideType.RequiresOption Then allTypesAreNone = True
                    Next

                    For Each opt In cc.Category.Options.Where(Function(o2) o2.RunInSimulationTests).Select(Function(o2) o2)
                        If allTypesAreNone And opt.IsNone Then Continue For 'the category is an HVAC category, no simulation required

                        'Select only for this option
                        design.MassSelect = True
                        ' Rebuilds the whole selection: the tested option alone in its own
                        ' category, and each other category's RetrofitDefaultOptionId option. Each
                        ' XML therefore differs from the baseline in one category, plus any
                        ' dependents.
                        For Each cc2 In case1.CaseCategories
                            For Each desOpt In cc2.Category.AvailableDesignOptionsForCategory(design, True)
                                desOpt.Selected = False
                                If desOpt.Option.CategoryId = cc.CategoryId Then
                                    If desOpt.OptionID = opt.ID Then desOpt.Selected = True
                                Else
                                    'set to the retrofit default
                                    If desOpt.Option.ID = desOpt.Option.Category.RetrofitDefaultOptionId Then desOpt.Selected = True
                                End If
                            Next
                        Next

                        'Now loop over dependents, if any
                        For Each dependent In simTestSelectionDependents
                            ' When the tested option's type appears in Dependents.txt, the listed
                            ' option is forced on in its category, and the categories its provided
                            ' types supply are set to their None options.
                            If opt.OptionTypeId = dependent.Item1.OptionTypeId Then
                                'An option, which the currently selected option depends upon, has been found
                                'We need to select this option
                                Dim depDesOpt = dependent.Item2.Category.AvailableDesignOptionsForCategory(design, True).Where(Function(desOpt) desOpt.OptionID = dependent.Item2.ID).Select(Function(desOpt) desOpt).FirstOrDefault
                                ' Existing selections in the dependent's category are cleared
                                ' first, so that category ends with only the dependent selected.
                                For Each currentDesOpt In design.SelectedDesignOptionsInCategory(depDesOpt.Option.Category)
                                    currentDesOpt.Selected = False
                                Next
                                depDesOpt.Selected = True
                                'Make selections for all other categories that require selection!
                                For Each type In dependent.Item2.Category.ProvideTypes
                                    For Each depCat In type.Categories
                                        ' The dependent's own category is skipped so the selection
                                        ' just made is not overwritten with None.
                                        If depCat.ID = dependent.Item2.Category.ID Then Continue For 'don't set the selected dependent since this is the category of the dependent
                                        For Each desopt In design.DesignOptionsInCategory(depCat)
                                            If desopt.Option.IsNone Then
                                                desopt.Selected = True
                                            Else
                                                desopt.Selected = False
                                            End If
                                        Next
                                    Next
                                Next 'type
                            End If
                        Next

                        ' Called while MassSelect is still set; MassSelect is cleared only after
                        ' this reset.
                        design.ResetRelatedCategoryProvideOptions(cc.Category)
                        If design.MassSelect Then design.MassSelect = False

                        ' Simulates the current selection with Utility as all three sizing choices
                        ' and this case as the context.
                        Dim sim As New Simulation(design.SelectedDesignOptions, HVACsizeType.Utility, HVACsizeType.Utility, HVACsizeType.Utility, Nothing, Nothing, Nothing, case1)
                        Dim xmlStr As String = BEoptXML.CreateXMLFromSimulation(case1, sim, bldgSchedList, Application.ProductVersion)
                        ' An empty XML result writes no file for this option.
                        If Not String.IsNullOrEmpty(xmlStr) Then
                            ' The name is the category XmlName plus the lowercased option name.
                            ' For example, XmlName Walls with option R-13, 2x4 becomes
                            ' Walls_r-13,_2x4.xml after spaces, then Walls_r-13__2x4.xml after
                            ' commas, then Walls_r13__2x4.xml after the dash is removed, and
                            ' finally Walls_r13_2x4.xml after collapsing.
                            Dim outFileName As String = cc.Category.XmlName + "_" + opt.Name.ToLower.Replace(".", "_") + ".xml"
                            outFileName = outFileName.Replace(" ", "_")
                            outFileName = outFileName.Replace(",", "_")
                            outFileName = outFileName.Replace("-", "")
                            outFileName = outFileName.Replace("(", "")
                            outFileName = outFileName.Replace(")", "")
                            outFileName = outFileName.Replace("^", "")
                            outFileName = outFileName.Replace("=", "")
                            For Each invalidChar As Char In Path.GetInvalidFileNameChars
                                outFileName = outFileName.Replace(invalidChar.ToString, "_")
                            Next
                            ' One Replace pass turns a___b into a__b, so the loop repeats until no
                            ' double underscore remains, giving a_b.
                            Do While outFileName.Length > outFileName.Replace("__", "_").Length
                                outFileName = outFileName.Replace("__", "_")
                            Loop
                            Dim xmlWriter = CommonMethods.FileCreateText(Path.Combine(outFileDir, outFileName))
                            xmlWriter.Write(xmlStr)
                            xmlWriter.Close()
                        End If
                    Next
                End If
            Next
        Next
        ' Disposed here, on the form's own thread: left to finalizers at End, its tool-strip
        ' controls crash Mono's shutdown.
        BEopt_MainForm.Dispose()
        End
    End Sub

    ''' <summary>
    ''' Reads Dependents.txt as pairs of an OptionTypeID=&lt;integer&gt; line followed by a
    ''' DependsOnOptionGUID=&lt;guid&gt; line; each GUID pairs with the most recent type id, and
    ''' blank or other lines are skipped. A type or option that cannot be found shows a message box
    ''' and ends the process; malformed numbers or GUIDs make Parse throw.
    ''' </summary>
    Private Function GetDependents(simTestInputDir As String) As IList(Of Tuple(Of OptionType, [Option]))
        Dim optTypeId As Integer
        Dim depOptGuid As Guid

        Dim depList As IList(Of Tuple(Of OptionType, [Option])) = New List(Of Tuple(Of OptionType, [Option]))
        Dim depSr As New StreamReader(Path.Combine(simTestInputDir, "Dependents.txt"))
        Dim line As String = depSr.ReadLine
        Do Until line Is Nothing
            line = line.Trim
            If line.Length > 0 Then
                If line.StartsWith("OptionTypeID=") Then
                    ' If a GUID line comes before any type line, optTypeId keeps its default of 0.
                    optTypeId = Integer.Parse(line.Substring(line.IndexOf("=") + 1))
                ElseIf line.StartsWith("DependsOnOptionGUID=") Then
                    depOptGuid = Guid.Parse(line.Substring(line.IndexOf("=") + 1))
                    ' The first option type with a matching id wins.
                    Dim optTypeResult As OptionType = BEoptProject.AllOptionTypes.Where(Function(optType) optType.OptionTypeId = optTypeId).Select(Function(optType) optType).FirstOrDefault
                    If optTypeResult Is Nothing Then
                        MessageBox.Show("Dependents.txt: Cannot find option type (" + optTypeId.ToString + "). Aborting...", "BEopt Test Suite")
                        depSr.Close()
                        End
                    End If
                    Dim optResult As [Option] = BEoptProject.AllOptions.Where(Function(opt) opt.ID = depOptGuid).Select(Function(opt) opt).FirstOrDefault
                    If optResult Is Nothing Then
                        MessageBox.Show("Dependents.txt: Cannot find dependent option (" + depOptGuid.ToString + "). Aborting...", "BEopt Test Suite")
                        depSr.Close()
                        End
                    End If
                    depList.Add(New Tuple(Of OptionType, [Option])(optTypeResult, optResult))
                End If
            End If
            line = depSr.ReadLine
        Loop
        depSr.Close()
        Return depList
    End Function

    ''' <summary>
    ''' Maps each input to an output path, then writes one geometry XML for each input using case 0.
    ''' In directory mode every file directly inside the input folder, of any extension, maps to
    ''' &lt;output&gt;\&lt;name&gt;.xml, and the output folder is created if needed. An empty XML
    ''' result writes no file.
    ''' </summary>
    Private Sub MakeGeoXML()

        Dim inputOuputXMLMapper As IDictionary(Of String, String) = New Dictionary(Of String, String)

        If IO.Directory.Exists(_geoInputFileOrPath) Then
            'Inputfile is a directory
            For Each inputFile In IO.Directory.GetFiles(_geoInputFileOrPath)
                ' Keys are the distinct paths returned by GetFiles, so Add cannot meet a duplicate
                ' key.
                inputOuputXMLMapper.Add(inputFile, IO.Path.Combine(_geoOutputFileOrPath, Path.GetFileNameWithoutExtension(inputFile) + ".xml"))
            Next
            If Not IO.Directory.Exists(_geoOutputFileOrPath) Then
                MkDir(_geoOutputFileOrPath)
            End If
        Else
            'single file
            inputOuputXMLMapper.Add(_geoInputFileOrPath, _geoOutputFileOrPath)
        End If

        For Each inputFile In inputOuputXMLMapper.Keys
            Dim geoDescStr As String = BEoptXML.CreateXMLFromGeometry(BEoptProject.Cases(0), BEoptProject.Cases(0).DwgGeo, False, inputFile, Application.ProductVersion)
            If Not String.IsNullOrEmpty(geoDescStr) Then
                Dim writer = CommonMethods.FileCreateText(inputOuputXMLMapper(inputFile))
                writer.Write(geoDescStr)
                writer.Close()
            End If
        Next
        ' Disposed here, as in MakeSimTestSuiteXMLs: left to finalizers at End, its controls
        ' crash Mono's shutdown and the exit code is lost.
        BEopt_MainForm.Dispose()
        End
    End Sub

    ''' <summary>
    ''' Thrown for unusable arguments; Init passes the usage text, the path checks pass a specific
    ''' message, and the parameterless form uses a generic one.
    ''' </summary>
    Public Class InvalidCmdLineArgs
        Inherits Exception

        Public Sub New()
            MyBase.New("Invalid command line argument(s).")
        End Sub

        Public Sub New(ByVal new_message As String)
            MyBase.New(new_message)
        End Sub
    End Class

    Private Delegate Sub cmdLineSub()
    ''' <summary>
    ''' Filled only in the constructor with the "default" entry that Process looks up.
    ''' </summary>
    Private ReadOnly cmdLineSubs As New Dictionary(Of String, cmdLineSub)
End Class
