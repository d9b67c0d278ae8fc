' Manages the main form's project lifecycle: creating, opening, saving and closing a project, and
' building or tearing down one tab page per case. Opening checks the file's version first, then
' discards the current project and its tabs, and extracts the archive on a BackgroundWorker while
' the UI thread pumps messages. The extracted files go into the weather folder, the CustomRates
' folder or the temp output folder, with SQLite files renamed to a fresh GUID that is also stored
' as DBManagement.TempDBName. Only after that does InitializeProject run and tabs get built in
' DisplayOrder. Saving calls BEoptProject.SaveAs and then ZipFiles, and event handlers are removed
' before being added so repeated calls keep a single subscription.
#Region "Imports"
Imports MELTEBEX.BEopt.BEoptCommon.ApplicationInfo
Imports MELTEBEX.BEopt.ObjLibCS
Imports System.ComponentModel
Imports MELTEBEX.BEopt.BEoptCommon.ExchangeFiles
Imports MELTEBEX.BEopt.GeometryCreationVB
Imports MELTEBEX.BEopt.UICS
Imports System.IO
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonMethods

Imports NLog

#End Region

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the exception from the last extraction, if any. UnzipFiles resets it to Nothing before
    ''' starting, and the completed handler fills it from e.Error. An exception thrown inside DoWork
    ''' therefore reaches OpenProject here instead of being raised on the UI thread.
    ''' </summary>
    Private _unzipError As Exception

#Region "Adding Tabs"

#End Region

    ''' <summary>
    ''' Sets up weather and emission dirs
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetUpLocalWeatherAndEmissionDirs()
        ' Root under which the default weather and emissions folders are built when their settings
        ' are still empty.
        Dim Dir As String = GetTempInputDir("")
        ' An empty setting gets the default "<input dir>\Weather" and is saved at once, so later
        ' runs reuse the same folder.
        If Properties.Settings.Default.EPWdir.Length = 0 Then
            Properties.Settings.Default.EPWdir = Path.Combine(Dir, "Weather")
            Properties.Settings.Default.Save()
        End If

        If Not Directory.Exists(Properties.Settings.Default.EPWdir) Then MkDir(Properties.Settings.Default.EPWdir)
        ' Copies the weather file, if it doesn't already exist
        If Directory.Exists(Properties.Settings.Default.EPWdir) Then
            Dim srcWeatherPath As String = Path.Combine(StartupPath, Properties.Settings.Default.WeatherDirectory)
            ' Only names ending in ".epw" are copied, and the EndsWith check is case-sensitive.
            ' Files already in the target are never overwritten, so existing weather files are
            ' kept.
            For Each StationFile As String In Directory.GetFiles(srcWeatherPath, "*.*")
                If StationFile.EndsWith(".epw") Then
                    Dim StationFileFileName As String = Path.GetFileName(StationFile)
                    If Not File.Exists(Path.Combine(Properties.Settings.Default.EPWdir, StationFileFileName)) Then
                        CommonMethods.FileCopy(Path.Combine(srcWeatherPath, StationFileFileName), Path.Combine(Properties.Settings.Default.EPWdir, StationFileFileName), False, 5, 1000, _logger, False)
                    End If
                End If
            Next
        End If

        If Properties.Settings.Default.EmissionsDir.Length = 0 Then
            Properties.Settings.Default.EmissionsDir = Path.Combine(Dir, "Data", "Emissions")
            Properties.Settings.Default.Save()
        End If
        If Not Directory.Exists(Properties.Settings.Default.EmissionsDir) Then MkDir(Properties.Settings.Default.EmissionsDir)
        If Directory.Exists(Properties.Settings.Default.EmissionsDir) Then
            Dim srcCambiumPath As String = Path.Combine(StartupPath, Properties.Settings.Default.CambiumDirectory)
            ' Each CSV is copied with a fixed prefix, so "abc.csv" becomes "Cambium2021_abc.csv".
            ' Files already present under that name are skipped.
            For Each EmFile As String In Directory.GetFiles(srcCambiumPath, "*.csv")
                Dim EmFileName As String = Path.GetFileName(EmFile)
                Const CambiumBaseYear = 2021
                Dim destFile = Path.Combine(Properties.Settings.Default.EmissionsDir, $"Cambium{CambiumBaseYear}_{EmFileName}")
                If Not File.Exists(destFile) Then
                    CommonMethods.FileCopy(Path.Combine(srcCambiumPath, EmFileName), destFile, False, 5, 1000, _logger, False)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Updates the titlebar text.
    ''' </summary>
    Private Sub UpdateTitlebar()
        ' Titlebar update without forcing the application-type suffix.
        UpdateTitlebar(False)
    End Sub

    ''' <summary>
    ''' Updates the titlebar text.
    ''' </summary>
    Private Sub UpdateTitlebar(ByVal ForceSuffixStrDisplayed As Boolean)

        ' Reduces the cases' application types to a single label. With tab types A, A, B it goes
        ' "A", "A", then "Mixed Application Type", and once mixed it stays mixed. With no tabs the
        ' label stays empty.
        Dim AppTypeStr As String = String.Empty
        For Each CaseTab As CaseTabPage In tbCases.TabPages
            Dim aCaseAppType = BEoptProject.AppTypeName(CaseTab.ParentCase.ApplicationType)
            If Not String.IsNullOrEmpty(AppTypeStr) AndAlso aCaseAppType <> AppTypeStr Then
                AppTypeStr = "Mixed Application Type"
            Else
                AppTypeStr = aCaseAppType
            End If
        Next

        ' While the splash screen is visible, the suffix is dropped unless
        ' _preventTitlebarSuffixStr is set or the caller forces it.
        If _splashScreen IsNot Nothing AndAlso _splashScreen.Visible AndAlso Not _preventTitlebarSuffixStr AndAlso Not ForceSuffixStrDisplayed Then AppTypeStr = String.Empty
        Me.Text = TitlebarName(BEoptProject.SaveFilename, BEoptProject.IsLoading, BEoptProject.IsClosed, AppTypeStr, False, _preventTitlebarSuffixStr)

    End Sub

    ''' <summary>
    ''' Shows a save dialog and returns the chosen path, or Nothing if the user cancels.
    ''' </summary>
    Private Function GetFileName(title As String, supportedExts As String, Optional ByVal defaultFileName As String = "") As String
        Dim sfd As New SaveFileDialog

        With sfd
            .AddExtension = True
            .Filter = supportedExts
            .FilterIndex = 0

            .CheckPathExists = True
            .Title = title
            .FileName = defaultFileName
            .OverwritePrompt = True
        End With

        If sfd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Return sfd.FileName
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Removing before adding keeps exactly one subscription however often this runs, because
    ''' RemoveHandler on a handler that is not attached does nothing.
    ''' </summary>
    Private Sub AddHandlersForBEoptCase(ByVal aCase As BEoptCase)
        RemoveHandler aCase.UpdateErrorWindow, AddressOf HandleErrorMsg
        AddHandler aCase.UpdateErrorWindow, AddressOf HandleErrorMsg
    End Sub

    ''' <summary>
    ''' Tabs and cases are cleared before the old project is closed. The code then relies on
    ''' InitializeProject with an empty name producing at least one case, since Cases(0) is used
    ''' right after.
    ''' </summary>
    Private Sub CreateProjectFile()
        Cursor.Current = Cursors.WaitCursor
        HandleUpdateProgressLabel("Initializing project...")
        HandleUpdateProgressBar(0, 1)
        RemoveAllCases()

        HandleUpdateProgressBar(1, 4)
        BEoptProject.Close()
        BEoptProject.InitializeProject(String.Empty)
        SetControlStatesForProjectOpenAndClose(False)

        HandleUpdateProgressBar(2, 4)
        CreateNewTabPage(BEoptProject.Cases(0), True, True)

        HandleUpdateProgressBar(3, 4)
        sbr_message.Text = String.Empty
        UpdateTitlebar()
        ' Calls the geometry toolbar handler directly, with no sender or event args.
        TsbGeometry_Click(Nothing, Nothing)

        tbCases.Show()
        _selectedTab.GeoControl.Redraw()
        HandleUpdateProgressBar(4, 4)

        AddHandlersForBEoptCase(BEoptProject.Cases(0))
        RemoveHandler BEoptCommon.ApplicationInfo.BEoptProjectIsDirtyChanged, AddressOf UpdateTitlebar
        AddHandler BEoptCommon.ApplicationInfo.BEoptProjectIsDirtyChanged, AddressOf UpdateTitlebar

        ' Loading and dirty flags are reset last, so changes made while setting up the new project
        ' do not leave it marked as modified.
        BEoptProject.IsLoading = False
        tspb_progress.Visible = False
        sbr_progress.Visible = False
        Cursor.Current = Cursors.Default
        IsProjectDirty = False

    End Sub

    ''' <summary>
    ''' Adds a case with an empty name and opens a tab for the last case in the list.
    ''' </summary>
    Private Sub CreateCaseForProcessingGeo()
        BEoptProject.CreateCase("", Nothing)
        CreateNewTabPage(BEoptProject.Cases(BEoptProject.Cases.Count - 1), True, True)
    End Sub

    ''' <summary>
    ''' Gives callers synchronous behaviour over a background extraction. The form is disabled and
    ''' DoEvents is pumped until the completed handler sets _unzipFinished, so the UI keeps
    ''' repainting but takes no input. Callers read _unzipError afterwards.
    ''' </summary>
    Private Sub UnzipFiles(ByVal OpenFile As String)
        Me.Enabled = False
        _unzipFinished = False
        _unzipError = Nothing
        Dim bw As New System.ComponentModel.BackgroundWorker()
        AddHandler bw.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf BgWorker_UnzipFiles)
        AddHandler bw.RunWorkerCompleted, New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf BgWorker_RunWorkerCompleted)
        bw.RunWorkerAsync(OpenFile)

        While _unzipFinished = False
            System.Windows.Forms.Application.DoEvents()
        End While
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Worker body: extracts the archive into a random folder under the system temp path, then
    ''' routes each top-level file by extension. The extension check is case-insensitive because it
    ''' goes through ToUpper.
    ''' </summary>
    Private Sub BgWorker_UnzipFiles(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim dirEPW As String = Properties.Settings.Default.EPWdir
        Dim OutputDir As String = GetTempPath("")

        Dim aTempDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)
        MkDirIfNotExists(aTempDir, 5, 1000, _logger)
        ' e.Argument is the project path passed to RunWorkerAsync.
        Using aZip = IO.Compression.ZipFile.OpenRead(e.Argument.ToString())
            IO.Compression.ZipFileExtensions.ExtractToDirectory(aZip, aTempDir)
        End Using

        Dim newGuid As Guid = Guid.NewGuid
        ' The new GUID becomes the temp database name before any SQLite file is renamed to it, so
        ' the project and output databases are later found under that name.
        DBManagement.TempDBName = newGuid
        For Each aFile In Directory.GetFiles(aTempDir)
            Dim aFilename = Path.GetFileName(aFile)
            ' An extracted weather file replaces any existing file of the same name in the weather
            ' folder.
            If Path.GetExtension(aFilename).ToUpper() = ".EPW" Then
                FileDeleteIfExists(Path.Combine(dirEPW, aFilename), 5, 1000, _logger)
                FileMove(Path.Combine(aTempDir, aFilename), Path.Combine(dirEPW, aFilename), 5, 1000, _logger)
            ElseIf Path.GetExtension(aFilename).ToUpper() = ".JSON" Then
                Dim CustomRatesDir = Path.Combine(GetTempInputDir(""), Properties.Settings.Default.DataDirectory, "CustomRates")
                MkDirIfNotExists(CustomRatesDir, 5, 1000, Nothing)
                ' Both branches end with the file moved into CustomRates. The Else branch deletes
                ' the existing copy first so the move does not collide with it.
                If Not File.Exists(Path.Combine(CustomRatesDir, aFilename)) Then
                    FileMove(Path.Combine(aTempDir, aFilename), Path.Combine(CustomRatesDir, aFilename), 5, 1000, _logger)
                Else
                    FileDeleteIfExists(Path.Combine(CustomRatesDir, aFilename), 5, 1000, _logger)
                    FileMove(Path.Combine(aTempDir, aFilename), Path.Combine(CustomRatesDir, aFilename), 5, 1000, _logger)
                End If
            ElseIf Path.GetExtension(aFilename).ToUpper() = ".SQLITE" Then
                Dim newFileName As String
                ' This EndsWith is case-sensitive, unlike the extension test. "X.Project.sqlite"
                ' becomes "<guid>.Project.sqlite", while "x.project.sqlite" or any other .sqlite
                ' name becomes "<guid>.Output.sqlite".
                If aFilename.EndsWith(".Project.sqlite") Then
                    newFileName = newGuid.ToString & ".Project.sqlite"
                Else
                    newFileName = newGuid.ToString & ".Output.sqlite"
                End If

                FileDeleteIfExists(Path.Combine(OutputDir, newFileName), 5, 1000, _logger)
                FileMove(Path.Combine(aTempDir, aFilename), Path.Combine(OutputDir, newFileName), 5, 1000, _logger)
            End If
        Next

        ' Deletes the temp folder recursively, together with any file whose extension was not
        ' routed above.
        DirDeleteIfExists(aTempDir, True, 5, 1000, _logger)

    End Sub

    ''' <summary>
    ''' Runs when DoWork finishes, whether it succeeded or threw. Setting _unzipFinished ends the
    ''' wait loop in UnzipFiles, and the wait cursor stays on for the rest of the load.
    ''' </summary>
    Private Sub BgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        _unzipError = e.Error
        _unzipFinished = True
        Cursor.Current = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Saves the project with a user-specified filename.
    ''' </summary>
    Private Sub SaveProjectAs()
        Dim FileNameStr As String
        ' An existing save name is offered as the dialog's starting folder and file. An empty
        ' result means the user cancelled, and then nothing is saved.
        If String.IsNullOrEmpty(BEoptProject.SaveFilename) Then
            FileNameStr = PromptForSaveFilename("", False)
        Else
            FileNameStr = PromptForSaveFilename(BEoptProject.SaveFilename, False)
        End If
        AddRecentFile(FileNameStr)
        Me.Refresh()
        If Not String.IsNullOrEmpty(FileNameStr) Then SaveProject(FileNameStr)
    End Sub

    ''' <summary>
    ''' Saves the project.
    ''' </summary>
    Private Function SaveProject(Optional ByVal FileName As String = "") As Boolean
        ' Returns True only when a save took place. An empty name prompts the user, and cancelling
        ' that prompt returns False.
        If String.IsNullOrEmpty(FileName) Then
            FileName = PromptForSaveFilename("", False)
        End If
        AddRecentFile(FileName)
        If Not String.IsNullOrEmpty(FileName) Then

            MoveFocus()
            ' The form stays disabled and shows a wait cursor from here until the save and zip
            ' finish.
            Me.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            HandleUpdateProgressLabel("Saving project...")
            HandleUpdateProgressBar(1, 3)
            Me.Refresh()

            BEoptProject.SaveAs(FileName)
            HandleUpdateProgressBar(2, 3)
            ' Zips to BEoptProject.SaveFilename as it stands after SaveAs has run, not to the
            ' FileName argument.
            BEoptProject.ZipFiles(BEoptProject.SaveFilename, True)

            HandleUpdateProgressBar(3, 3)
            UpdateTitlebar()
            tspb_progress.Visible = False
            sbr_progress.Visible = False
            Cursor.Current = Cursors.Default
            Me.Enabled = True
            Return True

        End If
        Return False
    End Function

    Private Function PromptForSaveFilename(Optional ByVal currentFilename As String = "", Optional ByVal ForceSkipWarning As Boolean = False) As String

        ' In a development build the compatibility warning is shown before the dialog unless the
        ' caller skips it.
        If IsDev AndAlso Not ForceSkipWarning Then
            MsgBox("WARNING: A saved project file from the developmental version of BEopt should only be opened in the exact same version. There is no guarantee that the project file can be loaded correctly in future versions of BEopt.", MsgBoxStyle.Exclamation)
        End If

        Dim sfd As New SaveFileDialog
        ' Len of Nothing is 0 in VB, so Nothing and "" both mean no starting file.
        If Len(currentFilename) > 0 Then
            sfd.InitialDirectory = Path.GetDirectoryName(currentFilename)
            sfd.FileName = Path.GetFileName(currentFilename)
        End If
        sfd.Filter = "BEopt Project Files (*.BEopt)|*.BEopt"
        sfd.AddExtension = True
        sfd.DefaultExt = "BEopt"
        sfd.RestoreDirectory = True
        If sfd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Return sfd.FileName
        Else
            ' Cancel returns "" here, while GetFileName returns Nothing; callers test both with
            ' IsNullOrEmpty.
            Return ""
        End If

    End Function


    ''' <summary>
    ''' Close the project.
    ''' </summary>
    Private Function CloseProject() As Boolean
        ' Returns False and changes nothing if the user cancels the save prompt. Otherwise tabs
        ' are torn down before the project is closed, and the project controls are disabled.
        If PromptSaveIfDirtyProject() Then Return False
        RemoveAllCases()
        tbCases.Hide()
        BEoptProject.Close()
        UpdateTitlebar()
        SetControlStatesForProjectOpenAndClose(True)
        Return True
    End Function

    Private Sub SetControlStatesForProjectOpenAndClose(ByVal SetDisabled As Boolean)

        ' Static, so this dictionary keeps its value between the disabling and enabling calls.
        Static RetainedStatesDict As Dictionary(Of String, Boolean)
        SetTopLevelMenuStates(SetDisabled, RetainedStatesDict, True, True)
        HandleStatusBarMessages(String.Empty)

        ' With no project open, the entries for new, open, recent files and quit, plus the two
        ' project toolbar buttons, stay usable.
        If SetDisabled Then
            NewProjectToolStripMenuItem.Enabled = True
            OpenProjectToolStripMenuItem.Enabled = True
            RecentFilesToolStripMenuItem.Enabled = True
            QuitToolStripMenuItem.Enabled = True
            tsbNewProject.Enabled = True
            tsbOpenProject.Enabled = True
        End If

    End Sub

    Friend Sub NewProject()
        If PromptSaveIfDirtyProject() Then Exit Sub

        ' The splash screen is shown unless the user opted out; with the opt-out, _splashScreen is
        ' cleared so later checks skip it.
        If Not Properties.Settings.Default.DoNotAskAgainSplash Then
            _splashScreen = New Splash(Font)
            RemoveHandler _splashScreen.SplashScreenClosed, AddressOf HandleSplashScreenClosed
            AddHandler _splashScreen.SplashScreenClosed, AddressOf HandleSplashScreenClosed
            _splashScreen.ShowSplashScreen("", False)
        Else
            _splashScreen = Nothing
        End If

        CreateProjectFile()
        HandleSplashScreenAfterProcessedEvents()
    End Sub

    ''' <summary>
    ''' A splash on which the user already made a choice is closed. Otherwise it is brought forward
    ''' and the main form is disabled while the splash stays open.
    ''' </summary>
    Private Sub HandleSplashScreenAfterProcessedEvents()
        If _splashScreen IsNot Nothing Then

            If _splashScreen.UserChoiceSet Then
                _splashScreen.CloseForm()
                _splashScreen = Nothing
            Else
                _splashScreen.ActivateForm()
                _splashScreen.SetMainFormVisible()
                Me.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the user picks Cancel, which tells callers to abort. Yes saves, No
    ''' discards, and a clean project returns False without asking.
    ''' </summary>
    Private Function PromptSaveIfDirtyProject() As Boolean
        If IsProjectDirty Then
            Dim response As DialogResult = MessageBox.Show(Me, "Save Changes?", "BEopt", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            If response = System.Windows.Forms.DialogResult.Yes Then
                SaveProject("")
            ElseIf response = System.Windows.Forms.DialogResult.Cancel Then
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' The save prompt comes before the file dialog. If the file dialog is cancelled, the current
    ''' project stays loaded.
    ''' </summary>
    Private Sub OpenProjectWithPrompt(Optional ByVal currentFilename As String = "")
        If PromptSaveIfDirtyProject() Then Exit Sub

        Dim ofd As New OpenFileDialog
        If Not String.IsNullOrEmpty(currentFilename) Then
            ofd.InitialDirectory = Path.GetDirectoryName(currentFilename)
            ofd.FileName = Path.GetFileName(currentFilename)
        End If
        ofd.Filter = "BEopt Project File (*.BEopt)|*.BEopt"
        ofd.AddExtension = True
        ofd.DefaultExt = "BEopt"
        ofd.RestoreDirectory = True

        If ofd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.Refresh()
            OpenProject(ofd.FileName, False)
        End If
    End Sub

    ''' <summary>
    ''' Two passes: the first detaches the load and resize handlers from every page, and the second
    ''' removes pages from last to first so the indices still to be removed do not shift.
    ''' </summary>
    Private Sub ClearTabPages()
        For i = tbCases.TabPages.Count - 1 To 0 Step -1
            Dim TP As CaseTabPage = tbCases.TabPages.Item(i)
            RemoveHandler TP.OutputControl.Load, AddressOf TP.OutputControl.DefaultChartView_Load
            RemoveHandler TP.Resize, AddressOf TP.CaseTab_Resize
        Next

        For i = tbCases.TabPages.Count - 1 To 0 Step -1
            ClearTabPage(i)
        Next
    End Sub

    ''' <summary>
    ''' Tears down one tab. Handlers are removed while ParentCase is still set, then each child
    ''' control is disposed and its reference cleared before the page is removed and disposed.
    ''' AllowDrop is off throughout so no drag-and-drop lands on a half-removed tab.
    ''' </summary>
    Private Sub ClearTabPage(ByVal TabNum As Integer)
        tbCases.AllowDrop = False
        Dim tb = tbCases.TabPages.Item(TabNum)
        Dim caseTP As CaseTabPage = tb
        RemoveEventHandlers(caseTP, caseTP.ParentCase)
        caseTP.ParentCase = Nothing
        caseTP.GeoControl.Dispose()
        caseTP.GeoControl = Nothing
        caseTP.DesignTabControl.Dispose()
        caseTP.DesignTabControl = Nothing
        caseTP.SelectedDesignTab.Dispose()
        caseTP.SelectedDesignTab = Nothing
        caseTP.CaseInputToolStripControl.Dispose()
        caseTP.CaseInputToolStripControl = Nothing
        caseTP.CaseOutputToolStripControl.Dispose()
        caseTP.CaseOutputToolStripControl = Nothing
        caseTP.SiteControl.Dispose()
        caseTP.SiteControl = Nothing
        caseTP.OptionControl.Dispose()
        caseTP.OptionControl = Nothing
        caseTP.OutputControl.Dispose()
        caseTP.OutputControl = Nothing
        tbCases.TabPages.Remove(tb)
        caseTP.Dispose()
        tb.Dispose()
        GC.Collect()
        tbCases.AllowDrop = True

    End Sub
    ''' <summary>
    ''' Open project.
    ''' </summary>
    Private Sub OpenProject(ByVal FileNameToOpen As String, Optional ByVal isOpeningDirectly As Boolean = False)
        sbr_progress.Enabled = False
        sbr_SelectedPoint.Visible = False
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor
        HandleUpdateProgressLabel("Loading project...")
        HandleUpdateProgressBar(0, 1)

        ' The version check runs before anything is closed, so a rejected file leaves the current
        ' project untouched. isLess or NotCompatible reports the file's version from Item2, and
        ' any other unequal result reports an invalid file.
        Dim verComparison = DBManagement.IsDBVersionCompatibleAndProjFileValid(FileNameToOpen)
        Select Case verComparison.Item1
            Case Is <> BEoptCommon.VersionComparisonEnum.isEqual
                If isOpeningDirectly AndAlso _splashScreen IsNot Nothing AndAlso _splashScreen.Visible Then
                    _splashScreen.CloseForm()
                    _splashScreen = Nothing
                End If

                If verComparison.Item1 = BEoptCommon.VersionComparisonEnum.isLess OrElse verComparison.Item1 = BEoptCommon.VersionComparisonEnum.NotCompatible Then
                    MessageBox.Show(Me, "The project was created in a different version (" & verComparison.Item2 & ") of BEopt.", "Error Opening Project", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show(Me, "The file does not appear to be a valid BEopt " & Application.ProductVersion & " project file.", "Error Opening Project", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' When the file was opened directly and is rejected, the main form closes instead
                ' of staying open with no project.
                If isOpeningDirectly Then
                    Close()
                Else
                    tspb_progress.Visible = False
                    sbr_progress.Visible = False
                    Cursor.Current = Cursors.Default
                End If
                Exit Sub
            Case Else
        End Select


        HandleStatusBarMessages(String.Empty)
        ' From this point the current project, its recent-file entry and its tabs are replaced,
        ' even if extraction later fails.
        BEoptProject.Close()
        AddRecentFile(FileNameToOpen)
        tbCases.Hide()
        ClearTabPages()

        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        UnzipFiles(FileNameToOpen)
        ' On an extraction failure the form is left with no project open and with only the
        ' project-level controls enabled.
        If _unzipError IsNot Nothing Then
            MessageBox.Show(Me, "The project file could not be extracted: " & _unzipError.Message, "Error Opening Project", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            SetControlStatesForProjectOpenAndClose(True)
            UpdateTitlebar()
            sbr_progress.Enabled = True
            tspb_progress.Visible = False
            sbr_progress.Visible = False
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        ' The progress total is the case count plus three fixed steps. With 4 cases, the fixed
        ' steps report 1 to 3 of 7 and the tab loop reports 4 to 7 of 7.
        Const MainFormCountProgressBar = 3
        HandleUpdateProgressBar(1, BEoptProject.Cases.Count + MainFormCountProgressBar)

        Me.Refresh()

        ' SaveFilename is set first because InitializeProject is given that same value to load
        ' from.
        BEoptProject.SaveFilename = FileNameToOpen
        BEoptProject.InitializeProject(BEoptProject.SaveFilename)

        Cursor.Current = Cursors.WaitCursor

        SetControlStatesForProjectOpenAndClose(False)
        HandleUpdateProgressBar(2, BEoptProject.Cases.Count + MainFormCountProgressBar)

        Me.Refresh()

        tbCases.Show()
        SetControlsForAnyCasesWithOutput()

        HandleUpdateProgressBar(3, BEoptProject.Cases.Count + MainFormCountProgressBar)
        Me.Refresh()

        tbCases.SuspendLayout()
        ' Any last view other than INPUTS is reset to GEOMETRY before the tabs are built.
        If _lastTabView <> TabViewEnum.INPUTS Then
            _lastTabView = TabViewEnum.GEOMETRY
        End If
        Dim caseIndex = 0
        ' Tabs follow DisplayOrder, not the order of the Cases list, and layout stays suspended
        ' until all of them exist.
        For Each projectCase As BEoptCase In BEoptProject.Cases.OrderBy(Function(sortCase) sortCase.DisplayOrder)
            Cursor.Current = Cursors.WaitCursor
            CreateNewTabPage(projectCase, False, False)
            caseIndex += 1
            HandleUpdateProgressBar(MainFormCountProgressBar + caseIndex, BEoptProject.Cases.Count + MainFormCountProgressBar)
        Next

        ' Assumes at least one case; selecting the first tab is what the SelectedCase and
        ' _selectedTab reads below depend on.
        tbCases.SelectedIndex = 0

        ' The selected case's renderer control is made current before the geometry view is resized
        ' and redrawn.
        SelectedCase.DwgGeo.DwgRenderer.RenControl.MakeCurrent()
        _selectedTab.GeoControl.Resize()
        _selectedTab.GeoControl.Redraw()
        tbCases.ResumeLayout()
        sbr_SelectedPoint.Visible = False

        RemoveHandler BEoptCommon.ApplicationInfo.BEoptProjectIsDirtyChanged, AddressOf UpdateTitlebar
        AddHandler BEoptCommon.ApplicationInfo.BEoptProjectIsDirtyChanged, AddressOf UpdateTitlebar

        For Each aCase As ObjLibCS.BEoptCase In BEoptProject.Cases
            AddHandlersForBEoptCase(aCase)
        Next
        ' Loading and dirty flags are cleared last, so the load itself does not mark the project
        ' as modified.
        BEoptProject.IsLoading = False
        UpdateTitlebar()
        sbr_progress.Enabled = True
        tspb_progress.Visible = False
        sbr_progress.Visible = False
        Cursor.Current = Cursors.Default
        IsProjectDirty = False

    End Sub

    Private Sub DefaultNumProcs()
        ' Clamps the processor setting: 0 or more than the core count becomes cores minus one,
        ' with a minimum of 1. With 8 cores a value of 12 becomes 7, and on a single core 0
        ' becomes 1.
        If Properties.Settings.Default.NumberProcessors = 0 Or Properties.Settings.Default.NumberProcessors > Environment.ProcessorCount Then
            Properties.Settings.Default.NumberProcessors = Environment.ProcessorCount - 1
            If Properties.Settings.Default.NumberProcessors = 0 Then Properties.Settings.Default.NumberProcessors = 1
        End If
    End Sub

    ''' <summary>
    ''' Renames the selected case and refreshes the selected tab's label to match.
    ''' </summary>
    Private Sub RenameCase(ByVal newCaseName As String)
        SelectedCase.Name = newCaseName
        _selectedTab.SetTabLabel(tbCases)
    End Sub

    ''' <summary>
    ''' The case is deleted from the project before its tab is cleared.
    ''' </summary>
    Private Sub RemoveCase()
        Dim TabNum As Integer = tbCases.SelectedIndex

        BEoptProject.DeleteCase(DirectCast(tbCases.TabPages.Item(TabNum), CaseTabPage).ParentCase)

        ' If a tab follows the removed one, the same index is kept so the next tab takes its
        ' place; otherwise the previous tab is chosen. With 3 tabs, removing index 1 selects 1 and
        ' removing index 2 selects 1.
        If (TabNum + 1) <= tbCases.TabPages.Count - 1 Then
            _caseTabNumToSelect = TabNum
        Else
            _caseTabNumToSelect = TabNum - 1
        End If
        ClearTabPage(TabNum)
        ' Mono neither shows nor reports the tab that moves into the removed tab's place, so it is
        ' selected anew.
        If _caseTabNumToSelect = TabNum Then tbCases.SelectedIndex = -1 : tbCases.SelectedIndex = TabNum
        SetRunButtonsVisibility()
        SetControlsForAnyCasesWithOutput()

    End Sub

    Private Sub RemoveAllCases()
        ' The project's case list is emptied before the tabs that show those cases are torn down.
        BEoptProject.Cases.Clear()
        ClearTabPages()
        SetControlsForAnyCasesWithOutput()
    End Sub

End Class
