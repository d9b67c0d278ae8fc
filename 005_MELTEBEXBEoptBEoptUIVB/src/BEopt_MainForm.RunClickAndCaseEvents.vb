' Handles the main form's toolbar, case-tab and run events. The toolbar handler makes buttons act
' as a single-choice group. The handlers in the thread-signaled region refresh form and tab
' controls when a case gains or loses output, when the output screen is shown, when a new case is
' created, and when the splash screen closes. The Run handler either resumes a paused run or
' checks every case and design, gathers per-case run settings from a RunDialog, optionally
' auto-saves, and passes the chosen cases to RunMgr.StartCaseRuns. _selectedTab and _lastTabView
' are form state shared across these handlers, and every handler routes exceptions to
' ErrorDisplayForm.
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

#Region "Event Handlers"

    ''' <summary>
    ''' Makes the buttons of one ToolStrip behave like radio buttons. Only items whose Name equals
    ''' the sender's Name end up checked, so two buttons with the same name would both be checked.
    ''' </summary>
    Private Sub ToolStripButtonClick(ByVal sender As System.Windows.Forms.ToolStripButton, ByVal ToolStrip As System.Windows.Forms.ToolStrip)

        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            'Set all tool strip buttons to unchecked except for this one 
            For Each btn As ToolStripItem In ToolStrip.Items
                ' Separators, labels and other non-button items give Nothing here and keep their
                ' state.
                Dim TBtn As ToolStripButton = TryCast(btn, ToolStripButton)
                If TBtn IsNot Nothing Then
                    If btn.Name = sender.Name Then
                        TBtn.Checked = True
                    Else
                        TBtn.Checked = False
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

#End Region
#Region "UI Events Signaled By Thread"

    ''' <summary>
    ''' Form-wide controls are recomputed first, then the tab that belongs to the case. The sender
    ''' must be a BEoptCase, or the DirectCast below throws and the error form is shown.
    ''' </summary>
    Private Sub HandleCaseHasOutputChanged(ByVal sender As Object)

        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            SetOutputButtonAndGraphMenu()
            SetTabLabels()
            SetView(SelectedCase)

            SetClearEnabledState()
            SetAnalysisModeEnabledState()
            SetRunButtonsVisibility()
            SetControlsForAnyCasesWithOutput()

            'Update the visual qualities of this case's corresponding tab
            Dim aCase As BEoptCase = DirectCast(sender, BEoptCase)
            ' Gives Nothing if no tab holds this case, and the next line then throws into the
            ' Catch.
            Dim aTab As CaseTabPage = CaseTabPageFromCase(aCase)
            aTab.SetInputControlStates(aCase.HasOutput, Me)

            'If we've got output for this case and we're not currently in the output view for this case...
            aTab.UpdateCaseHasOutputLabelState(_lastTabView <> TabViewEnum.OUTPUT)
            aTab.HandleCaseHasOutputChanged()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The visibility of the selected tab's output toolstrip is the one switch for all output
    ''' menus. If it is hidden, the six menu items and the tab's GenerateSimulationInputFiles button
    ''' are disabled, and sbr_SelectedPoint is hidden.
    ''' </summary>
    Private Sub HandleOutputScreenDisplayed(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            'Enable output buttons when the output screen is being displayed
            If _selectedTab.CaseOutputToolStripControl Is Nothing Then
                ' With no output toolstrip on the tab, the menus keep whatever state they already
                ' had.
                Return
            End If
            Dim enableOutputControls As Boolean = _selectedTab.CaseOutputToolStripControl.Visible

            TimeseriesOutputToolStripMenuItem.Enabled = enableOutputControls
            GenerateSimulationInputFilesToolStripMenuItem.Enabled = enableOutputControls
            ExportToCaseToolStripMenuItem.Enabled = enableOutputControls
            CostEnergyGraphToolStripMenuItem.Enabled = enableOutputControls
            EndUseGraphToolStripMenuItem.Enabled = enableOutputControls
            OptionsGraphToolStripMenuItem.Enabled = enableOutputControls
            sbr_SelectedPoint.Visible = enableOutputControls

            _selectedTab.CaseOutputToolStripControl.GenerateSimulationInputFiles.Enabled = enableOutputControls
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The case is added to BEoptProject.Cases before its tab and handlers are set up. The Run
    ''' handler and SetRunButtonsVisibility both work from that collection, so they see the new case
    ''' at once.
    ''' </summary>
    Private Sub HandleNewBEoptCaseObjectCreated(ByVal sender As Object, ByVal e As System.EventArgs, ByVal newCase As BEoptCase)

        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & "newCase.Name: " & CommonMethods.ToBEoptString(IIf(newCase Is Nothing, "NULL", newCase.Name)))

            BEoptProject.Cases.Add(newCase)
            CreateNewTabPage(newCase, False, True)
            AddHandlersForBEoptCase(newCase)

            SetRunButtonsVisibility()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the splash screen closes. For a new project (not one loaded from a file), every
    ''' case whose application type differs from the saved setting is switched to that type and its
    ''' reference building is reset. All dirty flags are then cleared, because these changes are not
    ''' user edits.
    ''' </summary>
    Private Sub HandleSplashScreenClosed(ByVal isLoadingProjFile As Boolean)

        Try
            UIEventLogger.LogUIEvent("isLoadingProjFile: " & CommonMethods.ToBEoptString(isLoadingProjFile))

            ' Suppresses the title-bar suffix while dirty flags change, until UpdateTitlebar is
            ' called below.
            _preventTitlebarSuffixStr = True

            If Not isLoadingProjFile Then
                Dim reqdAppType As BEoptCase.ApplicationTypeEnum = CType(Properties.Settings.Default.ApplicationType, BEoptCase.ApplicationTypeEnum)
                For Each caseTab As CaseTabPage In tbCases.TabPages
                    If caseTab.ParentCase.ApplicationType <> reqdAppType Then
                        ' Off the UI thread, both calls are marshaled through Invoke so the case
                        ' and its tab controls are changed on the thread that owns them.
                        If InvokeRequired Then
                            Invoke(New SetApplicationTypeDelegate(AddressOf caseTab.ParentCase.SetApplicationType), reqdAppType)
                            Invoke(New SetReferenceDelegate2(AddressOf caseTab.CaseInputToolStripControl.SetReferenceBuilding))
                        Else
                            caseTab.ParentCase.SetApplicationType(reqdAppType)
                            caseTab.CaseInputToolStripControl.SetReferenceBuilding("") 'Default to last added case on this machine
                        End If
                    End If
                Next caseTab
            End If

            ' Runs whether or not a project file is loading, so the project always starts out
            ' clean.
            For Each caseTab As CaseTabPage In tbCases.TabPages
                caseTab.ParentCase.IsDirty = False
            Next caseTab
            ApplicationInfo.IsProjectDirty = False
            _preventTitlebarSuffixStr = False
            UpdateTitlebar()
            ' Re-enables the form if it was disabled while the splash screen was up.
            If Not Enabled Then Enabled = True
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the toolbar Run button and the Run menu item. When paused, it resumes; otherwise
    ''' it runs three checks, each of which stops at the first failure with a message, before
    ''' showing the run dialog.
    ''' </summary>
    Private Sub TsbRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbRun.Click, RunToolStripMenuItem1.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            ' On resume, Pause becomes active and Run inactive before RunMgr toggles its paused
            ' state.
            If RunMgr.Paused Then
                tsbPause.Enabled = True
                PauseToolStripMenuItem.Enabled = True

                tsbRun.Enabled = False
                RunToolStripMenuItem1.Enabled = False

                RunMgr.TogglePause()
            Else
                MoveFocus()

                Dim CaseList As New List(Of BEoptCase)
                Dim TabNumListToRun As New List(Of Integer)

                ' The dialog is created before the checks, so each early Return below still
                ' disposes it.
                Using runDlg As New RunDialog(Me, Me.Font)
                ' An invalid weather directory opens the settings dialog and stops the run.
                If Not RunMgr.PromptUserIfEPWdirIsntValid(Properties.Settings.Default.EPWdir, True) Then
                    ShowSettingsDialog()
                    Return
                End If

                ' Check 1: each design needs at least one selected option in every visible
                ' category. OptimalManual designs of cases with an HPWH reference building are
                ' exempt.
                For Each aCase As BEoptCase In BEoptProject.Cases
                    For Each Design As BEoptDesign In aCase.Designs
                        If Design.DesignType <> BEoptDesign.DesignTypeEnum.OptimalManual OrElse aCase.ReferenceBuildingType <> RefBldgType.HPWH Then
                            For Each VisibleCat As Category In aCase.VisibleCategories
                                If Design.SelectedDesignOptionsInCategory(VisibleCat).Count = 0 Then
                                    Dim Msg As String = "Missing selection. You must select an option in case """ & aCase.Name & """, design """ & Design.Name & """, category """ & VisibleCat.Name & """."
                                    MessageBox.Show(Me, Msg, "Run Simulations", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return
                                End If
                            Next
                        End If
                    Next
                Next

                Dim tempCount As Integer = 0

                'Check to make sure that no mutually exclusive categories are selected... 
                For Each aCase As BEoptCase In BEoptProject.Cases
                    Dim OptDesign As BEoptDesign = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Optimal)
                    If OptDesign IsNot Nothing Then
                        For Each cpt As CategoryProvideType In BEoptProject.CategoryProvideTypes
                            tempCount = 0
                            For Each mec As Category In cpt.Categories
                                For Each Opt As [Option] In OptDesign.SelectedOptionsInCategory(mec)
                                    If Not Opt.IsNone Then
                                        tempCount += 1
                                        Exit For
                                    End If
                                Next
                            Next
                            If tempCount > 1 Then
                                Dim Msg As String = "BEopt cannot run an optimization with options selected across mutually exclusive categories (instead, you can run multiple optimizations). Please downselect options that provide " & cpt.Name & "."
                                MessageBox.Show(Me, Msg, "Run Simulations", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return
                            End If
                        Next
                    End If
                Next

                'If this is an optimization run, make sure there's at least one option selected for all of the required category types
                For Each cpt As CategoryProvideType In BEoptProject.CategoryProvideTypes
                    ' Check 3: for each provide type that requires an option, some category
                    ' providing that type must have a selection other than None. hasNoneSel starts
                    ' True and turns False at the first such category. If no category provides the
                    ' type at all, it stays True and the run stops. OptimalManual designs are
                    ' checked only when the reference building is Standard.
                    If cpt.RequiresOption Then
                        For Each aCase As BEoptCase In BEoptProject.Cases
                            For Each aDsgn As BEoptDesign In aCase.Designs
                                If aDsgn.DesignType <> BEoptDesign.DesignTypeEnum.OptimalManual OrElse aCase.ReferenceBuilding.Type = RefBldgType.Standard Then
                                    Dim hasNoneSel = True
                                    For Each cat As Category In BEoptProject.AllCategories
                                        If cat.ProvideTypes.Contains(cpt) Then
                                            If Not cat.NoneOptionSelected(aDsgn) Then
                                                hasNoneSel = False
                                            End If
                                        End If
                                    Next
                                    If hasNoneSel Then
                                        Dim Msg As String = "You cannot select the None option in every " & cpt.Name & " category for the """ & aDsgn.Name & """ tab"
                                        ' The case name is added only when the project has more
                                        ' than one case, since otherwise it would add nothing.
                                        If BEoptProject.Cases.Count > 1 Then Msg += " in case """ & aCase.Name & """"
                                        Msg += "."
                                        MessageBox.Show(Me, Msg, "Run Simulations", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        Return
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next

                'Show cost warning if appropriate
                If Not Properties.Settings.Default.DoNotAskAgainCostWarning Then
                    ' The dialog's result is not read, so the run continues whatever the user
                    ' picks.
                    CostWarning.ShowDialog()
                End If

                ' caseIndex counts every case in DisplayOrder, including cases that already have
                ' output and get no row. Example: cases A (has output), B and C give rows B with
                ' index 1 and C with index 2.
                Dim caseIndex As Integer = 0
                For Each aCase As BEoptCase In BEoptProject.Cases.OrderBy(Function(ByVal sortCase As BEoptCase) sortCase.DisplayOrder)
                    If Not aCase.HasOutput Then
                        runDlg.AddRow(aCase, caseIndex)
                    End If
                    caseIndex += 1
                Next

                ' Case settings are written only on OK; Cancel leaves every case unchanged.
                If runDlg.ShowDialog(Me) = DialogResult.OK Then

                    Me.Refresh()

                    ' CaseList and TabNumListToRun are filled in step, so position i in each
                    ' refers to the same checked row.
                    For Each dr As RunDlgRow In runDlg.DlgRows
                        If dr.RunCheckBox.Checked Then
                            CaseList.Add(dr.ACase)
                            TabNumListToRun.Add(dr.CaseTabNum)
                            ' Drops the " min" suffix before converting, so "10 min" becomes 10.
                            ' Text in any other form makes CInt throw into the Catch.
                            dr.ACase.Timestep = CInt(dr.TimestepCmbBox.Text.Replace(" min", ""))
                            If dr.DViewCheckboxAvailable() Then
                                ' DViewSelected changes only when its checkbox is available, but
                                ' runMgrTimeseriesOutput always copies the checkbox.
                                dr.ACase.DViewSelected = dr.TimeseriesOutputChkBx.Checked
                            End If
                            dr.ACase.runMgrTimeseriesOutput = dr.TimeseriesOutputChkBx.Checked
                            dr.ACase.OptimizationStopContraint = dr.StopAtCmbBox.Text
                            For Each cef As OutputCostEnergyMetric In BEoptProject.OutputCostEnergyMetrics
                                ' The combo text is matched against each metric's display name.
                                ' The X metric also sets EndUseMetric for Energy, NPV and Loads;
                                ' any other metric leaves EndUseMetric as it was.
                                If dr.OptimizeXCmbBox.Text = BEoptCase.CostEnergyMetricOptimizationName(cef) Then
                                    dr.ACase.OptimizationXmetric = CType(cef.ID, CommonEnums.EnumCostEnergyMetric)
                                    Select Case dr.ACase.OptimizationXmetric
                                        Case CommonEnums.EnumCostEnergyMetric.Energy
                                            dr.ACase.EndUseMetric = EnumEndUseMetric.SiteEnergy
                                        Case CommonEnums.EnumCostEnergyMetric.NPV
                                            dr.ACase.EndUseMetric = EnumEndUseMetric.UtilityBill
                                        Case CommonEnums.EnumCostEnergyMetric.Loads
                                            dr.ACase.EndUseMetric = EnumEndUseMetric.EnergyAfterPV
                                    End Select
                                End If
                                If dr.OptimizeYCmbBox.Text = BEoptCase.CostEnergyMetricOptimizationName(cef) Then
                                    dr.ACase.OptimizationYmetric = CType(cef.ID, CommonEnums.EnumCostEnergyMetric)
                                End If

                            Next
                        End If
                    Next

                    ' The default button is No. Answering No stops before saving, but the dialog's
                    ' settings have already been written into the cases.
                    If BEoptProject.HasVeryLargeParametricCase(CaseList) Then
                        If MessageBox.Show(Me, "One or more parametric cases has a large number of " &
                                                    "simulations defined (>10,000); you might consider using optimization mode instead. " &
                                                    "While parametric mode evaluates all possible combinations of selected options, " &
                                                    "optimization mode evaluates a small fraction of the possible combinations to identify cost-effective efficiency packages." &
                                                    Environment.NewLine & Environment.NewLine &
                                                    "Are you sure you wish to proceed?",
                                                    "Run Simulations", MessageBoxButtons.YesNo,
                                                    MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then Return
                    End If

                    ' Set True whenever an auto-save prompt is accepted, even if the later
                    ' filename prompt returns nothing. It is passed on to StartCaseRuns.
                    Dim resetTimer As Boolean = False
                    If Properties.Settings.Default.AutoSaveProject Then
                        ' For a project never saved, cancelling this prompt skips saving but the
                        ' run still starts.
                        If String.IsNullOrEmpty(BEoptProject.SaveFilename) Then
                            If (MessageBox.Show("Auto-save is enabled in the BEopt settings. Please save the existing project.", "Auto-Save", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.OK) Then
                                resetTimer = True
                                Dim newFileName As String
                                newFileName = PromptForSaveFilename("", True)
                                If Not String.IsNullOrEmpty(newFileName) Then
                                    BEoptProject.SaveAs(newFileName)
                                    BEoptProject.ZipFiles(BEoptProject.SaveFilename, True)
                                End If
                            End If
                        Else
                            ' For a project with a filename, the user picks between overwriting it
                            ' and saving under a new name. Any dialog result other than Cancel
                            ' counts as accepting the save.
                            Dim dcControls As IList(Of Control) = New List(Of Control)
                            Dim rad1 As New RadioButton With {.Text = "Current filename (overwrites any existing output)", .Checked = True, .AutoSize = True}
                            dcControls.Add(rad1)
                            Dim rad2 As New RadioButton With {.Text = "New filename", .AutoSize = True}
                            dcControls.Add(rad2)
                            Using dcForm As New DynamicControlsForm("Auto-Save", "Auto-save is enabled in the BEopt settings. Save project to:", dcControls, Me.Font, False, "OK", 400, False)
                            Dim dlgResult As DialogResult = dcForm.ShowDialog(Me)
                            If dlgResult <> DialogResult.Cancel Then
                                resetTimer = True
                                If rad1.Checked Then
                                    BEoptProject.SaveAs(BEoptProject.SaveFilename)
                                    BEoptProject.ZipFiles(BEoptProject.SaveFilename, True)
                                ElseIf rad2.Checked Then
                                    Dim newFileName As String = PromptForSaveFilename("", True)
                                    If Not String.IsNullOrEmpty(newFileName) Then
                                        BEoptProject.SaveAs(newFileName)
                                        BEoptProject.ZipFiles(BEoptProject.SaveFilename, True)
                                    End If
                                End If
                            End If
                            End Using
                        End If
                    End If
                    ' Starts the runs whether or not a save happened.
                    RunMgr.StartCaseRuns(CaseList, TabNumListToRun, resetTimer)
                End If
                End Using
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try

    End Sub

#End Region
#Region "Properties and Methods"
    ''' <summary>
    ''' The getter returns the case of the selected tab, or Nothing when no tab is selected. The
    ''' setter replaces that tab's case; with no tab, it throws and the error form is shown.
    ''' </summary>
    Private Property SelectedCase() As BEoptCase
        Get
            Try
                If _selectedTab IsNot Nothing Then Return _selectedTab.ParentCase
            Catch ex As Exception
                ErrorDisplayForm.ShowError(ex)
            End Try
            Return Nothing
        End Get
        Set(ByVal value As BEoptCase)
            Try
                _selectedTab.ParentCase = value
            Catch ex As Exception
                ErrorDisplayForm.ShowError(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Read by HandleCaseHasOutputChanged to decide the tab's output label state.
    ''' </summary>
    Public Property LastTabView() As TabViewEnum
        Get
            Return _lastTabView
        End Get
        Set(ByVal value As TabViewEnum)
            _lastTabView = value
        End Set
    End Property

    ''' <summary>
    ''' Parses a TimeSpan string and leaves out leading zero units. Example: "01:02:03" becomes
    ''' "Previous runtime: 1h 2m 3s", "1.02:03:04" gives "1d 2h 3m 4s", and "00:00:45" gives "45s".
    ''' Empty input returns an empty string with no prefix. Text TimeSpan cannot parse throws, and
    ''' nothing here catches it.
    ''' </summary>
    Private Function PrettyElapsedTime(ByVal elapsedTime As String) As String
        If String.IsNullOrEmpty(elapsedTime) Then Return String.Empty

        Dim prefix As String = "Previous runtime: "

        Dim tspn As TimeSpan = TimeSpan.Parse(elapsedTime)

        If tspn.Days > 0 Then
            Return prefix & tspn.ToString("d'd 'h'h 'm'm 's's'")
        ElseIf tspn.Hours > 0 Then
            Return prefix & tspn.ToString("h'h 'm'm 's's'")
        ElseIf tspn.Minutes > 0 Then
            Return prefix & tspn.ToString("m'm 's's'")
        Else
            Return prefix & tspn.ToString("s's'")
        End If
    End Function

    ''' <summary>
    ''' Called before the run dialog opens.
    ''' </summary>
    Private Sub MoveFocus()
        'Move focus to main toolstrip
        'so that something else is checked in the view selector and action sets
        Me.MainToolStrip.Focus()
    End Sub

    ''' <summary>
    ''' An index outside tbCases.TabPages throws, as does a page that is not a CaseTabPage.
    ''' </summary>
    Private Function CaseFromTabNum(ByVal CaseTabNum As Integer) As BEoptCase
        Return CaseTabPageFromTabNum(CaseTabNum).ParentCase
    End Function

    Private Function CaseTabPageFromTabNum(ByVal CaseTabNum As Integer) As CaseTabPage
        Return CType(tbCases.TabPages.Item(CaseTabNum), CaseTabPage)
    End Function

    ''' <summary>
    ''' Linear search using Equals that returns the first matching tab, or Nothing. The typed For
    ''' Each throws if any page in tbCases is not a CaseTabPage.
    ''' </summary>
    Private Function CaseTabPageFromCase(ByVal aCase As BEoptCase) As CaseTabPage
        For Each page As CaseTabPage In Me.tbCases.TabPages
            If page.ParentCase.Equals(aCase) Then Return page
        Next
        Return Nothing
    End Function
#End Region
End Class
