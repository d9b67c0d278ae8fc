' Keeps the main form's menus, toolbar and case tabs in step with the project's cases and with the
' run manager's state. The Set... routines read the cases' HasOutput flags, the case count or the
' run state, and show, hide, enable or disable the matching toolbar buttons and menu items.
' SetTopLevelMenuStates and the SetChildStatesFor... routines disable a group of controls and
' write each one's former state into a dictionary owned by the caller. A later call with
' SetDisabled False and the same dictionary puts those states back. The recent-files routines keep
' a list of up to ten paths in user settings and rebuild the menu from it. The dialog routines
' refresh dependent controls and cases once the dialog closes.
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.BEoptCommon.CommonEnums
Imports MELTEBEX.BEopt.UICS

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

#Region "Members"

    'Required by the Windows Form Designer

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is still disposed if disposing the component
        ' container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "Sub-Methods"

    Private Sub SetRunButtonsVisibility()
        'Takes in a value telling whether to update the toolbar Run button
        Dim isAnyCaseWithoutOutput As Boolean = False
        ' Any single case without output is enough to offer Run, so the scan stops at the first
        ' one.
        For Each NewCase As BEoptCase In BEoptProject.Cases
            If NewCase.HasOutput = False Then
                isAnyCaseWithoutOutput = True
                Exit For
            End If
        Next

        'Run button visibility
        If _runMgrState = RunMgrState.Running And RunMgr.isPostProcessing = False Then
            ' A live run that is not post-processing shows Run, Pause and Abort together.
            tslRun.Visible = True
            tsbRun.Visible = True
            RunToolStripMenuItem1.Enabled = True
            tsbPause.Visible = True
            PauseToolStripMenuItem.Enabled = True
            tsbAbort.Visible = True
            AbortToolStripMenuItem.Enabled = True
        Else
            ' Not actively simulating but some case still needs output, so only Run is offered. It
            ' is also re-enabled here because AbortRunMgr disables tsbRun while stopping.
            If isAnyCaseWithoutOutput = True And (_runMgrState <> RunMgrState.Running OrElse RunMgr.isPostProcessing = False) Then
                tslRun.Visible = True
                tsbRun.Visible = True
                tsbRun.Enabled = True
                RunToolStripMenuItem1.Enabled = True
                tsbPause.Visible = False
                PauseToolStripMenuItem.Enabled = False
                tsbAbort.Visible = False
                AbortToolStripMenuItem.Enabled = False
            Else
                ' Every case has output and nothing is simulating, so all run controls are hidden.
                tslRun.Visible = False
                tsbRun.Visible = False
                RunToolStripMenuItem1.Enabled = False
                tsbPause.Visible = False
                PauseToolStripMenuItem.Enabled = False
                tsbAbort.Visible = False
                AbortToolStripMenuItem.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' ForceAbort skips the confirmation dialog and always asks Stop to purge output. Otherwise the
    ''' user must press OK, and purging follows the dialog's check box.
    ''' </summary>
    Private Sub AbortRunMgr(Optional ByVal ForceAbort As Boolean = False)
        Dim AbortNote As String = "Are you sure you wish to abort?"
        Dim ActionString As String
        Dim ShowSimulationOption As Boolean = False

        Dim AbortConfirmed As Boolean
        Dim chkPurgeOutputChecked As Boolean = False

        If ForceAbort = False Then
            ' The label names whichever phase is active, checked in this order. Only the plain
            ' simulation phase asks the dialog to show its simulation option.
            If RunMgr.isGeneratingInputFiles Then
                ActionString = "Simulation Input Files"
            ElseIf MELTEBEX.BEopt.ObjLibCS.RunMgr.isGeneratingTimeseriesOutput Then
                ActionString = "Timeseries Output"
            ElseIf MELTEBEX.BEopt.ObjLibCS.RunMgr.isPostProcessing Then
                ActionString = "Post Processing"
            Else
                ActionString = "BEopt Simulations"
                ShowSimulationOption = True
            End If
            Dim dialog As New RunAbortDialog(ActionString, AbortNote, ShowSimulationOption, Me.Font)
            Dim diagResult = dialog.ShowDialog()
            ' Any result other than OK leaves AbortConfirmed False, so nothing is stopped.
            If diagResult = DialogResult.OK Then
                AbortConfirmed = True
                If dialog.chkPurgeOutput.Checked Then
                    chkPurgeOutputChecked = True
                End If
            End If
            dialog.Dispose()
        Else
            AbortConfirmed = True
            chkPurgeOutputChecked = True
        End If

        ' Stop runs only while RunMgr.State is Running. In any other state a confirmed abort
        ' changes nothing here.
        If RunMgr.State = RunMgrState.Running Then
            If AbortConfirmed Then
                ' Run, Pause and Abort are disabled before Stop is called, so they can't be
                ' clicked again while the stop is in progress. This routine does not re-enable
                ' them.
                tsbAbort.Enabled = False
                AbortToolStripMenuItem.Enabled = False
                tsbRun.Enabled = False
                RunToolStripMenuItem1.Enabled = False
                tsbPause.Enabled = False
                PauseToolStripMenuItem.Enabled = False

                Cursor.Current = Cursors.WaitCursor

                RunMgr.Stop(chkPurgeOutputChecked)

                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Clear All items appear only when more than one case has output. With exactly one case
    ''' holding results, for example, they stay hidden.
    ''' </summary>
    Private Sub SetControlsForAnyCasesWithOutput()
        Dim numCasesWithOutput As Integer = 0
        For Each NewCase As BEoptCase In BEoptProject.Cases
            If NewCase.HasOutput = True Then
                numCasesWithOutput += 1
            End If
        Next
        ClearAllToolStripMenuItem.Visible = (numCasesWithOutput > 1)
        ClearAllCasesToolStripMenuItem.Visible = (numCasesWithOutput > 1)
    End Sub

    Private Sub SetDeleteCaseEnabled()
        'Disables the delete case menu item if only one case remains in the project
        Dim EnableDeleteCase As Boolean
        ' An empty case list falls to the Else branch and leaves delete enabled. Both delete menu
        ' items always get the same value.
        If BEoptProject.Cases.Count = 1 Then
            EnableDeleteCase = False
        Else
            EnableDeleteCase = True
        End If
        DeleteToolStripMenuItem.Enabled = EnableDeleteCase
        DeleteToolStripMenuItem1.Enabled = EnableDeleteCase
    End Sub

    Private Sub SetOutputButtonAndGraphMenu()

        ' SelectedCase must be set before this is called. The output button, output menu and
        ' graphs menu all follow that one case's HasOutput.
        tsbOutput.Enabled = SelectedCase.HasOutput
        OutputToolStripMenuItem.Enabled = SelectedCase.HasOutput
        GraphsToolStripMenuItem.Visible = SelectedCase.HasOutput

    End Sub

    ''' <summary>
    ''' prevControlState is ByRef so the caller keeps the dictionary filled on disable. On restore
    ''' it is set back to Nothing, which makes a second restore exit early.
    ''' </summary>
    Private Sub SetTopLevelMenuStates(ByVal SetDisabled As Boolean, _
                                      ByRef prevControlState As System.Collections.Generic.Dictionary(Of String, Boolean), _
                                      ByVal ApplyToMainMenus As Boolean, _
                                      ByVal ApplyToMainToolbar As Boolean)
        If SetDisabled Then
            ' Disabling starts from an empty dictionary. Dictionary.Add throws on a repeated key,
            ' so names must be unique across everything stored in one call.
            If prevControlState Is Nothing Then prevControlState = New Dictionary(Of String, Boolean)
            prevControlState.Clear()
        Else
            If prevControlState Is Nothing Then
                ' A restore with no saved states does nothing, because there is nothing to look
                ' up.
                Exit Sub
            End If
        End If

        If ApplyToMainMenus Then SetChildStatesForMenuStrip(Me.MenuStrip1, SetDisabled, prevControlState)
        ' An empty exclusion list means every supported toolbar item is included.
        If ApplyToMainToolbar Then SetChildStatesForToolStrip(Me.MainToolStrip, SetDisabled, prevControlState, New List(Of String))

        If Not SetDisabled Then prevControlState = Nothing

    End Sub

    Sub SetChildStatesForMenuStrip(ByVal ParentMenu As MenuStrip, _
                                   ByVal SetDisabled As Boolean, _
                                   ByRef prevControlState As System.Collections.Generic.Dictionary(Of String, Boolean))

        ' Only the items one level below each top-level menu are saved and toggled. The top-level
        ' headers and deeper submenus are left alone. Each top-level item is cast to
        ' ToolStripMenuItem.
        For Each tsi As ToolStripMenuItem In ParentMenu.Items

            For Each item As Object In tsi.DropDownItems
                Dim tsmi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                If Not tsmi Is Nothing Then
                    If SetDisabled Then
                        ' The state is keyed by item name. On restore, an item added after the
                        ' disable call has no key, and the dictionary lookup throws.
                        prevControlState.Add(tsmi.Name, tsmi.Enabled)

                        tsmi.Enabled = False
                    Else
                        tsmi.Enabled = prevControlState(tsmi.Name)
                    End If
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Cells are made read-only and greyed instead of being disabled. Only ReadOnly is saved, so a
    ''' restore resets the text colour to the owning column's default and gives combo boxes the
    ''' DropDownButton style, whatever they had before.
    ''' </summary>
    Sub SetChildStatesForDataGridView(ByVal dgv As DataGridView, _
                                   ByVal SetDisabled As Boolean, _
                                   ByRef prevControlState As System.Collections.Generic.Dictionary(Of String, Boolean))
        Dim Key As String

        For Each dgvr As DataGridViewRow In dgv.Rows
            For Each dgvc As DataGridViewCell In dgvr.Cells
                ' The key combines grid name, row and column, for example "name:2,3", so several
                ' grids can share one dictionary.
                Key = dgv.Name + ":" + dgvc.RowIndex.ToString + "," + dgvc.ColumnIndex.ToString
                If SetDisabled Then
                    prevControlState.Add(Key, dgvc.ReadOnly)

                    dgvc.ReadOnly = True
                    dgvc.Style.ForeColor = SystemColors.ControlDark
                    If TypeOf dgvc Is DataGridViewComboBoxCell Then CType(dgvc, DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                Else
                    dgvc.ReadOnly = prevControlState(Key)
                    dgvc.Style.ForeColor = dgvc.OwningColumn.DefaultCellStyle.ForeColor
                    If TypeOf dgvc Is DataGridViewComboBoxCell Then CType(dgvc, DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                End If
            Next
        Next

    End Sub

    Sub SetChildStatesForToolStrip(ByVal ParentMenu As ToolStrip, _
                                   ByVal SetDisabled As Boolean, _
                                   ByRef prevControlState As System.Collections.Generic.Dictionary(Of String, Boolean), _
                                   ByVal ExcludeControlNames As IList(Of String))

        ' Buttons, combo boxes, labels and drop-down buttons are saved and toggled. Separators and
        ' any other item types are skipped and never recorded.
        For Each tsi As Object In ParentMenu.Items
            If TypeOf tsi Is ToolStripButton Then
                ' Excluded names are neither recorded nor changed, so they keep working while the
                ' rest is disabled.
                If Not ExcludeControlNames.Contains(CType(tsi, ToolStripButton).Name) Then
                    If SetDisabled Then
                        prevControlState.Add(CType(tsi, ToolStripButton).Name, CType(tsi, ToolStripButton).Enabled)

                        CType(tsi, ToolStripButton).Enabled = False
                    Else
                        CType(tsi, ToolStripButton).Enabled = prevControlState(CType(tsi, ToolStripButton).Name)
                    End If
                End If

            ElseIf TypeOf tsi Is ToolStripComboBox Then
                If Not ExcludeControlNames.Contains(CType(tsi, ToolStripComboBox).Name) Then
                    If SetDisabled Then
                        prevControlState.Add(CType(tsi, ToolStripComboBox).Name, CType(tsi, ToolStripComboBox).Enabled)

                        CType(tsi, ToolStripComboBox).Enabled = False
                    Else
                        CType(tsi, ToolStripComboBox).Enabled = prevControlState(CType(tsi, ToolStripComboBox).Name)
                    End If
                End If

            ElseIf TypeOf tsi Is ToolStripLabel Then
                If Not ExcludeControlNames.Contains(CType(tsi, ToolStripLabel).Name) Then
                    If SetDisabled Then
                        prevControlState.Add(CType(tsi, ToolStripLabel).Name, CType(tsi, ToolStripLabel).Enabled)

                        CType(tsi, ToolStripLabel).Enabled = False
                    Else
                        CType(tsi, ToolStripLabel).Enabled = prevControlState(CType(tsi, ToolStripLabel).Name)
                    End If
                End If

            ElseIf TypeOf tsi Is ToolStripDropDownButton Then
                If Not ExcludeControlNames.Contains(CType(tsi, ToolStripDropDownButton).Name) Then
                    If SetDisabled Then
                        prevControlState.Add(CType(tsi, ToolStripDropDownButton).Name, CType(tsi, ToolStripDropDownButton).Enabled)

                        CType(tsi, ToolStripDropDownButton).Enabled = False
                    Else
                        CType(tsi, ToolStripDropDownButton).Enabled = prevControlState(CType(tsi, ToolStripDropDownButton).Name)
                    End If

                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' The list is stored as one "|"-joined string.
    ''' </summary>
    Private Sub RefreshRecentFilesMenu()
        ' The list is kept in the user's settings, so the next start has it too.
        BEoptCommon.Properties.Settings.Default.RecentFiles = String.Join("|", RecentFileList)
        BEoptCommon.Properties.Settings.Default.Save()
        'Unwire the tsmi click event for each existing child tool strip menu item
        For Each mi As ToolStripMenuItem In Me.RecentFilesToolStripMenuItem.DropDownItems
            ' Handlers are detached before the items are cleared, so discarded items don't stay
            ' wired to RecentFile_Click.
            RemoveHandler mi.Click, AddressOf RecentFile_Click
        Next

        'Clear any items from the Recent File list under the Project menu
        Me.RecentFilesToolStripMenuItem.DropDownItems.Clear()

        If RecentFileList.Count = 0 Then
            RecentFilesToolStripMenuItem.Visible = False
            ' With no recent files the submenu is hidden and left empty.
            Exit Sub
        Else
            RecentFilesToolStripMenuItem.Visible = True

            'Add each RecentFile into the Recent File list in the Project menu
            Dim m As ToolStripMenuItem() = New System.Windows.Forms.ToolStripMenuItem(RecentFileList.Count - 1) {}
            For i As Integer = 0 To RecentFileList.Count - 1
                m(i) = New ToolStripMenuItem
                ' Items are named by position, so tsmiRecentFiles0 is always the newest entry.
                m(i).Name = "tsmiRecentFiles" + i.ToString
                ' An ampersand is doubled so the menu shows it literally instead of treating it as
                ' a mnemonic marker.
                m(i).Text = RecentFileList(i).Replace("&", "&&")

                AddHandler m(i).Click, AddressOf RecentFile_Click

            Next

            Me.RecentFilesToolStripMenuItem.DropDownItems.AddRange(m)
        End If

    End Sub

    ''' <summary>
    ''' An empty path is ignored. Re-adding a listed path moves it to the top instead of creating a
    ''' duplicate.
    ''' </summary>
    Private Sub AddRecentFile(ByVal FileToAdd As String)
        If Not FileToAdd = String.Empty Then
            For i As Integer = RecentFileList.Count - 1 To 0 Step -1
                If RecentFileList(i) = FileToAdd Then
                    RecentFileList.RemoveAt(i)
                End If
            Next
            RecentFileList.Remove(FileToAdd) 'prevents duplicates
            RecentFileList.Insert(0, FileToAdd) 'place most recent at top
            'remove deeper items
            If RecentFileList.Count > 10 Then
                ' The cap is ten entries. If a new path is added to a full list of ten, the count
                ' becomes 11 and RemoveRange(10, 1) drops the oldest path.
                RecentFileList.RemoveRange(10, RecentFileList.Count - 10)
            End If
            ' Saving to settings and rebuilding the menu happen on every accepted addition.
            RefreshRecentFilesMenu()
        End If
    End Sub

    Private Sub ShowSettingsDialog()

        Dim dlg As New SettingsDlg(Me.Font)
        dlg.ShowDialog(Me)
        dlg.Dispose()

        ' The weather dropdowns are updated after the modal dialog closes, so they reflect any
        ' settings it changed.
        UpdateAllWeatherDropdowns(Nothing, Nothing)

        ' Set EnergyPlus timesteps for any beopt cases without results
        For i As Integer = 0 To tbCases.TabPages.Count - 1
            Dim dsnCase As ObjLibCS.BEoptCase
            dsnCase = CaseFromTabNum(i)
            ' Only cases without output take the new EnergyPlus timestep. Cases that already have
            ' results keep the timestep they hold.
            If dsnCase.HasOutput = False Then
                If dsnCase.Timestep <> MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.EPtimestep Then
                    dsnCase.Timestep = MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.EPtimestep
                End If
            End If
        Next

    End Sub

    Public Sub ShowOptionManager(ByVal CategoryName As String)
        ' The form repaints before the modal dialog opens over it.
        Me.Refresh()
        Dim Dlg As OptionManager = New OptionManager(CategoryName, Me.Font)
        ' The dialog is checked for disposal before ShowDialog, and the selections are applied
        ' only on OK.
        If Not Dlg Is Nothing AndAlso Not Dlg.IsDisposed AndAlso Not Dlg.Disposing AndAlso Dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            'Update all cases with their default options
            For Each NewCase As BEoptCase In BEoptProject.Cases
                ' On OK, every case is reset to its default selections, and then the tabs are
                ' refreshed to show them.
                NewCase.DefaultSelections()
            Next
            RefreshControls()
        End If

        If Not Dlg Is Nothing AndAlso Not Dlg.IsDisposed AndAlso Not Dlg.Disposing Then Dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Every case tab is refreshed: first each design's geometry, then each visible child view of a
    ''' supported type. Hidden views are skipped.
    ''' </summary>
    Private Sub RefreshControls()
        Dim tabcont As CaseTabPage
        Dim design As ObjLibCS.BEoptDesign
        For Each tabcont In tbCases.TabPages
            For Each design In tabcont.ParentCase.Designs
                design.RefreshGeometry()
            Next
            For Each child As Control In tabcont.Controls
                If TypeOf child Is OptionControl Then
                    If CType(child, OptionControl).Visible Then
                        CType(child, OptionControl).RefreshTreeOptions()
                        If CType(child, OptionControl).GridIsVisible Then
                            ' The grid is refreshed only when it is showing. The tree is refreshed
                            ' for every visible option control.
                            CType(child, OptionControl).RefreshGridOptions(Nothing)
                        End If
                    End If
                ElseIf TypeOf child Is DefaultChartView Then
                    If CType(child, DefaultChartView).Visible Then
                        CType(child, DefaultChartView).InitializeSubViews(True)
                    End If
                ElseIf TypeOf child Is GeometryControl Then
                    If CType(child, GeometryControl).Visible Then
                        CType(child, GeometryControl).Redraw()
                    End If
                End If
            Next
        Next
    End Sub
#End Region

End Class
