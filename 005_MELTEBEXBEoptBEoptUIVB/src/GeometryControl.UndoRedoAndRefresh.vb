' Handles the undo/redo replay of floor-plan cell edits, persists seven view options from menu
' check boxes, and lays out and refreshes the drawing area and its side controls. Undo and Redo
' wrap UndoDrawing and RedoDrawing, which write cell snapshots into the grid buffers held by
' PlanView.DwgGeo. They then rebuild the 3D render, floor area and button states. The undo and
' redo stacks are indexed by the shared counters UndoNum and RedoNum, and the UI sensitivity
' follows those counters. LoadSettings pushes the saved view options into the menu items and the
' renderer, and it detaches the menu handlers while it does so.
Imports System.Drawing.Imaging
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptUIVB.GeoEdit_Logic
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.ObjLibVB

Partial Public Class GeometryControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Each of the seven CheckedChanged handlers below only logs the click, copies the item's
    ''' Checked state into the user settings and saves them; none of them touches the renderer, so
    ''' the new value reaches the drawing when LoadSettings runs again. Exceptions are shown to the
    ''' user instead of being propagated out of the event.
    ''' </summary>
    Private Sub HideNeighborsToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.HideNeighbors = HideNeighborsToolStripMenuItem.Checked
            ' Saves the settings right away, so the option survives a crash or a close that never
            ' saves settings elsewhere.
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub ShowOutlineAboveToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.ShowAboveOutline = ShowOutlineAboveToolStripMenuItem.Checked
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub ShowOutlineBelowToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.ShowBelowOutline = ShowOutlineBelowToolStripMenuItem.Checked
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub ShowGroundPlaneToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.ShowGroundPlane = ShowGroundPlaneToolStripMenuItem.Checked
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub ShowNorthArrowToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.ShowNorthLine = ShowNorthArrowToolStripMenuItem.Checked
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub ShowRoofToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.ShowRoof = ShowRoofToolStripMenuItem.Checked
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub ShowSplitSurfacesToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            BEoptCommon.Properties.Settings.Default.ShowSplitSurfaces = ShowSplitSurfacesToolStripMenuItem.Checked
            BEoptCommon.Properties.Settings.Default.Save()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the level and space buttons and the level info, then calls LoadSettings last so
    ''' that the renderer and plan view get the persisted view options again after any rebuild.
    ''' </summary>
    Public Sub UpdateDrawing()
        UpdateLevelButtons()
        UpdateSpaceButtons()
        UpdateLevelInfoControls()

        Me.LoadSettings()
    End Sub

    Public Sub Redraw()
        ' Draws the plan first and then repaints the GL control; Control.Refresh invalidates and
        ' repaints synchronously, so the 3D view shows the current frame at once.
        PlanView.Draw()
        GlControl1.Refresh()
    End Sub

    Public Sub Resize()

        Try

            ' Returns before touching parentCase or any child control if the plan view has not
            ' been created yet, such as when a resize event fires during construction.
            If PlanViewFrame.PlanView Is Nothing Then Exit Sub

            Dim FormWidth As Integer
            Dim CurrentCase As ObjLibCS.BEoptCase = parentCase
            Dim CaseType = CurrentCase.ApplicationType

            ' The frame sizes itself first, because every position below is derived from its Left,
            ' Top, Width and Height.
            PlanViewFrame.OnParentResized(Me)

            FormWidth = Me.ClientRectangle.Width

            ' The error box is four text lines tall and sits at the bottom of the column right of
            ' the frame; the GL control fills the rest of that column above it, with a 20 px right
            ' margin. For example, FormWidth 1000, frame Left 0, Width 500 and Height 600 with a
            ' 15 px font give a GL control at Left 500, Width 480, Height 540, and an error box
            ' Top of 540.
            GeomErrorsTxtBox.Height = GeomErrorsTxtBox.Font.Height * 4
            GlControl1.Left = PlanViewFrame.Left + PlanViewFrame.Width
            GlControl1.Width = FormWidth - GlControl1.Left - 20
            GlControl1.Top = PlanViewFrame.Top
            GeomErrorsTxtBox.Left = GlControl1.Left
            GeomErrorsTxtBox.Width = GlControl1.Width
            GeomErrorsTxtBox.Top = PlanViewFrame.Top + PlanViewFrame.Height - GeomErrorsTxtBox.Height
            GlControl1.Height = PlanViewFrame.Height - GeomErrorsTxtBox.Height

            ' The four view buttons are laid out right to left from the GL control's bottom-right
            ' corner, inset 5 px: Left, then Back, Right and Front, each abutting the previous
            ' one. BringToFront keeps them drawn over the GL surface.
            btn_RenderLeft.Left = GlControl1.Left + GlControl1.Width - 5 - btn_RenderLeft.Width
            btn_RenderLeft.Top = GlControl1.Top + GlControl1.Height - 5 - btn_RenderLeft.Height
            btn_RenderLeft.BringToFront()
            btn_RenderBack.Left = btn_RenderLeft.Left - btn_RenderBack.Width
            btn_RenderBack.Top = btn_RenderLeft.Top
            btn_RenderBack.BringToFront()
            btn_RenderRight.Left = btn_RenderBack.Left - btn_RenderRight.Width
            btn_RenderRight.Top = btn_RenderBack.Top
            btn_RenderRight.BringToFront()
            btn_RenderFront.Left = btn_RenderRight.Left - btn_RenderFront.Width
            btn_RenderFront.Top = btn_RenderRight.Top
            btn_RenderFront.BringToFront()

            ' The renderer is resized last, after the GL control has its final size, so its
            ' viewport matches the new client area.
            PlanView.DwgGeo.DwgRenderer.REN_Resize()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one undo step and then rebuilds everything that depends on the grid: the plan
    ''' drawing, the renderer placement, the 3D render object, finished floor area, floor
    ''' sensitivity and level buttons. Errors are shown, not thrown.
    ''' </summary>
    Private Sub Undo()
        Try
            'Set the focus to the OpenGL control
            GlControl1.Focus()

            UndoDrawing()
            PlanView.Redraw()

            Dim CaseType = parentCase.ApplicationType

            'Update renderer positions  (do we need this?)
            PlanViewFrame.OnParentResized(Me)
            ' The render object is rebuilt from the restored grid before REN_Render, otherwise the
            ' 3D view would still show the geometry from before the undo.
            PlanView.DwgGeo.RenderObject_Create(True, True)
            PlanView.DwgGeo.DwgRenderer.REN_Render()


            'Perform any other update activities
            UpdateFinishedFloorArea(PlanView.DwgGeo.GetFinishedFloorArea(False))
            PlanView.DwgGeo.UpdateFloorSensitivity()
            UpdateLevelButtons()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reverts the cells recorded in UndoStates(UndoNum) and pushes their current values onto a new
    ''' redo entry, so RedoDrawing can replay them. Each undo cell holds the space number to
    ''' restore, while the matching redo cell holds the value that was stored just before. For
    ''' example, if the undo cell says (3,4) on level 1 is space 0 and the stored grid has 5 there,
    ''' the redo entry gets 5 and the grid goes back to 0.
    ''' </summary>
    Public Sub UndoDrawing()
        Dim cellsFound As Boolean
        Dim StoredActiveLevelNum As Short

        ' The active level is changed while cells are applied level by level, so it is saved here
        ' and restored after the loop.
        StoredActiveLevelNum = PlanView.DwgGeo.ActiveLevelNum

        ' The redo counter advances before the entry is filled, so the snapshot goes into a fresh
        ' slot above any existing redo entries.
        PlanView.DwgGeo.RedoNum = PlanView.DwgGeo.RedoNum + 1   'Increment the redo counter

        'Add all the cells in the current undo state to the redo state
        If PlanView.DwgGeo.RedoStates(PlanView.DwgGeo.RedoNum).Cells Is Nothing Then
            ' A redo slot that has never been used has no list yet; it is created on first use and
            ' cleared on reuse so old cells cannot mix into the new entry.
            PlanView.DwgGeo.RedoStates(PlanView.DwgGeo.RedoNum).Cells = New List(Of ObjLibVB.UndoRedoCell)
        End If

        PlanView.DwgGeo.RedoStates(PlanView.DwgGeo.RedoNum).Cells.Clear()
        For Each cell As ObjLibVB.UndoRedoCell In PlanView.DwgGeo.UndoStates(PlanView.DwgGeo.UndoNum).Cells
            ' Captures each cell's value from the stored grid before it is overwritten, and copies
            ' the location into a new Point so the redo entry does not share it with the undo
            ' entry.
            PlanView.DwgGeo.RedoStates(PlanView.DwgGeo.RedoNum).Cells.Add(New ObjLibVB.UndoRedoCell(New Point(cell.Location.X, cell.Location.Y), cell.LevelNum, PlanView.DwgGeo.GridSpaceNumStored(cell.LevelNum, cell.Location.X, cell.Location.Y)))
        Next

        'Now loop through the story levels and any cells from this undo step to the GridSpaceNumStored 
        Dim loopNum As Short
        ' Cells are applied one story at a time because the displayed and new buffers are reloaded
        ' from the stored grid for whichever level is active. A cell whose level falls outside 1
        ' to NumberStories is never applied here.
        For loopNum = 1 To PlanView.DwgGeo.NumberStories

            cellsFound = False

            'Now add the deleted cells back to the undo stack
            For Each cell As ObjLibVB.UndoRedoCell In PlanView.DwgGeo.UndoStates(PlanView.DwgGeo.UndoNum).Cells

                If cell.LevelNum = loopNum Then

                    ' The buffers are reloaded only when switching to a different level, so
                    ' several cells on the same level all land in one displayed buffer.
                    If PlanView.DwgGeo.ActiveLevelNum <> loopNum Then
                        PlanView.DwgGeo.ActiveLevelNum = loopNum
                        PlanView.DwgGeo.DrawingCopyArray(PlanView.DwgGeo.GridSpaceNumStored, PlanView.DwgGeo.GridSpaceNumDisplayed, -1)
                        Array.Copy(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumNew, PlanView.DwgGeo.GridSpaceNumDisplayed.Length)
                    End If

                    cellsFound = True
                    PlanView.DwgGeo.GridSpaceNumDisplayed(cell.Location.X, cell.Location.Y) = cell.SpaceNum

                End If
            Next

            ' Only levels that actually had cells are written back to the stored grid and have
            ' their foundation types recomputed; the other levels are left untouched.
            If cellsFound = True Then
                'Update the other buffers 
                Array.Copy(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumNew, PlanView.DwgGeo.GridSpaceNumDisplayed.Length)
                PlanView.DwgGeo.DrawingCopyArray(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumStored)
                PlanView.DwgGeo.UpdateHasFoundationTypes()
            End If


        Next
        ' After all levels are written, the original level is made active again and its buffers
        ' are reloaded, so the plan view shows the level the user was on rather than the last one
        ' edited.
        PlanView.DwgGeo.ActiveLevelNum = StoredActiveLevelNum

        'Update all the other buffers 
        PlanView.DwgGeo.DrawingCopyArray(PlanView.DwgGeo.GridSpaceNumStored, PlanView.DwgGeo.GridSpaceNumDisplayed, -1)
        Array.Copy(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumNew, PlanView.DwgGeo.GridSpaceNumDisplayed.Length)
        PlanView.DwgGeo.UpdateHasFoundationTypes()

        'Decrement the undo counter
        PlanView.DwgGeo.UndoNum = PlanView.DwgGeo.UndoNum - 1

        'Update the undo/redo UI control states
        UpdateUndoRedoControls(PlanView.DwgGeo.UndoNum, PlanView.DwgGeo.RedoNum)

        'Update floor-level details lists
        PlanView.DwgGeo.UpdateLevelDetails()

        ' The undo/redo buttons, level details and level info are refreshed from the new counters
        ' and grid, so the UI matches the restored state.
        UpdateLevelInfoControls()
    End Sub

    ''' <summary>
    ''' Mirrors Undo: it replays one redo step and then rebuilds the plan, the renderer placement,
    ''' the 3D render object, floor area, floor sensitivity and level buttons. Errors are shown, not
    ''' thrown.
    ''' </summary>
    Private Sub Redo()
        Try

            'Set the focus to the OpenGL control
            GlControl1.Focus()

            RedoDrawing()
            PlanView.Redraw()

            Dim CaseType = parentCase.ApplicationType

            'Update renderer positions  (do we need this?)
            PlanViewFrame.OnParentResized(Me)
            PlanView.DwgGeo.RenderObject_Create(True, True)
            PlanView.DwgGeo.DwgRenderer.REN_Render()

            'Perform any other update activities
            UpdateFinishedFloorArea(PlanView.DwgGeo.GetFinishedFloorArea(False))
            PlanView.DwgGeo.UpdateFloorSensitivity()
            UpdateLevelButtons()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the cells of RedoStates(RedoNum) into the stored grid, using the same level-by-level
    ''' buffer switching as UndoDrawing. No new undo entry is written: after UndoNum is raised, it
    ''' points at the entry UndoDrawing read, and UndoDrawing leaves that entry as it was.
    ''' </summary>
    Public Sub RedoDrawing()
        Dim loopNum As Short
        Dim cellsFound As Boolean
        Dim StoredActiveLevelNum As Short

        StoredActiveLevelNum = PlanView.DwgGeo.ActiveLevelNum

        For loopNum = 1 To PlanView.DwgGeo.NumberStories

            'Update things to reflect the cells
            cellsFound = False
            ' Each redo cell holds the value that UndoDrawing captured before it reverted that
            ' cell, so assigning it puts back the edit that was undone.
            For Each cell As ObjLibVB.UndoRedoCell In PlanView.DwgGeo.RedoStates(PlanView.DwgGeo.RedoNum).Cells

                If cell.LevelNum = loopNum Then

                    If PlanView.DwgGeo.ActiveLevelNum <> loopNum Then
                        PlanView.DwgGeo.ActiveLevelNum = loopNum
                        PlanView.DwgGeo.DrawingCopyArray(PlanView.DwgGeo.GridSpaceNumStored, PlanView.DwgGeo.GridSpaceNumDisplayed, -1)
                        Array.Copy(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumNew, PlanView.DwgGeo.GridSpaceNumDisplayed.Length)
                    End If

                    cellsFound = True
                    PlanView.DwgGeo.GridSpaceNumDisplayed(cell.Location.X, cell.Location.Y) = cell.SpaceNum
                End If
            Next

            ' As in UndoDrawing, only levels with replayed cells are copied into the new buffer
            ' and the stored grid, and only they have their foundation types updated.
            If cellsFound = True Then
                'Update the other buffers 
                Array.Copy(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumNew, PlanView.DwgGeo.GridSpaceNumDisplayed.Length)
                PlanView.DwgGeo.DrawingCopyArray(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumStored)
                PlanView.DwgGeo.UpdateHasFoundationTypes()
            End If

        Next loopNum
        ' The user's level is made active again and its buffers are reloaded from the stored grid,
        ' so the view shows the level the user was on.
        PlanView.DwgGeo.ActiveLevelNum = StoredActiveLevelNum

        'Update all the other buffers 
        PlanView.DwgGeo.DrawingCopyArray(PlanView.DwgGeo.GridSpaceNumStored, PlanView.DwgGeo.GridSpaceNumDisplayed, -1)
        Array.Copy(PlanView.DwgGeo.GridSpaceNumDisplayed, PlanView.DwgGeo.GridSpaceNumNew, PlanView.DwgGeo.GridSpaceNumDisplayed.Length)
        PlanView.DwgGeo.UpdateHasFoundationTypes()


        'Decrement the redo counter
        PlanView.DwgGeo.RedoNum = PlanView.DwgGeo.RedoNum - 1

        'Increment the undo counter
        PlanView.DwgGeo.UndoNum = PlanView.DwgGeo.UndoNum + 1

        'Update the undo/redo UI control states
        UpdateUndoRedoControls(PlanView.DwgGeo.UndoNum, PlanView.DwgGeo.RedoNum)

        'Update floor-level details lists
        PlanView.DwgGeo.UpdateLevelDetails()

        UpdateLevelInfoControls()
    End Sub

    ''' <summary>
    ''' Applies the persisted view options to both the menu check marks and the drawing. The
    ''' CheckedChanged handlers are detached first so that setting Checked here does not log a click
    ''' and save settings once per item. Each RemoveHandler is paired with an AddHandler, and
    ''' removing a handler that is not attached does nothing, so repeated calls never stack
    ''' subscriptions.
    ''' </summary>
    Private Sub LoadSettings()

        RemoveHandler HideNeighborsToolStripMenuItem.CheckedChanged, AddressOf Me.HideNeighborsToolStripMenuItem_CheckedChanged
        RemoveHandler ShowOutlineAboveToolStripMenuItem.CheckedChanged, AddressOf Me.ShowOutlineAboveToolStripMenuItem_CheckedChanged
        RemoveHandler ShowOutlineBelowToolStripMenuItem.CheckedChanged, AddressOf Me.ShowOutlineBelowToolStripMenuItem_CheckedChanged
        RemoveHandler ShowGroundPlaneToolStripMenuItem.CheckedChanged, AddressOf Me.ShowGroundPlaneToolStripMenuItem_CheckedChanged
        RemoveHandler ShowNorthArrowToolStripMenuItem.CheckedChanged, AddressOf Me.ShowNorthArrowToolStripMenuItem_CheckedChanged
        RemoveHandler ShowRoofToolStripMenuItem.CheckedChanged, AddressOf Me.ShowRoofToolStripMenuItem_CheckedChanged
        RemoveHandler ShowSplitSurfacesToolStripMenuItem.CheckedChanged, AddressOf Me.ShowSplitSurfacesToolStripMenuItem_CheckedChanged

        HideNeighborsToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.HideNeighbors
        ' The renderer is given the menu item's Checked value just set from settings, so the 3D
        ' view and the menu always agree after this call.
        PlanView.DwgGeo.DwgRenderer.REN_SetHideNeighbors(HideNeighborsToolStripMenuItem.Checked)

        ShowOutlineAboveToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.ShowAboveOutline
        ' Outline options belong to the 2D plan view, so they go to PlanView, not to the 3D
        ' renderer.
        PlanViewFrame.PlanView.DRAW_SetShowAboveOutline(ShowOutlineAboveToolStripMenuItem.Checked)

        ShowOutlineBelowToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.ShowBelowOutline
        PlanViewFrame.PlanView.DRAW_SetShowBelowOutline(ShowOutlineBelowToolStripMenuItem.Checked)

        ShowGroundPlaneToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.ShowGroundPlane
        PlanView.DwgGeo.DwgRenderer.REN_SetShowGroundPlane(ShowGroundPlaneToolStripMenuItem.Checked)

        ShowNorthArrowToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.ShowNorthLine
        PlanView.DwgGeo.DwgRenderer.REN_SetShowNorthArrow(ShowNorthArrowToolStripMenuItem.Checked)

        ShowRoofToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.ShowRoof
        PlanView.DwgGeo.DwgRenderer.REN_SetShowRoof(ShowRoofToolStripMenuItem.Checked)

        ShowSplitSurfacesToolStripMenuItem.Checked = BEoptCommon.Properties.Settings.Default.ShowSplitSurfaces
        PlanView.DwgGeo.DwgRenderer.REN_SetShowSplitSurfaces(ShowSplitSurfacesToolStripMenuItem.Checked)

        ' The handlers are attached again only after every item is set, so later clicks by the
        ' user are persisted again.
        AddHandler HideNeighborsToolStripMenuItem.CheckedChanged, AddressOf Me.HideNeighborsToolStripMenuItem_CheckedChanged
        AddHandler ShowOutlineAboveToolStripMenuItem.CheckedChanged, AddressOf Me.ShowOutlineAboveToolStripMenuItem_CheckedChanged
        AddHandler ShowOutlineBelowToolStripMenuItem.CheckedChanged, AddressOf Me.ShowOutlineBelowToolStripMenuItem_CheckedChanged
        AddHandler ShowGroundPlaneToolStripMenuItem.CheckedChanged, AddressOf Me.ShowGroundPlaneToolStripMenuItem_CheckedChanged
        AddHandler ShowNorthArrowToolStripMenuItem.CheckedChanged, AddressOf Me.ShowNorthArrowToolStripMenuItem_CheckedChanged
        AddHandler ShowRoofToolStripMenuItem.CheckedChanged, AddressOf Me.ShowRoofToolStripMenuItem_CheckedChanged
        AddHandler ShowSplitSurfacesToolStripMenuItem.CheckedChanged, AddressOf Me.ShowSplitSurfacesToolStripMenuItem_CheckedChanged

    End Sub

    ''' <summary>
    ''' Creates the radio button for one space, stores it in spaceButtons at the same index, and
    ''' gives it that space's name and color. SpaceType is set to the index, tying the button back
    ''' to its space.
    ''' </summary>
    Private Sub AddSpaceButton(ByVal index As Integer)
        Dim bgColor As Color
        bgColor = Me.BackColor

        spaceButtons(index) = New BEoptUIVB.SpaceRadioBtn
        spaceButtons(index).SpaceText = PlanView.DwgGeo.spaces(index).Name
        spaceButtons(index).SpaceColor = PlanView.DwgGeo.spaces(index).Color
        spaceButtons(index).SpaceTextBorderSize = 0
        ' The text background, hover color and pressed color all use the control's own back color,
        ' so the text area shows no color change on hover or press.
        spaceButtons(index).SpaceTextBackgroundColor = bgColor
        spaceButtons(index).SpaceTextMouseOverColor = bgColor
        spaceButtons(index).SpaceTextMouseDownColor = bgColor
        spaceButtons(index).SpaceType = index
        SpacesPanel.Controls.Add(spaceButtons(index))
        ' Width is set after the button is added to the panel, and is 10 px narrower than the
        ' panel.
        spaceButtons(index).Width = SpacesPanel.Width - 10

        ' All space buttons raise the same SpaceButtonEvent handler; it can tell them apart only
        ' by the SpaceType set above.
        AddHandler spaceButtons(index).SpaceButtonEvent, New BEoptUIVB.SpaceRadioBtn.SpaceColorButtonEventHandler(AddressOf Me.SpaceButtonEvent)

    End Sub


    ''' <summary>
    ''' Sets the same tooltip on the button and on its color and description parts, so hovering over
    ''' any part shows the space's tooltip.
    ''' </summary>
    Private Sub AssignSpacesToolTipTxt()
        Dim i As Integer

        For i = 0 To PlanView.DwgGeo.NumNonTemporarySpaces - 1
            Me.dwgToolTip.SetToolTip(Me.spaceButtons(i), PlanView.DwgGeo.spaces(i).TooltipText)
            Me.dwgToolTip.SetToolTip(Me.spaceButtons(i).ColorButton, PlanView.DwgGeo.spaces(i).TooltipText)
            Me.dwgToolTip.SetToolTip(Me.spaceButtons(i).SpaceDescButton, PlanView.DwgGeo.spaces(i).TooltipText)
        Next i
    End Sub

    ''' <summary>
    ''' The integer level is converted to StoryLevels; any value that matches none of the cases is
    ''' silently ignored.
    ''' </summary>
    Private Sub EnableLevelButton(ByVal LevelNum As Integer, ByVal enabled As Boolean)
        Dim levelType As StoryLevels

        levelType = LevelNum

        Select Case levelType
            Case StoryLevels.FND
                FoundationLvlBtn.Enabled = enabled
            Case StoryLevels.FLR1
                FirstLvlBtn.Enabled = enabled
            Case StoryLevels.FLR2
                SecondLvlBtn.Enabled = enabled
            Case StoryLevels.FLR3
                ThirdLvlBtn.Enabled = enabled
            Case StoryLevels.FLR4
                FourthLvlBtn.Enabled = enabled
            Case StoryLevels.ATTIC
                RoofLvlBtn.Enabled = enabled
        End Select
    End Sub

    Private Sub InitializeFloorControls()
        UpdateLevelButtons()

        ' Index 0 of stories is skipped, and every entry from 1 to the last gets its button
        ' enabled or disabled.
        For i As Integer = 1 To PlanView.DwgGeo.stories.Count - 1
            EnableLevelButton(i, PlanView.DwgGeo.stories(i).IsEnabled)
        Next

    End Sub

    ''' <summary>
    ''' The array is sized to the non-temporary space count. Index 0 is the empty space, which
    ''' serves as the eraser.
    ''' </summary>
    Private Sub InitSpaceButtons()
        ReDim spaceButtons(PlanView.DwgGeo.NumNonTemporarySpaces - 1)

        'Add a button for the empty cell space (with an erase icon instead of a color block)
        Dim spaceImage As Image

        ' Add the buttons for the non-temporary spaces (skipping the first empty space)
        For i As Integer = 1 To PlanView.DwgGeo.NumNonTemporarySpaces - 1
            AddSpaceButton(i)
        Next

        ' The empty space is added after all the others, so its button is the last control added
        ' to the panel, and it then gets the erase image in place of its color block.
        AddSpaceButton(0)

        spaceImage = My.Resources.erasespace
        spaceButtons(0).SpaceImage = spaceImage

    End Sub

    ''' <summary>
    ''' Checks the button for the given level; values that match no StoryLevels case leave every
    ''' button unchanged.
    ''' </summary>
    Private Sub SetLevelButtonCheck(ByVal setlevel As Integer)
        Dim levelType As StoryLevels

        levelType = setlevel

        Select Case levelType
            Case StoryLevels.FND
                FoundationLvlBtn.Checked = True
            Case StoryLevels.FLR1
                FirstLvlBtn.Checked = True
            Case StoryLevels.FLR2
                SecondLvlBtn.Checked = True
            Case StoryLevels.FLR3
                ThirdLvlBtn.Checked = True
            Case StoryLevels.FLR4
                FourthLvlBtn.Checked = True
            Case StoryLevels.ATTIC
                RoofLvlBtn.Checked = True
        End Select
    End Sub

    Private Sub SetSpaceButtonSelected(ByVal spaceButtonIndex As Integer, ByVal isSelected As Boolean)
        ' Indexes at or past the end of the button array are ignored.
        If spaceButtonIndex < spaceButtons.Count Then
            If isSelected Then
                ' The selected button is marked with bold text, a 1 px color border and focus on
                ' its color part; the unselected branch undoes the font and border but leaves
                ' focus alone.
                spaceButtons(spaceButtonIndex).SpaceTextFont = New Font(spaceButtons(spaceButtonIndex).SpaceTextFont, FontStyle.Bold)
                spaceButtons(spaceButtonIndex).SpaceColorBorderSize = 1
                spaceButtons(spaceButtonIndex).ColorButton.Select()
            Else
                spaceButtons(spaceButtonIndex).SpaceTextFont = New Font(spaceButtons(spaceButtonIndex).SpaceTextFont, FontStyle.Regular)
                spaceButtons(spaceButtonIndex).SpaceColorBorderSize = 0
            End If
        End If
    End Sub

    Private Sub SetSpaceButtonVisibility(ByVal spaceButtonIndex As Integer, ByVal isVisible As Boolean)
        If spaceButtonIndex < spaceButtons.Count Then
            spaceButtons(spaceButtonIndex).Visible = isVisible
        End If
    End Sub

    Public Sub UpdateLevelButtons()

        'Initialize the correct button
        Dim CurrentLevel As Integer = PlanViewFrame.PlanView.DwgGeo.ActiveLevelNum
        SetLevelButtonCheck(CurrentLevel)
        ' Unlike InitializeFloorControls, this loop always covers story indexes 1 to 6, whatever
        ' the size of stories.
        For i As Integer = 1 To 6
            EnableLevelButton(i, PlanView.DwgGeo.stories(i).IsEnabled)
        Next

    End Sub

    Private Sub UpdateScale()
        ' Shows the current zoom as feet per grid cell; a zoom scale of 2, for example, reads
        ' "Scale: 1 cell = 2 ft".
        lbl_DrawScale.Text = "Scale: 1 cell = " & PlanView.CurrZoomScale & " ft"
    End Sub


    Public Sub UpdateSpaceButtons()

        ' Show or hide the spaces based on the visibility property
        For i As Integer = 0 To PlanViewFrame.PlanView.DwgGeo.NumNonTemporarySpaces - 1
            If Me.PlanViewFrame.PlanView.DwgGeo.spaces(i).IsVisible Then
                SetSpaceButtonVisibility(i, True)
            Else
                SetSpaceButtonVisibility(i, False)
            End If

            If PlanViewFrame.PlanView.DwgGeo.ActiveSpaceButtonIndex = i Then
                SetSpaceButtonSelected(i, True)
            Else
                SetSpaceButtonSelected(i, False)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Raised by PlanView whenever the counters change, as well as called from UndoDrawing and
    ''' RedoDrawing. A count above zero enables the matching button and menu item; for example,
    ''' UndoNum 0 and RedoNum 2 disable undo and enable redo.
    ''' </summary>
    Public Sub UpdateUndoRedoControls(ByVal UndoNum As Integer, ByVal RedoNum As Integer) Handles PlanView.UpdateUndoRedoControls
        Try

            UIEventLogger.LogUIEvent("UndoNum: " & CommonMethods.ToBEoptString(UndoNum) & ", RedoNum: " & CommonMethods.ToBEoptString(RedoNum))

            UndoButton.Enabled = UndoNum > 0
            UndoToolStripMenuItem.Enabled = UndoNum > 0
            RedoButton.Enabled = RedoNum > 0
            RedoToolStripMenuItem.Enabled = RedoNum > 0

            ' Refresh repaints the buttons right away, so their enabled look changes even during a
            ' long redraw.
            UndoButton.Refresh()
            RedoButton.Refresh()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub UpdateZoomControlsSensitivity() Handles PlanView.UpdateZoomControlsSensitivity
        Try

            UIEventLogger.LogUIEvent("")

            ' Zoom in is enabled only at scale 2 and zoom out only at scale 1; at any other scale
            ' both buttons are disabled.
            ZoomPlusButton.Enabled = PlanView.CurrZoomScale = 2
            ZoomMinusButton.Enabled = PlanView.CurrZoomScale = 1


        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hides Visual Basic's IsNumeric inside this class. It returns True when Double.TryParse
    ''' accepts the text under the current culture, and the parsed value is discarded; for example,
    ''' "3.5" gives True and "" gives False.
    ''' </summary>
    Public Function IsNumeric(ByVal value As String) As Boolean
        return Double.TryParse(value, Nothing)
    End Function

    Public Sub UpdateDataPanel()

        ' The age-of-home label and text box are hidden for new construction and shown for an
        ' existing home; any other application type leaves their visibility unchanged.
        If parentCase.ApplicationType = ObjLibCS.BEoptCase.ApplicationTypeEnum.NewConstruction Then
            lbl_AgeOfHome.Hide()
            lbl_AgeOfHome2.Hide()
            txt_AgeOfHome.Hide()
        ElseIf parentCase.ApplicationType = ObjLibCS.BEoptCase.ApplicationTypeEnum.ExistingHome Then
            lbl_AgeOfHome.Show()
            lbl_AgeOfHome2.Show()
            txt_AgeOfHome.Show()
        End If

    End Sub

End Class
