' Connects the user events of a 2D plan drawing, a rendered 3D view (the GlControl1 handlers), a
' set of level buttons and the level detail inputs to one shared geometry object, PlanView.DwgGeo.
' Load configures the drawing frame, initializes the renderer and fills the house fields.
' Selecting a level button sets ActiveLevelNum (1 foundation through 6 roof), and
' UpdateLevelInfoControls then shows and fills that level's inputs while SkipGeometryChangeEvent
' is raised. Edits to those inputs are validated, written back to the geometry, and followed by a
' rebuild and re-render of the 3D view. The flags loaded, MouseOverRenderControl and
' MouseOverDrawControl are set by the mouse and load handlers and steer rendering and wheel
' handling.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibVB
Imports ERD = MELTEBEX.BEopt.BEoptCommon.ErrorDisplayForm
Partial Public Class GeometryControl
    Inherits UserControl


#Region "Control"

    ''' <summary>
    ''' Sets up the drawing frame, space buttons and floor controls, initializes the renderer, then
    ''' copies bedrooms, bathrooms, occupants and age of home from the geometry into their input
    ''' controls. LoadSettings runs last, after those values are in place.
    ''' </summary>
    Private Sub GeometryControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If Not (PlanViewFrame Is Nothing) And Not (PlanView Is Nothing) Then
                ' The scroll offsets are read before ConfigDrawing and the forced resize, then
                ' written back, so the drawing keeps its scroll position across setup.
                ' RepositionCanvas then runs with the restored offsets.
                Dim HSP As Integer = PlanView.DwgGeo.ScrollHorizontalPosition
                Dim VSP As Integer = PlanView.DwgGeo.ScrollVerticalPosition
                PlanViewFrame.ConfigDrawing(PlanView, DrawingButtonGroup, lbl_DrawFront, lbl_DrawScale, SpacesPanel, LevelsPanel, LevelInfoPanel, DataPanel)
                ' Calls the resize handler directly, with no sender or event arguments, so the
                ' layout matches the current size before the scroll offsets are restored.
                GeometryControl_Resize(Nothing, Nothing)
                PlanView.DwgGeo.ScrollHorizontalPosition = HSP
                PlanView.DwgGeo.ScrollVerticalPosition = VSP
                Call PlanViewFrame.RepositionCanvas()

                InitSpaceButtons()
                Call InitializeFloorControls()

                LevelInfoPanel.BorderStyle = BorderStyle.FixedSingle

                AssignSpacesToolTipTxt()
            End If

            'Init the geometry renderer
            PlanView.DwgGeo.DwgRenderer.REN_DrawInit()

            'Set controls
            UpdateScale()
            UpdateZoomControlsSensitivity()
            UpdateUndoRedoControls(PlanView.DwgGeo.UndoNum, PlanView.DwgGeo.RedoNum)

            With PlanViewFrame.PlanView.DwgGeo

                cmb_NumBeds.Text = .NumBeds.ToString()
                cmb_NumBaths.Text = .NumBaths.ToString()

                ' A missing occupant count is shown as "Default" rather than as a number.
                If .NumOccupants Is Nothing Then
                    cmb_NumOccupants.Text = "Default"
                Else
                    cmb_NumOccupants.Text = .NumOccupants.ToString()
                End If
                txt_AgeOfHome.Text = .RetrofitAgeOfHome.ToString()

            End With

            Me.BackColor = System.Drawing.SystemColors.Control
            Me.Dock = DockStyle.Fill
            Me.Margin = New Padding(0)

            LoadSettings()

        Catch ex As Exception
            ' An exception here is shown in the error form instead of propagating, and every setup
            ' step after the failing one is skipped.
            ERD.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the status text when the pointer is over the control's own background. The child
    ''' areas set their own messages on entry.
    ''' </summary>
    Private Sub GeometryControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        RaiseEvent StatusMessage(String.Empty)
    End Sub
    Private Sub GeometryControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Resize()
    End Sub
    ''' <summary>
    ''' Sends the wheel to whichever area the enter and leave handlers flagged as under the pointer.
    ''' Over the 3D view, a positive delta zooms in and any other delta zooms out. Over the plan
    ''' drawing, it moves to the nearest enabled level above or below, skipping disabled stories.
    ''' </summary>
    Private Sub GeometryControl_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))
            If MouseOverRenderControl = True Then
                If e.Delta > 0 Then
                    PlanView.DwgGeo.DwgRenderer.REN_ZoomIn()
                Else
                    PlanView.DwgGeo.DwgRenderer.REN_ZoomOut()
                End If
            ElseIf MouseOverDrawControl = True Then
                Dim ln As Integer = PlanViewFrame.PlanView.DwgGeo.ActiveLevelNum
                If e.Delta > 0 Then
                    ' The upward search covers levels ln+1 through 5. Example: active level 2 with
                    ' levels 3 and 4 disabled checks 3, 4 and 5 and selects 5. From level 5 the
                    ' loop runs zero times, so the wheel never reaches level 6.
                    If ln + 1 < 7 Then
                        For i As Integer = ln + 1 To 5
                            If PlanView.DwgGeo.stories(i).IsEnabled Then
                                SetLevelButtonCheck(i)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' The downward search only runs from level 2 or higher and stops at level 1.
                    ' If no lower level is enabled, nothing changes.
                    If ln - 1 > 0 Then
                        For i As Integer = ln - 1 To 1 Step -1
                            If PlanView.DwgGeo.stories(i).IsEnabled Then
                                SetLevelButtonCheck(i)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' When the control becomes visible, it repaints, lets the renderer adjust to the current size
    ''' and rebuilds the level info panel. Hiding the control does nothing here.
    ''' </summary>
    Private Sub GeometryControl_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles Me.VisibleChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            If Me.Visible Then
                Me.Refresh()
                If Not PlanView.DwgGeo Is Nothing Then
                    PlanView.DwgGeo.DwgRenderer.REN_Resize()
                End If
                UpdateLevelInfoControls()
            End If
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Re-renders the 3D view whenever the control moves.
    ''' </summary>
    Private Sub GeometryControl_Move(sender As Object, e As EventArgs) Handles Me.Move
        PlanView.DwgGeo.DwgRenderer.REN_Render()
    End Sub
#End Region
    'Rendered control
#Region "Rendered Control"
    ''' <summary>
    ''' Marks the GL surface as ready. Paint and the level detail handler check this flag before
    ''' they touch the renderer.
    ''' </summary>
    Private Sub GlControl1_Load(sender As System.Object, e As System.EventArgs)
        loaded = True
    End Sub
    ''' <summary>
    ''' Paint events that arrive before the GL surface has loaded are ignored. A rendering failure
    ''' is shown in the error form rather than thrown out of the paint event.
    ''' </summary>
    Private Sub GlControl1_Paint(sender As Object, e As PaintEventArgs)
        'necessary evil to trap :/
        If loaded Then
            Try
                PlanView.DwgGeo.DwgRenderer.REN_Render()
            Catch ex As Exception
                ERD.ShowError(ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The renderer receives every button press with GL-relative coordinates. For the context menu,
    ''' the cursor position is converted to this control's coordinates, because the menu is shown
    ''' relative to Me rather than to the GL surface.
    ''' </summary>
    Private Sub GlControl1_MouseDown(sender As Object, e As MouseEventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))

            PlanView.DwgGeo.DwgRenderer.REN_MouseDown(e.Button, e.X, e.Y)
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim pt As Point = Me.PointToClient(Cursor.Position)
                mnu_Render.Show(Me, pt)
            End If
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    Private Sub GlControl1_MouseMove(sender As Object, e As MouseEventArgs)
        Try
            PlanView.DwgGeo.DwgRenderer.REN_MouseMove(e.X, e.Y)
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    Private Sub GlControl1_MouseUp(sender As Object, e As MouseEventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))

            PlanView.DwgGeo.DwgRenderer.REN_MouseUp(e.Button)
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    Private Sub GlControl1_Resize(sender As Object, e As EventArgs)
        If loaded Then
        End If
    End Sub
    ''' <summary>
    ''' Takes focus only while the form already holds focus, which lets wheel events reach this
    ''' control's MouseWheel handler without pulling focus from another window.
    ''' </summary>
    Private Sub GlControl1_MouseEnter(sender As Object, e As EventArgs)
        Try
            RaiseEvent StatusMessage(Properties.Resources.RenderingMouseOverMessage)
            MouseOverRenderControl = True
            If Me.FindForm.ContainsFocus Then Me.Focus()
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    Private Sub GlControl1_MouseLeave(sender As Object, e As EventArgs)
        Try
            RaiseEvent StatusMessage(String.Empty)
            MouseOverRenderControl = False
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Plan View"

    ''' <summary>
    ''' A right click on the plan drawing opens the drawing menu on every level except 6, the roof.
    ''' </summary>
    Private Sub PlanView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PlanView.MouseDown
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))

            Dim g As DrawingGeometry = PlanViewFrame.PlanView.DwgGeo
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim pt As Point = Me.PointToClient(Cursor.Position)

                If g.ActiveLevelNum <> 6 Then
                    mnu_Draw.Show(Me, pt)
                End If
            End If
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub

    Private Sub PlanView_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanView.MouseEnter
        Try
            MouseOverDrawControl = True
            If Me.FindForm.ContainsFocus Then Me.Focus()

            RaiseEvent StatusMessage(Properties.Resources.DrawingMouseOverMessage)
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    Private Sub PlanView_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlanView.MouseLeave
        Try
            MouseOverDrawControl = False
            RaiseEvent StatusMessage(String.Empty)
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "Levels"

    Private Sub LevelsPanel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LevelsPanel.MouseEnter, FoundationLvlBtn.MouseEnter, FirstLvlBtn.MouseEnter, SecondLvlBtn.MouseEnter, ThirdLvlBtn.MouseEnter, FourthLvlBtn.MouseEnter, RoofLvlBtn.MouseEnter, Label1.MouseEnter
        RaiseEvent StatusMessage(Properties.Resources.LevelsPanelMouseOverMessage)
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the button being unchecked and for the one being checked. The
    ''' static LastLvlNum ensures the refresh sequence runs only once per real level change. It
    ''' starts at -1, so the first event always refreshes. If no button is checked, ActiveLevelNum
    ''' keeps its previous value.
    ''' </summary>
    Private Sub LevelBtn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FoundationLvlBtn.CheckedChanged, FirstLvlBtn.CheckedChanged, SecondLvlBtn.CheckedChanged, ThirdLvlBtn.CheckedChanged, FourthLvlBtn.CheckedChanged, RoofLvlBtn.CheckedChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            Static LastLvlNum As Integer = -1

            With PlanViewFrame.PlanView.DwgGeo
                If FoundationLvlBtn.Checked Then
                    .ActiveLevelNum = 1
                ElseIf FirstLvlBtn.Checked Then
                    .ActiveLevelNum = 2
                ElseIf SecondLvlBtn.Checked Then
                    .ActiveLevelNum = 3
                ElseIf ThirdLvlBtn.Checked Then
                    .ActiveLevelNum = 4
                ElseIf FourthLvlBtn.Checked Then
                    .ActiveLevelNum = 5
                ElseIf RoofLvlBtn.Checked Then
                    .ActiveLevelNum = 6
                End If

                ' LevelIsChanging stays True while the spaces, level details, info controls and
                ' space buttons are refreshed and the drawing is redrawn, then is cleared.
                If LastLvlNum <> .ActiveLevelNum Then
                    LevelIsChanging = True
                    .UpdateSpacesVisibilityAndPositions()
                    .UpdateLevelDetails()
                    UpdateLevelInfoControls()
                    UpdateSpaceButtons()
                    PlanView.Redraw()
                    LevelIsChanging = False
                End If
                LastLvlNum = .ActiveLevelNum

            End With

        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides each group of level inputs from the active story's Add*Ctrl flags. The
    ''' foundation above-grade height is shown when either the basement or the crawlspace input is
    ''' shown. It then sizes the panel and fills the visible inputs from the geometry.
    ''' </summary>
    Public Sub UpdateLevelInfoControls()

        If PlanViewFrame.PlanView.DwgGeo Is Nothing Then Exit Sub
        Dim CurLevel As Integer = PlanViewFrame.PlanView.DwgGeo.ActiveLevelNum
        Dim LevelInfoPanelHt As Integer = 0

        Dim AddAtLeastOneControl As Boolean = False

        If PlanView.DwgGeo.stories(CurLevel).AddBasementCtrl = True Then
            basementHeightTxtBox.Visible = True
            basementHtLbl.Visible = True
            basementHtUnitsLbl.Visible = True

            AddAtLeastOneControl = True
        Else
            basementHeightTxtBox.Visible = False
            basementHtLbl.Visible = False
            basementHtUnitsLbl.Visible = False
        End If
        If PlanView.DwgGeo.stories(CurLevel).AddCrawlspaceCtrl = True Then
            crawlspaceHeightTxtBox.Visible = True
            crawlspaceHtLbl.Visible = True
            crawlspaceHtUnitsLbl.Visible = True

            AddAtLeastOneControl = True
        Else
            crawlspaceHeightTxtBox.Visible = False
            crawlspaceHtLbl.Visible = False
            crawlspaceHtUnitsLbl.Visible = False
        End If
        If PlanView.DwgGeo.stories(CurLevel).AddBasementCtrl = True OrElse PlanView.DwgGeo.stories(CurLevel).AddCrawlspaceCtrl = True Then
            foundationAGHeightTxtBox.Visible = True
            foundationAGHtLbl.Visible = True
            foundationAGHtUnitsLbl.Visible = True

            AddAtLeastOneControl = True
        Else
            foundationAGHeightTxtBox.Visible = False
            foundationAGHtLbl.Visible = False
            foundationAGHtUnitsLbl.Visible = False
        End If
        If PlanView.DwgGeo.stories(CurLevel).AddPierbeamCtrl = True Then
            pierbeamHeightTxtBox.Visible = True
            pierbeamHtLbl.Visible = True
            pierbeamHtUnitsLbl.Visible = True

            AddAtLeastOneControl = True
        Else
            pierbeamHeightTxtBox.Visible = False
            pierbeamHtLbl.Visible = False
            pierbeamHtUnitsLbl.Visible = False
        End If
        If PlanView.DwgGeo.stories(CurLevel).AddRoofCtrl = True Then
            roofPitchComboBox.Visible = True
            roofPitchLbl.Visible = True
            roofTypeComboBox.Visible = True
            roofTypeLbl.Visible = True
            roofStructureComboBox.Visible = True
            roofStructureLbl.Visible = True

            AddAtLeastOneControl = True
        Else
            roofPitchComboBox.Visible = False
            roofPitchLbl.Visible = False
            roofTypeComboBox.Visible = False
            roofTypeLbl.Visible = False
            roofStructureComboBox.Visible = False
            roofStructureLbl.Visible = False
        End If
        If PlanView.DwgGeo.stories(CurLevel).AddWallCtrl = True Then
            wallHeightTxtBox.Visible = True
            wallHeightLbl.Visible = True
            wallHeightUnitsLbl.Visible = True

            AddAtLeastOneControl = True
        Else
            wallHeightTxtBox.Visible = False
            wallHeightLbl.Visible = False
            wallHeightUnitsLbl.Visible = False
        End If

        ' The panel is hidden when no group applies. Its height is the lowest bottom edge among
        ' the visible children plus 5; for example, visible bottoms of 30 and 58 give a height of
        ' 63.
        LevelInfoPanel.Visible = AddAtLeastOneControl
        For Each ctrl As Control In LevelInfoPanel.Controls
            If ctrl.Visible Then
                LevelInfoPanelHt = Math.Max(LevelInfoPanelHt, ctrl.Top + ctrl.Height)
            End If
        Next
        LevelInfoPanel.Height = LevelInfoPanelHt + 5

        ' On level 6 the method stops after layout, so values are filled only for levels 1 to 5.
        If CurLevel > 5 Then Exit Sub

        'Set controls
        SkipGeometryChangeEvent = True

        'Set texts
        If roofPitchComboBox.Visible Then
            ' RoofPitch is a rise per unit of run. It is multiplied by 12, rounded and formatted
            ' as "n:12" to find the matching item; for example, 0.5 becomes "6:12". If no item
            ' matches, FindStringExact returns -1, which clears the selection.
            roofPitchComboBox.SelectedIndex = roofPitchComboBox.FindStringExact(CInt(PlanView.DwgGeo.stories(CurLevel).RoofPitch * 12).ToString & ":12")
        End If
        If roofTypeComboBox.Visible Then
            ' The stored RoofType is used directly as the item index, so the order of the combo
            ' items must follow the stored values. The same holds for RoofStructure.
            roofTypeComboBox.SelectedIndex = PlanView.DwgGeo.stories(CurLevel).RoofType
        End If
        If roofStructureComboBox.Visible Then
            roofStructureComboBox.SelectedIndex = PlanView.DwgGeo.stories(CurLevel).RoofStructure
        End If

        If crawlspaceHeightTxtBox.Visible = True Then
            crawlspaceHeightTxtBox.Text = PlanView.DwgGeo.CrawlspaceHeight.ToString
        End If
        If pierbeamHeightTxtBox.Visible = True Then
            pierbeamHeightTxtBox.Text = PlanView.DwgGeo.PierbeamHeight.ToString
        End If
        If basementHeightTxtBox.Visible = True Then
            basementHeightTxtBox.Text = PlanView.DwgGeo.BasementHeight.ToString
        End If
        If foundationAGHeightTxtBox.Visible = True Then
            foundationAGHeightTxtBox.Text = PlanView.DwgGeo.FoundationAboveGradeHeight.ToString
        End If
        If wallHeightTxtBox.Visible Then
            wallHeightTxtBox.Text = PlanView.DwgGeo.stories(CurLevel).StoryHeight.ToString
        End If

        ' Cleared once filling is complete, so later user edits are written to the geometry again.
        SkipGeometryChangeEvent = False
    End Sub

#End Region

    ''' <summary>
    ''' Passes True, so an invalid entry is reported and reverted only when the user leaves the box.
    ''' </summary>
    Private Sub LevelInfo_TextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles crawlspaceHeightTxtBox.LostFocus, pierbeamHeightTxtBox.LostFocus, basementHeightTxtBox.LostFocus, foundationAGHeightTxtBox.LostFocus, wallHeightTxtBox.LostFocus
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            LevelDetailsTextChanged(sender, True)
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Passes False, so each keystroke applies a valid value at once and silently ignores an
    ''' invalid or out-of-range one.
    ''' </summary>
    Private Sub LevelInfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles crawlspaceHeightTxtBox.TextChanged, pierbeamHeightTxtBox.TextChanged, basementHeightTxtBox.TextChanged, foundationAGHeightTxtBox.TextChanged, wallHeightTxtBox.TextChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            LevelDetailsTextChanged(sender, False)
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Identifies which height box changed and records its current geometry value for reverting. It
    ''' then checks that the text is a number within the range for the active level and writes the
    ''' value as a Single to the geometry. Any bad text or out-of-range value leaves the geometry
    ''' unchanged. While programmatic filling is in progress (SkipGeometryChangeEvent), nothing
    ''' happens.
    ''' </summary>
    Private Sub LevelDetailsTextChanged(ByVal TxtBox As Object, ByVal LostFocus As Boolean)
        Dim val As Double
        Dim minVal As Single
        Dim maxVal As Single
        Try
            UIEventLogger.LogUIEvent("TxtBox: " & CommonMethods.ToBEoptString(TxtBox) & ", LostFocus:" & CommonMethods.ToBEoptString(LostFocus))

            Dim lblStr As String = ""
            Dim ctrl As Control = CType(TxtBox, Control)
            Dim OldVal As Double = 0

            If PlanView.DwgGeo Is Nothing Then Exit Sub
            If SkipGeometryChangeEvent = True Then Exit Sub

            'Get property
            If ctrl.Equals(basementHeightTxtBox) Then
                lblStr = "Basement height"
                OldVal = PlanView.DwgGeo.BasementHeight
            ElseIf ctrl.Equals(foundationAGHeightTxtBox) Then
                lblStr = "Foundation above-grade height"
                OldVal = PlanView.DwgGeo.FoundationAboveGradeHeight
            ElseIf ctrl.Equals(wallHeightTxtBox) Then
                lblStr = "Wall height"
                OldVal = PlanView.DwgGeo.stories(PlanView.DwgGeo.ActiveLevelNum).StoryHeight.Value
            ElseIf ctrl.Equals(crawlspaceHeightTxtBox) Then
                lblStr = "Crawlspace height"
                OldVal = PlanView.DwgGeo.CrawlspaceHeight
            ElseIf ctrl.Equals(pierbeamHeightTxtBox) Then
                lblStr = "Pier & Beam height"
                OldVal = PlanView.DwgGeo.PierbeamHeight
            End If

            ' An empty box leaves the geometry untouched, so clearing a field while typing neither
            ' reverts it nor changes anything.
            If ctrl.Text.Length = 0 Then
                Exit Sub
            End If

            'Validate
            If ctrl.Visible Then
                If MathRoutines.MATH_ValidNum(ctrl.Text) = False Then
                    If LostFocus Then
                        ' Both handlers are detached while the message box is up and the old text
                        ' is restored. Otherwise, the focus loss to the message box and the text
                        ' reset would re-enter this method. They are reattached in the reverse
                        ' order.
                        RemoveHandler ctrl.LostFocus, AddressOf Me.LevelInfo_TextLostFocus
                        RemoveHandler ctrl.TextChanged, AddressOf Me.LevelInfo_TextChanged
                        MsgBox(lblStr & " is not a valid number.", MsgBoxStyle.Exclamation)
                        ctrl.Text = OldVal.ToString
                        ctrl.Focus()
                        AddHandler ctrl.TextChanged, AddressOf Me.LevelInfo_TextChanged
                        AddHandler ctrl.LostFocus, AddressOf Me.LevelInfo_TextLostFocus
                    End If
                    Exit Sub
                End If
                'Validate value
                val = Convert.ToDouble(ctrl.Text)
                ' The limits in feet depend on the level. Level 2 allows 8 to 20. Level 1 uses
                ' each foundation box's own range. Any other level allows 2 to 20. Example: a
                ' crawlspace height of 6 on level 1 exceeds 5, so leaving the box shows the
                ' message and restores the old value.
                If PlanView.DwgGeo.ActiveLevelNum = 2 Then
                    minVal = 8.0#
                    maxVal = 20.0#
                ElseIf PlanView.DwgGeo.ActiveLevelNum = 1 Then
                    If ctrl.Equals(basementHeightTxtBox) Then
                        minVal = 5.0#
                        maxVal = 12.0#
                    ElseIf ctrl.Equals(crawlspaceHeightTxtBox) Then
                        minVal = 1.5#
                        maxVal = 5.0#
                    ElseIf ctrl.Equals(pierbeamHeightTxtBox) Then
                        minVal = 0.5#
                        maxVal = 8.0#
                    ElseIf ctrl.Equals(foundationAGHeightTxtBox) Then
                        minVal = 0
                        maxVal = 12.0#
                    End If
                Else
                    minVal = 2
                    maxVal = 20.0#
                End If
                If val < minVal Or val > maxVal Then
                    If LostFocus Then
                        RemoveHandler ctrl.LostFocus, AddressOf Me.LevelInfo_TextLostFocus
                        RemoveHandler ctrl.TextChanged, AddressOf Me.LevelInfo_TextChanged
                        MsgBox(lblStr & " must be between " & minVal & " and " & maxVal & " feet.", MsgBoxStyle.Exclamation)
                        ctrl.Text = OldVal.ToString
                        ctrl.Focus()
                        AddHandler ctrl.TextChanged, AddressOf Me.LevelInfo_TextChanged
                        AddHandler ctrl.LostFocus, AddressOf Me.LevelInfo_TextLostFocus
                    End If
                    Exit Sub
                End If
            End If

            'Set property
            If ctrl.Visible Then
                ' Values are written only for a visible box, which is also the only case where val
                ' was parsed and checked above.
                If ctrl.Equals(basementHeightTxtBox) Then
                    PlanView.DwgGeo.BasementHeight = CSng(val)
                ElseIf ctrl.Equals(crawlspaceHeightTxtBox) Then
                    PlanView.DwgGeo.CrawlspaceHeight = CSng(val)
                ElseIf ctrl.Equals(pierbeamHeightTxtBox) Then
                    PlanView.DwgGeo.PierbeamHeight = CSng(val)
                ElseIf ctrl.Equals(wallHeightTxtBox) Then
                    PlanView.DwgGeo.stories(PlanView.DwgGeo.ActiveLevelNum).StoryHeight = CSng(val)
                ElseIf ctrl.Equals(foundationAGHeightTxtBox) Then
                    PlanView.DwgGeo.FoundationAboveGradeHeight = CSng(val)
                End If

                'Re-draw if on screen
                If Me.Visible AndAlso loaded Then
                    Call PlanView.DwgGeo.RenderObject_Create(True, True)
                    PlanView.DwgGeo.DwgRenderer.REN_Render()
                End If
            End If
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Any change to one of the three roof combos re-applies all of the visible ones to the active
    ''' level, then rebuilds and renders the 3D view. Changes made while SkipGeometryChangeEvent is
    ''' set, during programmatic filling, are ignored.
    ''' </summary>
    Private Sub LevelInfo_ComboChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles roofTypeComboBox.SelectedIndexChanged, roofPitchComboBox.SelectedIndexChanged, roofStructureComboBox.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            If SkipGeometryChangeEvent = True Then Exit Sub

            Dim val As String

            'Get and set geometry
            If roofPitchComboBox.Visible AndAlso roofPitchComboBox.Text.Length > 0 Then
                ' The pitch text "rise:run" is split on the colon and divided; for example, "6:12"
                ' gives 0.5, which is stored as RoofPitch.
                val = roofPitchComboBox.Text
                Dim vals() As String = Split(val, ":")
                val = (CSng(vals(0)) / CSng(vals(1))).ToString
                PlanView.DwgGeo.stories(PlanView.DwgGeo.ActiveLevelNum).RoofPitch = CSng(val)
            End If
            If roofTypeComboBox.Visible Then
                ' Roof type and roof structure are passed to the geometry as the selected item's
                ' text, not as its index.
                val = roofTypeComboBox.SelectedItem.ToString
                Call PlanView.DwgGeo.DRAW_SetRoofType(PlanView.DwgGeo.ActiveLevelNum, val)
            End If
            If roofStructureComboBox.Visible Then
                val = roofStructureComboBox.SelectedItem.ToString
                Call PlanView.DwgGeo.DRAW_SetRoofStructure(PlanView.DwgGeo.ActiveLevelNum, val)
            End If

            'Draw changes
            Call PlanView.DwgGeo.RenderObject_Create(True, True)
            PlanView.DwgGeo.DwgRenderer.REN_Render()
        Catch ex As Exception
            ERD.ShowError(ex)
        End Try
    End Sub

#Region "FrameScale"

#End Region

End Class
