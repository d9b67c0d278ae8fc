' Takes user input from the geometry editor's side panel and draw menu and passes each change on
' to the drawing geometry and renderer reached through the plan view. Space-button events set the
' active space index and refresh the buttons. The bedroom, bathroom, occupant and home-age boxes
' write parsed values into the drawing geometry, and the home age can also lower retrofit
' existing-option ages across the parent case's designs. The menu and button handlers drive the
' renderer's elevation views, zoom, rotation and display toggles, along with undo, redo and
' clearing the building. Most handlers log the event first and send any exception to the error
' form, so a failure shows a dialog instead of propagating.
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class GeometryControl
    Inherits System.Windows.Forms.UserControl

#Region "Space Buttons"
    ''' <summary>
    ''' Public entry point for space-button notifications. Each call sets the active space,
    ''' refreshes every button, and also runs the double-click action when the click type is a
    ''' double click.
    ''' </summary>
    Public Sub SpaceButtonEvent(sender As Object, e As SpaceButtonDataEventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & ", clickType: " & CommonMethods.ToBEoptString(e.ClickType) & ", spaceType: " & CommonMethods.ToBEoptString(e.SpaceType))
            ' The space type enum is cast straight to a Short index, so its numeric values must
            ' match the positions the space buttons use.
            Me.PlanViewFrame.PlanView.DwgGeo.ActiveSpaceButtonIndex = CShort(e.SpaceType)
            ' The buttons are refreshed after the index changes, so they show the newly chosen
            ' space as active.
            Me.UpdateSpaceButtons()
            If e.ClickType = CommonEnums.ClickTypeEnum.DoubleClick Then
                ' This runs only after the index is set, so the double-click action works on the
                ' space just picked and not on the previous one.
                Me.PlanView.DRAW_ActiveSpaceDblClick()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SpacesPanel_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles SpacesPanel.MouseEnter
        ' The same resource message is raised for entering the panel and for moving over its
        ' label, so the status bar reads the same across both.
        RaiseEvent StatusMessage(MELTEBEX.BEopt.BEoptCommon.Properties.Resources.SpacesPanelMouseOverMessage)
    End Sub

    Private Sub SpacesPanel_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblSpaces.MouseMove
        RaiseEvent StatusMessage(MELTEBEX.BEopt.BEoptCommon.Properties.Resources.SpacesPanelMouseOverMessage)
    End Sub

#End Region

#Region "Floor Plan Information"
    Private Sub Cmb_NumBeds_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_NumBeds.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Integer.Parse throws on text that isn't a whole number. The catch then shows the
            ' error, and NumBeds keeps its earlier value.
            Me.PlanViewFrame.PlanView.DwgGeo.NumBeds = Integer.Parse(Me.cmb_NumBeds.Text)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub Cmb_NumBaths_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_NumBaths.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Same rule as bedrooms: text that doesn't parse leaves NumBaths unchanged and shows
            ' an error.
            Me.PlanViewFrame.PlanView.DwgGeo.NumBaths = Integer.Parse(Me.cmb_NumBaths.Text)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub Cmb_NumOccupants_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_NumOccupants.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Dim dg As ObjLibVB.DrawingGeometry = Me.PlanViewFrame.PlanView.DwgGeo
            ' The literal "Default" is the one non-numeric choice accepted. It stores Nothing
            ' instead of a count.
            If Me.cmb_NumOccupants.Text = "Default" Then
                dg.NumOccupants = Nothing
            Else
                ' Any other text must parse as an integer, or the catch reports it and
                ' NumOccupants is left as it was.
                dg.NumOccupants = Integer.Parse(Me.cmb_NumOccupants.Text)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' On leaving the age box, the entered age is validated and stored. For low-rise cases, any
    ''' retrofit existing-option age above the new age is capped to it, after the user confirms.
    ''' Text that doesn't parse leaves homeAge at 0, which passes the check below.
    ''' </summary>
    Private Sub Txt_AgeOfHome_LostFocus(sender As Object, e As EventArgs) Handles txt_AgeOfHome.LostFocus
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Dim dg As ObjLibVB.DrawingGeometry = Me.PlanViewFrame.PlanView.DwgGeo
            Dim homeAge As Single
            Single.TryParse(Me.txt_AgeOfHome.Text, homeAge)
            ' A negative age skips both the option capping and the store, and goes to the error
            ' branch below.
            If homeAge >= 0 Then
                ' Only low-rise cases check option ages. For other application types the age is
                ' stored directly.
                If parentCase.ApplicationType = ObjLibCS.BEoptCase.ApplicationTypeEnum.LowRise Then
                    'DurationOfExistingHome
                    Dim Changed As Boolean = False
                    ' The first pass only detects whether any age would change, so the user is
                    ' asked once before anything is modified.
                    For Each d As ObjLibCS.BEoptDesign In parentCase.Designs
                        If d.DesignType = ObjLibCS.BEoptDesign.DesignTypeEnum.Retrofit Then
                            For Each dopt As ObjLibCS.DesignOption In d.DesignOptions
                                For Each ropt As ObjLibCS.DesignOptionAge In dopt.RetrofitExistingAges
                                    ' Ages equal to the infinite-lifetime value are never treated
                                    ' as too large. For example, with a home age of 20, options
                                    ' aged 15, 30 and infinite flag only the 30.
                                    If (ropt.Value > homeAge) AndAlso (ropt.Value <> ObjLibCS.EconomicProperty.InfiniteLifetimeValue) Then
                                        Changed = True
                                    End If
                                Next
                            Next
                        End If
                    Next
                    If Changed = True Then
                        ' Cancel undoes the edit by putting the currently stored age back in the
                        ' box and returning before RetrofitAgeOfHome is written. The geometry and
                        ' the options then both stay unchanged.
                        If MessageBox.Show("Age of home set to " & homeAge & " years but existing home options found with ages larger than that; their ages will be reduced to " & homeAge & ".", "Option Ages", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                            Me.txt_AgeOfHome.Text = dg.RetrofitAgeOfHome.ToString()
                            ' Focus and selection go back to the box so the user can type a
                            ' different age straight away.
                            Me.txt_AgeOfHome.Focus()
                            Me.txt_AgeOfHome.SelectAll()
                            Return
                        End If
                        ' The second pass uses the same condition as the first, so it changes
                        ' exactly the ages that triggered the prompt. In the example above, 30
                        ' becomes 20 while 15 and infinite stay as they are.
                        For Each d As ObjLibCS.BEoptDesign In parentCase.Designs
                            If d.DesignType = ObjLibCS.BEoptDesign.DesignTypeEnum.Retrofit Then
                                For Each dopt As ObjLibCS.DesignOption In d.DesignOptions
                                    For Each ropt As ObjLibCS.DesignOptionAge In dopt.RetrofitExistingAges
                                        If (ropt.Value > homeAge) AndAlso (ropt.Value <> ObjLibCS.EconomicProperty.InfiniteLifetimeValue) Then
                                            ropt.Value = homeAge
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    End If
                End If
                ' This is reached for any non-negative age: after the user confirms, when nothing
                ' needed capping, or in a non-low-rise case.
                dg.RetrofitAgeOfHome = homeAge
            Else
                ' The bad text stays in the box, which is focused and selected so the user can
                ' correct it.
                MessageBox.Show("Age of home must be greater than or equal to 0.", "Error", MessageBoxButtons.OK)
                Me.txt_AgeOfHome.Focus()
                Me.txt_AgeOfHome.SelectAll()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The geometry's FFA and the displayed text are set from the same value, so the model and the
    ''' box agree after each call.
    ''' </summary>
    Public Sub UpdateFinishedFloorArea(ByVal TotalFFA As Single)
        ' This goes through Me.PlanView, while other handlers here go through
        ' PlanViewFrame.PlanView.
        Me.PlanView.DwgGeo.FFA = TotalFFA
        Me.txt_FFA.Text = TotalFFA.ToString
    End Sub

    ''' <summary>
    ''' Wired to the plan view's ErrorMessage event. Each message replaces the whole box text
    ''' instead of adding to it.
    ''' </summary>
    Public Sub UpdateGeometryErrorsText(ByVal NewText As String) Handles PlanView.ErrorMessage
        Try
            UIEventLogger.LogUIEvent("NewText: " & CommonMethods.ToBEoptString(NewText))
            Me.GeomErrorsTxtBox.Text = NewText
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Draw Menu"

    Private Sub Btn_RenderFront_Click(sender As Object, e As EventArgs) Handles btn_RenderFront.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Each elevation button passes its own fixed index: front 0, right 1, back 2, left 3.
            Me.PlanView.DwgGeo.DwgRenderer.REN_SetElevationView(0)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub Btn_RenderRight_Click(sender As Object, e As EventArgs) Handles btn_RenderRight.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Me.PlanView.DwgGeo.DwgRenderer.REN_SetElevationView(1)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub Btn_RenderBack_Click(sender As Object, e As EventArgs) Handles btn_RenderBack.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Me.PlanView.DwgGeo.DwgRenderer.REN_SetElevationView(2)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub Btn_RenderLeft_Click(sender As Object, e As EventArgs) Handles btn_RenderLeft.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Me.PlanView.DwgGeo.DwgRenderer.REN_SetElevationView(3)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ZoomPlusButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomPlusButton.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Zoom is only touched when the frame holds a plan view. Otherwise the click does
            ' nothing.
            If Not Me.PlanViewFrame.PlanView Is Nothing Then

                ' The zoom-in button sets a fixed scale value instead of stepping from the current
                ' one, so repeated clicks give the same result.
                Me.PlanView.CurrZoomScale = 1

                'Unpan the drawing:
                Me.PlanViewFrame.CenterCanvas()

                ' UpdateScale runs after the canvas is recentered, so it works from the new scale
                ' and position.
                Me.UpdateScale()

            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ZoomMinusButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomMinusButton.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            If Not Me.PlanViewFrame.PlanView Is Nothing Then

                ' Zoom-out likewise sets a fixed value, different from zoom-in's, and then
                ' recenters and updates the scale in the same order.
                Me.PlanView.CurrZoomScale = 2

                'Unpan the drawing:
                Me.PlanViewFrame.CenterCanvas()

                Me.UpdateScale()

            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub UndoButton_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoButton.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The toolbar button and the menu item both call the same Undo, so they behave the
            ' same.
            Me.Undo()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RedoButton_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedoButton.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Like Undo, Redo is shared by the toolbar button and the menu item.
            Me.Redo()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RedoToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RedoToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Me.Redo()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub UndoToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UndoToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Me.Undo()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub HideNeighborsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideNeighborsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The check mark and the renderer's neighbor display are flipped separately. They stay
            ' in step only if they started in step.
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            Me.PlanView.DwgGeo.DwgRenderer.REN_ToggleDisplayOfNeighbors()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ZoomInToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomInToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Zoom in the 3D renderer goes through the renderer's own methods, separate from the
            ' plan-view zoom buttons above.
            Me.PlanView.DwgGeo.DwgRenderer.REN_ZoomIn()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ZoomOutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomOutToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Me.PlanView.DwgGeo.DwgRenderer.REN_ZoomOut()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ResetViewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetViewToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Reset View calls the renderer's rotation reset, the same call that clearing the
            ' building makes.
            Me.PlanView.DwgGeo.DwgRenderer.REN_ResetRotation()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowGroundPlaneToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowGroundPlaneToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            ' As with neighbors, the menu check and the renderer's ground-plane flag are toggled
            ' independently.
            Me.PlanView.DwgGeo.DwgRenderer.REN_ToggleDisplayOfGroundPlane()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowNorthArrowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowNorthArrowToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            ' The north-arrow display is toggled in the renderer, with the menu check flipped on
            ' its own.
            Me.PlanView.DwgGeo.DwgRenderer.REN_ToggleDisplayOfNorthArrow()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowRoofToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowRoofToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            ' The roof display is toggled in the renderer, with the menu check flipped on its own.
            Me.PlanView.DwgGeo.DwgRenderer.REN_ToggleDisplayOfRoof()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowSplitSurfacesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowSplitSurfacesToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            ' The surface-split display is toggled in the renderer, with the menu check flipped on
            ' its own.
            Me.PlanView.DwgGeo.DwgRenderer.REN_ToggleDisplayOfSurfaceSplit()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ClearBuildingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearBuildingToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The drawing is cleared first, so that the floor-area readings and refreshes that
            ' follow all see the empty building.
            Me.PlanViewFrame.PlanView.DwgGeo.ClearDrawing(False)

            ' The floor area is read back from the geometry and not assumed to be zero. That keeps
            ' the box and FFA matching whatever the cleared geometry reports.
            Me.UpdateFinishedFloorArea(Me.PlanViewFrame.PlanView.DwgGeo.GetFinishedFloorArea(False))

            Me.PlanView.DwgGeo.DwgRenderer.REN_ResetRotation()

            Me.UpdateFinishedFloorArea(Me.PlanViewFrame.PlanView.DwgGeo.GetFinishedFloorArea(False))


            ' The main form is asked to update its drawing after the geometry is cleared and the
            ' view is reset.
            BEOpt_MainForm.UpdateDrawing()

            Me.PlanViewFrame.CenterCanvas()

            ' The active space index is reset before the spaces and buttons are refreshed, so both
            ' refreshes see the cleared selection.
            Me.PlanView.DwgGeo.ActiveSpaceButtonIndex = -1
            Me.PlanView.DwgGeo.UpdateSpacesVisibilityAndPositions()
            Me.UpdateSpaceButtons()

            ' Collect any stray floating objects
            GC.Collect()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowOutlineBelowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowOutlineBelowToolStripMenuItem.Click

        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            ' The new state comes from negating the plan view's own getter, not from the menu's
            ' Checked value. The two flips are independent.
            Me.PlanViewFrame.PlanView.DRAW_SetShowBelowOutline(Not Me.PlanViewFrame.PlanView.DRAW_GetShowBelowOutline)
            ' The plan view is redrawn after the flag changes, so the outline below shows or hides
            ' right away.
            Me.PlanViewFrame.PlanView.Redraw()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try

    End Sub

    Private Sub ShowOutlineAboveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowOutlineAboveToolStripMenuItem.Click

        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked
            ' The same pattern as the outline below, but for the outline of the level above.
            Me.PlanViewFrame.PlanView.DRAW_SetShowAboveOutline(Not Me.PlanViewFrame.PlanView.DRAW_GetShowAboveOutline)
            Me.PlanViewFrame.PlanView.Redraw()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try

    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' This opens the help section for the rendering area. The drawing-area help below uses
            ' a different anchor in the same page.
            CommonMethods.GoToHelp("inputs.html#rendering-area")
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub DrawHelpToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DrawHelpToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' This opens the drawing-area section of the same inputs help page.
            CommonMethods.GoToHelp("inputs.html#drawing-area")
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub


#End Region

End Class
