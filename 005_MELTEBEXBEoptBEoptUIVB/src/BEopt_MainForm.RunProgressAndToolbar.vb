' Connects the simulation run manager's callbacks to the main window, and handles the main
' toolstrip and menu commands that switch every case tab between its geometry, site, options and
' output screens. Run-manager events come in through the Handle* methods. These set the run state,
' enable or disable controls, update the status-bar text and progress bar, and may autosave the
' project. The side jobs tracked by isGeneratingTimeseriesOutput, isPostProcessing and
' isGeneratingInputFiles skip the case-switch, clear-output, autosave and "Finished" steps. The
' screen-switch handlers all end with SetLastTabView followed by UpdateCaseHasOutputLabelState, so
' _lastTabView is current before the label state is computed.
Imports System.IO
Imports System.IO.Compression
Imports NLog
Imports MELTEBEX.BEopt.BEoptCommon.CommonEnums
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

    Private Sub HandleApplicationTypeChanged(ByRef aCaseTab As CaseTabPage)
        aCaseTab.GeoControl.UpdateDataPanel() 'This is needed to display the hints when searching
    End Sub

    Private Sub HandleStatusBarMessages(message As String)
        Try
            ' Every status-bar update goes through here, including those from RunTimer_Tick and
            ' the run-state handler, so any failure ends up in the shared error display.
            sbr_message.Text = message
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleRunMgrCaseChanging(UserWantsToAutosave As Boolean)
        Try
            UIEventLogger.LogUIEvent("")
            ' The timeseries viewer is started before the autosave, so the modified CSV files are
            ' rewritten and handed to the viewer first.
            LaunchTimeseriesOutput()
            ' Autosave runs only if the user asked for it and the project already has a save
            ' filename; a project that was never saved is skipped. The project is saved and then
            ' zipped to that same filename.
            If UserWantsToAutosave AndAlso Not String.IsNullOrEmpty(BEoptProject.SaveFilename) Then
                BEoptProject.SaveAs(BEoptProject.SaveFilename)
                BEoptProject.ZipFiles(BEoptProject.SaveFilename, True)
            End If
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleRunMgrCaseChanged(CaseTabNum As Integer)
        Try
            UIEventLogger.LogUIEvent("CaseTabNum: " & CommonMethods.ToBEoptString(CaseTabNum))
            ' The case switch and output refresh run only for real simulation cases, never while
            ' timeseries output, post-processing or input-file generation is under way.
            If Not RunMgr.isGeneratingTimeseriesOutput And Not RunMgr.isPostProcessing And Not RunMgr.isGeneratingInputFiles Then
                SetControlStatesForRunningSimulations(SelectedCase, False)
                ' The flag is True only for the single SelectedIndex assignment below, so it holds
                ' True just while the selection change raised by that assignment is handled.
                _allowCaseSwitchWhileRunningSims = True
                tbCases.SelectedIndex = CaseTabNum
                _allowCaseSwitchWhileRunningSims = False
                ' Switches every tab to the output screen the same way a user click would; sender
                ' is Nothing here, so the logged sender is Nothing.
                TsbOutput_Click(Nothing, Nothing)
                If SelectedCase.AnalysisMode.IsIterative Then
                    HandleUpdateProgressLabel(1)
                End If
                ' With value 0 and max 1 the bar gets Maximum 101 and Value 1, then 0, so it shows
                ' as empty but visible.
                HandleUpdateProgressBar(0, 1)
                SetControlStatesForRunningSimulations(SelectedCase, True)
                _selectedTab.OutputControl.InitializeSubViews(False)
            End If
            ' The run timer is started whether or not the case switch above happened.
            SetRunTimer(True)
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleRunMgrStateChanged(state As RunMgrState, UserWantsToAutosave As Boolean)
        Try
            UIEventLogger.LogUIEvent("state: " & CommonMethods.ToBEoptString(state))
            ' The state is stored before anything else, so the helpers called below already see
            ' the new state.
            _runMgrState = state
            If state = RunMgrState.RUNNING Then
                SetRunButtonsVisibility()
                If RunMgr.isGeneratingTimeseriesOutput Or RunMgr.isPostProcessing Or RunMgr.isGeneratingInputFiles Then
                    SetControlStatesForRunningSimulations(SelectedCase, True)
                End If
            Else
                ' Any state other than RUNNING (CANCELLING, STOPPED, PAUSED, and so on) first
                ' re-enables the controls that were locked during the run.
                SetControlStatesForRunningSimulations(SelectedCase, False)
                If state = RunMgrState.CANCELLING And Not RunMgr.isGeneratingTimeseriesOutput And Not RunMgr.isPostProcessing And Not RunMgr.isGeneratingInputFiles Then
                    ' A cancelled simulation run discards the selected case's partial output; a
                    ' cancelled side job leaves it alone.
                    SelectedCase.ClearOutput(True)
                End If
                If state = RunMgrState.STOPPED And Not RunMgr.isGeneratingTimeseriesOutput And Not RunMgr.isPostProcessing And Not RunMgr.isGeneratingInputFiles Then
                    If UserWantsToAutosave AndAlso Not String.IsNullOrEmpty(BEoptProject.SaveFilename) Then
                        BEoptProject.SaveAs(BEoptProject.SaveFilename)
                        BEoptProject.ZipFiles(BEoptProject.SaveFilename, True)
                    End If
                End If
                SetRunButtonsVisibility()
                UpdateOutputPointXandYvaluesInStatusBar()
                SetRunTimer(False)
                ' Once the timer is turned off, the status bar shows the selected case's total
                ' simulation runtime instead of the live elapsed-time message.
                HandleStatusBarMessages(PrettyElapsedTime(SelectedCase.SimulationRuntime))
                ' "Finished!" is shown for both STOPPED and PAUSED simulation runs, but not when
                ' one of the three side jobs ends.
                If (state = RunMgrState.STOPPED OrElse state = RunMgrState.PAUSED) And Not RunMgr.isGeneratingTimeseriesOutput And Not RunMgr.isPostProcessing And Not RunMgr.isGeneratingInputFiles Then
                    MessageBox.Show(Me, "Finished!", System.Windows.Forms.Application.ProductName & " Simulations", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                tspb_progress.Visible = False
                sbr_progress.Visible = False
                ' The folder is opened only when input-file generation stops with a directory
                ' recorded. The path is then cleared, so a later stop does not open it again.
                If state = RunMgrState.STOPPED AndAlso RunMgr.isGeneratingInputFiles AndAlso Not String.IsNullOrEmpty(_simInputFileDir) Then
                    ' The folder is opened through the shell; a failed start is shown by the Catch below.
                    CommonMethods.OpenWithShell(_simInputFileDir)
                    _simInputFileDir = String.Empty
                End If
            End If
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleSimStateChanged(Filename As String, status As SimulationStatus)
        Try
            UIEventLogger.LogUIEvent("FileName: " & CommonMethods.ToBEoptString(Filename) & ", status: " & CommonMethods.ToBEoptString(status.ToString()))
            ' Statuses other than RUNNING and FINISHED leave the previous run message in place.
            If status = SimulationStatus.RUNNING Then
                If RunMgr.isGeneratingInputFiles Then
                    _runMsgStr = "Generating input file: " & Filename
                Else
                    _runMsgStr = "Running EnergyPlus sim: " & Filename
                End If
            ElseIf status = SimulationStatus.FINISHED Then
                _runMsgStr = "Finished EnergyPlus sim: " & Filename
            End If
            ' The tick handler is called directly, so the new message shows at once instead of
            ' waiting for the next timer tick.
            RunTimer_Tick(Nothing, Nothing)
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleUpdateProgressBar(value As Single, max As Single)
        Try
            'This tackles the difficulty of a hidden progress bar not updating its max, min, and value while hidden

            'Calculate preliminary min, max, and value variables
            Dim tempmax As Integer = CInt(max * 100) + 1
            ' Both values are scaled by 100 and offset by 1, so fractional progress maps to whole
            ' steps. For example, value 0.5 and max 1 give tempvalue 51 and tempmax 101.
            Dim tempvalue As Integer = CInt(value * 100) + 1

            'Initial conditions
            If tempvalue < 1 Or tempmax < 1 Then
                ' A negative input hides the bar. For example, value -0.02 gives CInt(-2)+1 = -1,
                ' which is below 1, so the bar is hidden.
                tspb_progress.Visible = False
                Return
            End If

            'If value > max, make value = max
            If tempvalue > tempmax Then
                ' Progress past the maximum is clamped. For example, value 2 and max 1 give
                ' tempvalue 201, which is limited to 101.
                tempvalue = tempmax
            End If

            'Set min, max, and value correctly
            tspb_progress.ProgressBar.Minimum = 0
            ' Minimum is set before Maximum and Value, so the new Value always falls inside the
            ' range the bar accepts.
            tspb_progress.ProgressBar.Maximum = tempmax

            ' Continuing the example, Value is set to 51 and then 50. The offset of 1 keeps
            ' tempvalue - 1 at 0 or more, so the second assignment is always within range.
            tspb_progress.ProgressBar.Value = tempvalue
            'The two previous lines always set the bar's value to something nonzero, while the
            'next line sets it to something zero. This is required to trigger the bar's repaint
            'event, which makes it look like it is updating itself smoothly and quickly, rather
            'than jumping up and in a jerky fashion
            tspb_progress.ProgressBar.Value = tempvalue - 1

            'Make the progress bar visible if it's not
            If tspb_progress.Visible = False Then tspb_progress.Visible = True

            'Trigger's the bar's repaint event, so it can be updated quickly from RunTimer_Tick()
            tspb_progress.ProgressBar.Refresh()
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleUpdateProgressLabel(iterNum As Integer)
        Try
            ' VB's Str puts a leading space before non-negative numbers, so iteration 3 shows as
            ' "Iteration  3:".
            sbr_progress.Text = "Iteration " & Str(iterNum) & ":"
            If sbr_progress.Visible = False Then sbr_progress.Visible = True
            ' The whole form is repainted right away, so the label updates even while the UI
            ' thread is busy with the run.
            Me.Refresh()
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub HandleUpdateProgressLabel(txt As String)
        Try
            ' An empty or Nothing text hides the label instead of showing an empty one.
            If String.IsNullOrEmpty(txt) Then
                sbr_progress.Visible = False
                Return
            End If
            sbr_progress.Text = "      " & txt
            If sbr_progress.Visible = False Then sbr_progress.Visible = True
            Me.Refresh()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RunTimer_Tick(sender As Object, e As EventArgs) Handles runTimer.Tick
        Try
            Dim msg As String = "Elapsed Time: "
            ' Each tick rebuilds the message from the run manager's elapsed time plus the latest
            ' _runMsgStr set by HandleSimStateChanged.
            msg = msg & RunMgr.GetElapsedTime() & "        " & _runMsgStr
            HandleStatusBarMessages(msg)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub HandleErrorMsg(filename As String, txt As String)
        Try
            UIEventLogger.LogUIEvent("filename: " & CommonMethods.ToBEoptString(filename) & ", txt: " & CommonMethods.ToBEoptString(txt))

            ' The error window is shown again on each message if it was closed, and each message
            ' is appended to it.
            If _errorWindow.Visible = False Then _errorWindow.Show()
            _errorWindow.AddErrorMsg(filename, txt)
        Catch e As Exception
            ErrorDisplayForm.ShowError(e)
        End Try
    End Sub

    Public Sub LaunchTimeseriesOutput()
        ' Nothing is launched while a run is cancelling or paused, or when the run manager has no
        ' CSV map or the map is empty.
        If RunMgr.State = RunMgrState.CANCELLING OrElse RunMgr.State = RunMgrState.PAUSED _
            OrElse RunMgr.DViewCSVsMap Is Nothing OrElse RunMgr.DViewCSVsMap.Count <= 0 Then

            Return
        End If
        ' Call DView to view custom data files, e.g. ExampleFile.csv
        Dim simFilesArgumentPortion As String = String.Empty
        If Properties.Settings.Default.EPtimeseriesFrequency <> "monthly" Then
            ' Any frequency setting other than "monthly" puts the "/i 0 " switch in front of the
            ' file list.
            simFilesArgumentPortion = "/i 0 "
        End If
        For Each key As String In RunMgr.DViewCSVsMap.Keys
            Dim filename As String = RunMgr.DViewCSVsMap(key)
            'Is it a csv file and does it exist?
            If System.IO.File.Exists(filename) Then
                ' Each existing file is added in quotes followed by a space; missing files are
                ' skipped without any message. For example, two files give /i 0 "a.csv" "b.csv".
                simFilesArgumentPortion &= """" & filename & """ "

                'Modify the first line of the file for passing key to DView
                Dim lines() As String = IO.File.ReadAllLines(filename)
                ' Every comma-separated field on the line at index 1 gets the map key as a prefix.
                ' Commas are removed from the key so the prefix cannot add columns; for example,
                ' key "A,B" and field "Temp" become "AB - Temp".
                Dim names() As String = lines(1).Split(",")
                For i = 0 To names.Count - 1
                    names(i) = key.Replace(",", "") + " - " + names(i)
                Next
                lines(1) = String.Join(",", names)

                'Rewrite file
                CommonMethods.FileDeleteIfExists(filename, 0, 1000, Nothing)
                System.IO.File.WriteAllLines(filename, lines)
            End If
        Next

        Dim proc As New Process()

        Dim info As New ProcessStartInfo() With {
            .WorkingDirectory = System.Windows.Forms.Application.StartupPath,
            .UseShellExecute = False,
            .FileName = Path.Combine(System.Windows.Forms.Application.StartupPath, Properties.Settings.Default.DViewExe),
            .Arguments = simFilesArgumentPortion.Trim}
        proc.StartInfo = info

        proc.Start()
        ' Blocks the UI thread until the started viewer's message loop is idle. It applies only to
        ' a process that has a graphical interface.
        proc.WaitForInputIdle()
    End Sub

#Region "Main Toolstrip Button 'Click' Subs"
    Private Sub TbCases_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tbCases.MouseUp
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))
            ' The case context menu is not available while a run is in progress; a right-click
            ' then does nothing.
            If RunMgr.State <> RunMgrState.RUNNING Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    For k As Integer = 0 To tbCases.TabCount - 1
                        ' Looks for the tab whose header contains the click point and stops at the
                        ' first match; a click that misses every header shows no menu.
                        If tbCases.GetTabRect(k).Contains(e.Location) = True Then
                            If tbCases.TabPages(k).Equals(_selectedTab) = False Then
                                tbCases.SelectedIndex = k
                            End If
                            ' The menu opens at the click point, after the tab under the cursor
                            ' has been made the selected tab.
                            Me.caseTabCntxtMenuStrip.Show(Me.tbCases, e.Location, ToolStripDropDownDirection.BelowRight)
                            Exit For
                        End If
                    Next k
                End If
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsbNewProject_Click(sender As Object, e As EventArgs) Handles tsbNewProject.Click, NewProjectToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The following Refresh is needed to get rid of a black instance of prior 
            ' splash screen during load times
            Me.Refresh()
            NewProject()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsbOpenProject_Click(sender As Object, e As EventArgs) Handles tsbOpenProject.Click, OpenProjectToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            OpenProjectWithPrompt("")
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles tsbSaveProject.Click, SaveToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Saves to the project's current filename.
            SaveProject(BEoptProject.SaveFilename)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Friend Sub TsbGeometry_Click(sender As Object, e As EventArgs) Handles tsbGeometry.Click, GeometryToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            HandleStatusBarMessages(String.Empty)

            ' Checks the geometry button in the toolstrip and the matching menu item, in the same
            ' way as the other screen handlers.
            ToolStripButtonClick(tsbGeometry, MainToolStrip)
            ToolStripMenuItemClick(GeometryToolStripMenuItem, ScreenToolStripMenuItem)
            For Each caseTab As CaseTabPage In tbCases.TabPages
                ' Tabs are matched on their case's name, so every tab whose case has the same name
                ' as the selected tab's case is treated as current.
                If CType(tbCases.SelectedTab, CaseTabPage).ParentCase.Name = caseTab.ParentCase.Name Then
                    'Let's redraw if the tab was the current tab and is visible and geometry have change
                    If caseTab.OptionControl.Visible AndAlso SelectedCase.GeometryUpdated Then
                        caseTab.GeoControl.PlanView.Draw()
                        ' The flag is cleared after drawing, so the plan is redrawn only once per
                        ' geometry change.
                        SelectedCase.GeometryUpdated = False
                    End If
                End If
                caseTab.GeoControl.Visible = True
                caseTab.SiteControl.Visible = False
                caseTab.OptionControl.Visible = False
                caseTab.DesignTabControl.Visible = False
                caseTab.OutputControl.Visible = False
                caseTab.UpdateCaseToolStrip(True)
            Next caseTab
            ' _lastTabView must be updated before the label call below, because that call reads
            ' it.
            SetLastTabView()
            _selectedTab.UpdateCaseHasOutputLabelState(Not (_lastTabView = TabViewEnum.OUTPUT))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsbSite_Click(sender As Object, e As EventArgs) Handles tsbSite.Click, SiteToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Any leftover status message is cleared when the site screen opens.
            HandleStatusBarMessages(String.Empty)

            ToolStripButtonClick(tsbSite, MainToolStrip)
            ToolStripMenuItemClick(SiteToolStripMenuItem, ScreenToolStripMenuItem)
            For Each caseTab As CaseTabPage In tbCases.TabPages
                caseTab.GeoControl.Visible = False
                caseTab.SiteControl.Visible = True
                caseTab.OptionControl.Visible = False
                caseTab.DesignTabControl.Visible = False
                caseTab.OutputControl.Visible = False
                caseTab.UpdateCaseToolStrip(True)
            Next caseTab
            ' Same order as the other screen handlers: record the view first, then update the
            ' case-has-output label from it.
            SetLastTabView()
            _selectedTab.UpdateCaseHasOutputLabelState(Not (_lastTabView = TabViewEnum.OUTPUT))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Friend Sub TsbOptions_Click(sender As Object, e As EventArgs) Handles tsbOptions.Click, OptionsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            HandleStatusBarMessages(String.Empty)

            ToolStripButtonClick(tsbOptions, MainToolStrip)
            ToolStripMenuItemClick(OptionsToolStripMenuItem, ScreenToolStripMenuItem)
            For Each caseTab As CaseTabPage In tbCases.TabPages
                caseTab.GeoControl.Visible = False
                caseTab.SiteControl.Visible = False
                'The following should perhaps sync with the switch of current tab.
                'The behavior for OptionControl continues the current behavior (prior to mid-July 2007) 
                'in which the visibility of OptionControl is tied to the current tab.
                'The "new" behavior applies to DesignTabControl.
                'It gives the ability of switching among options for different design. 
                If CType(tbCases.SelectedTab, CaseTabPage).ParentCase.Name = caseTab.ParentCase.Name Then
                    ' The options and design controls are made visible only on tabs whose case
                    ' name matches the selected tab's case.
                    caseTab.OptionControl.Visible = True
                    caseTab.DesignTabControl.Visible = True
                End If
                caseTab.OutputControl.Visible = False
                ' True is passed here and by the geometry and site handlers; only the output
                ' handler passes False.
                caseTab.UpdateCaseToolStrip(True)
            Next caseTab
            SetLastTabView()
            _selectedTab.UpdateCaseHasOutputLabelState(Not (_lastTabView = TabViewEnum.OUTPUT))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsbOutput_Click(sender As Object, e As EventArgs) Handles tsbOutput.Click, OutputToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The status bar shows the selected case's total simulation runtime instead of a
            ' cleared message.
            HandleStatusBarMessages(PrettyElapsedTime(SelectedCase.SimulationRuntime))

            ToolStripButtonClick(tsbOutput, MainToolStrip)
            ToolStripMenuItemClick(OutputToolStripMenuItem, ScreenToolStripMenuItem)
            For Each caseTab As CaseTabPage In tbCases.TabPages
                caseTab.GeoControl.Visible = False
                caseTab.SiteControl.Visible = False

                caseTab.OptionControl.Visible = False
                caseTab.DesignTabControl.Visible = False

                ' The case toolstrip is updated with False before the output view is shown.
                caseTab.UpdateCaseToolStrip(False)
                caseTab.OutputControl.Visible = True

                'Update the comboboxes
                For Each ctrl As Windows.Forms.Control In caseTab.Controls
                    ' Every output toolstrip among each tab's direct child controls refills its
                    ' selection combo box, so the combos match the current output.
                    If TypeOf ctrl Is CaseOutputToolStrip Then CType(ctrl, CaseOutputToolStrip).PopulateSelectCombo()
                Next
            Next caseTab
            SetLastTabView()
            _selectedTab.UpdateCaseHasOutputLabelState(Not (_lastTabView = TabViewEnum.OUTPUT))

            'Update status strip values
            UpdateOutputPointXandYvaluesInStatusBar()

            'Update reference building lookup data
            If SelectedCase.RefBldgChanged Then
                ' When the reference building has changed, post-processing of the reference is
                ' started for the selected case and tab index. The flag is then cleared, so this
                ' happens once per change.
                RunMgr.StartPostProcessingReference(SelectedCase, tbCases.SelectedIndex)
                SelectedCase.RefBldgChanged = False

            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsbAbort_Click(sender As Object, e As EventArgs) Handles tsbAbort.Click, AbortToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The argument False is passed on to AbortRunMgr.
            AbortRunMgr(False)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsbPause_Click(sender As Object, e As EventArgs) Handles PauseToolStripMenuItem.Click, tsbPause.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Pause is disabled and Run enabled at once, so the buttons change before the run
            ' manager acts on the request.
            tsbPause.Enabled = False
            PauseToolStripMenuItem.Enabled = False
            tsbRun.Enabled = True
            RunToolStripMenuItem1.Enabled = True

            RunMgr.TogglePause()

            ' The message says the pause takes effect only after the active simulations finish,
            ' not immediately.
            MessageBox.Show(Me, "After the active simulations finish, the run will be paused.", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

#End Region 'Main Toolstrip Button 'Click' Subs

End Class
