Option Strict On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Forms
Imports MELTEBEX.BEopt.ObjLibVB

''' <summary>
''' A panel that paints the floor-plan grid of the active level and turns mouse input into cell
''' edits. GridSpaceNumStored is indexed by level, then X, then Y; GridSpaceNumNew and
''' GridSpaceNumDisplayed hold the active level only. Drags change only GridSpaceNumNew.
''' </summary>
Public Class Drawing
    Inherits Panel

#Region "Private variables"
    Private m_font As Font
    Private Pan As Point
    Private OrigCell As Point
    ''' <summary>
    ''' Holds -1 on both axes after a right press, which stops the next mouse-up from saving.
    ''' </summary>
    Public CurrCell As Point
    Private LastMouseMoveX As Single
    Private LastMouseMoveY As Single
    Private PrevSpaceNumForOrigCell As UShort
    Private ShowBelowOutline As Boolean
    Private ShowAboveOutline As Boolean
    ''' <summary>
    ''' Shared by both grid-line loops, which set its colour and width before each line.
    ''' </summary>
    Private ReadOnly _pen As New Pen(Brushes.Black)
    Private lastToolTipText As String 'Determines if text needs to be erased from drawing area
    Private NumPixelsPerFoot As Short 'Measured in screen pixels
#End Region

#Region "Dwg grid"
    Dim DrawingMouseDown As Boolean
    Dim HorzScrollVal As Integer 'Keeps track of the parent's horizontal scroll value
    Dim VertScrollVal As Integer 'Keeps track of the parent's vertical scroll value
    Dim ParentWidth As Integer 'Keeps track of the parent's width
    Dim ParentHeight As Integer 'Keeps track of the parent's height
#End Region

#Region "Public properties"
    ''' <summary>
    ''' The inclusive cell range that the drawing loops cover, kept at 1 or above by
    ''' UpdateVisibleCells.
    ''' </summary>
    Public VisibleCellMin As Point
    Public VisibleCellMax As Point
#End Region

    Public WithEvents DwgGeo As DrawingGeometry = Nothing

    Public Delegate Sub ErrorMessageEventHandler(ByVal message As String)
    Public Delegate Sub UpdateUndoRedoControlsEventHandler(ByVal UndoNum As Integer, ByVal RedoNum As Integer)
    Public Delegate Sub UpdateZoomControlsSensitivityEventHandler()
    Public Delegate Sub SelectSpaceEventHandler(ByVal SpaceType As Space.SpaceTypeEnum)
    Public Event ErrorMessage As ErrorMessageEventHandler
    Public Event UpdateZoomControlsSensitivity As UpdateZoomControlsSensitivityEventHandler
    Public Event UpdateUndoRedoControls As UpdateUndoRedoControlsEventHandler
    Public Event SelectSpace As SelectSpaceEventHandler

#Region "Initialization"
    ''' <summary>
    ''' DwgGeo must be set before this runs. Assigning the stored zoom back to CurrZoomScale
    ''' runs the setter, which derives pixel scale, canvas size and cell positions before
    ''' UpdateNumGridCells reads Width and NumPixelsPerFoot. With reset False, the grid's
    ''' existing space numbers are kept.
    ''' </summary>
    Public Sub Initialize(Optional ByVal reset As Boolean = True)
        InitializeComponent()

        'Zoom
        CurrZoomScale = DwgGeo.ZoomScale

        'Need to set showspaceoutline flag to true before auto drawing. This is necessary for proper spaces to be selected for this value.
        ShowBelowOutline = True
        ShowAboveOutline = True

        UpdateNumGridCells()
        UpdateCellPos()

        If reset Then DwgGeo.ResetGridSpaceNums()

        m_font = New Font(Control.DefaultFont.FontFamily.Name, 8.25F)

        'Keep from flickering when resizing. Windows buffers nothing for this style alone; Mono would, and its buffer would
        'then cover what DrawSpaces draws straight to the window, so it is left off there.
        Me.SetStyle(ControlStyles.DoubleBuffer, Not CommonMethods.RunningOnUnix)
    End Sub
    Public Sub DRAW_SetShowBelowOutline(ByVal NewVal As Boolean)
        ShowBelowOutline = NewVal
    End Sub
    Public Sub DRAW_SetShowAboveOutline(ByVal NewVal As Boolean)
        ShowAboveOutline = NewVal
    End Sub
    Public Function DRAW_GetShowBelowOutline() As Boolean
        Return ShowBelowOutline
    End Function
    Public Function DRAW_GetShowAboveOutline() As Boolean
        Return ShowAboveOutline
    End Function
    ''' <summary>
    ''' Abandons the drag. Redrawing from the stored grid also copies it into
    ''' GridSpaceNumDisplayed and GridSpaceNumNew, discarding the painted rectangle; no undo
    ''' entry is made.
    ''' </summary>
    Public Sub DRAW_EscapePressed()
        If DrawingMouseDown Then
            DrawingMouseDown = False
            DrawSpaces(DwgGeo.GridSpaceNumStored)
            BEopt_MainForm.UpdateFinishedFloorArea(DwgGeo.GetFinishedFloorArea(False))
            DwgGeo.DrawingCopyArray(DwgGeo.GridSpaceNumStored, DwgGeo.GridSpaceNumNew, -1)
        End If
    End Sub
#End Region

#Region "Mouse events"
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs) ';MouseDown
        Try

            UIEventLogger.LogUIEvent(e.ToBEoptString)

            ' Don't allow edits if we have output
            Dim g As GeometryControl = CType(Parent.Parent, GeometryControl)
            ' Once the case has output, presses are ignored, so no drag can begin.
            If g.parentCase.HasOutput Then Return


            ' These represent VB canvas coords
            Dim mouseX, mouseY As Integer

            MyBase.OnMouseDown(e)
            ' Set mouse coords
            mouseX = e.Location.X
            mouseY = e.Location.Y

            If e.Button = System.Windows.Forms.MouseButtons.Middle Then 'Pan
                Cursor = Cursors.NoMove2D
                'Store Mouse coordinates 
                Pan.X = CShort(mouseX)
                Pan.Y = CShort(mouseY)
            ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then 'Escape key
                ' A right press cancels a drag. Setting CurrCell to -1 makes the next MouseUp
                ' fail its bounds test, so nothing is saved.
                If DrawingMouseDown Then
                    DRAW_EscapePressed()
                End If
                'Reset these
                CurrCell.X = -1
                CurrCell.Y = -1
            Else
                OrigCell.X = GetXgridCellNumFromPosVB(mouseX)
                OrigCell.Y = GetYgridCellNumFromPosVB(mouseY)
                ' Saved so mouse-up can put back a lone painted cell and the double-click can
                ' restore this cell.
                PrevSpaceNumForOrigCell = DwgGeo.GridSpaceNumStored(DwgGeo.ActiveLevelNum, OrigCell.X, OrigCell.Y)
                CurrCell.X = OrigCell.X
                CurrCell.Y = OrigCell.Y
                DrawingMouseDown = True
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) ';MouseUp
        Try

            UIEventLogger.LogUIEvent(e.ToBEoptString)

            ' Don't allow edits if we have output
            Dim g As GeometryControl = CType(Parent.Parent, GeometryControl)
            If g.parentCase.HasOutput Then Return


            MyBase.OnMouseUp(e)
            If e.Button = System.Windows.Forms.MouseButtons.Middle Then 'Pan
                Cursor = Cursors.Default
            ElseIf e.Button = System.Windows.Forms.MouseButtons.Left AndAlso DwgGeo.ActiveLevelNum = 6 Then
                Cursor = Cursors.Default
            Else
                Dim ActiveLevelNum As Short = DwgGeo.ActiveLevelNum
                Dim CurrSpaceNumRight As UShort
                ' The bounds include NumGridCells itself, and the -1 left by a right press
                ' fails them.
                If CurrCell.X >= 0 AndAlso CurrCell.Y >= 0 AndAlso CurrCell.X <= DwgGeo.NumGridCells.X AndAlso CurrCell.Y <= DwgGeo.NumGridCells.Y Then
                    If DrawingMouseDown Then
                        DrawingMouseDown = False
                        ' A 1x1 press gets no same-space neighbour from its own rectangle. A
                        ' painted cell whose four neighbours in the displayed grid all differ
                        ' is put back to the value it held at MouseDown, so a click never
                        ' leaves a lone cell. Any larger rectangle gives CurrCell a matching
                        ' neighbour and reaches the save branch. A 1x1 change beside the same
                        ' space passes this test but gets no undo entry below.
                        CurrSpaceNumRight = DwgGeo.GridSpaceNumDisplayed(CurrCell.X, CurrCell.Y)
                        'if the mouse is moved back to the empty space prior to mouse up, do not save this.
                        If Not (DwgGeo.GridSpaceNumDisplayed(CurrCell.X - 1, CurrCell.Y) = CurrSpaceNumRight) And _
                             Not (DwgGeo.GridSpaceNumDisplayed(CurrCell.X, CurrCell.Y - 1) = CurrSpaceNumRight) And _
                             Not (DwgGeo.GridSpaceNumDisplayed(CurrCell.X + 1, CurrCell.Y) = CurrSpaceNumRight) And _
                             Not (DwgGeo.GridSpaceNumDisplayed(CurrCell.X, CurrCell.Y + 1) = CurrSpaceNumRight) Then
                            'revert to old SpaceNum
                            DwgGeo.GridSpaceNumNew(CurrCell.X, CurrCell.Y) = PrevSpaceNumForOrigCell
                            DrawSpaces(DwgGeo.GridSpaceNumNew)
                        Else
                            'save the current GridSpaceNums to the Undo list
                            Dim UndoRedoCells As IList(Of UndoRedoCell) = New List(Of UndoRedoCell)
                            ' The undo entry holds each cell's GridSpaceNumStored value.
                            ' Dragging never changes that grid, because MouseMove only writes
                            ' GridSpaceNumNew. Only changes covering more than one cell are
                            ' saved to undo.
                            For X As Integer = Math.Min(OrigCell.X, CurrCell.X) To Math.Max(OrigCell.X, CurrCell.X)
                                For y As Integer = Math.Min(OrigCell.Y, CurrCell.Y) To Math.Max(OrigCell.Y, CurrCell.Y)
                                    UndoRedoCells.Add(New UndoRedoCell(New Point(X, y), ActiveLevelNum, DwgGeo.GridSpaceNumStored(ActiveLevelNum, X, y)))
                                Next
                            Next
                            'Save this to the undo stack
                            If UndoRedoCells.Count > 1 Then
                                DwgGeo.SaveUndoState(UndoRedoCells)
                            End If
                            Draw()
                            DwgGeo.IsDirty = True
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes everything derived from the grid after an edit. AutoDraw returns -1 unless it
    ''' switched the foundation; any other value indexes spaces for the warning. The dialog
    ''' appears after the grid, area, tree and drawing are updated, and the setting is saved
    ''' only when the user ticks the box.
    ''' </summary>
    Public Sub Draw()
        'Auto draw all walls, exterior floors, interior floors, and attics.
        Dim SpaceNumChanged As Integer = DwgGeo.AutoDraw()

        'Update grid too
        DrawSpaces(DwgGeo.GridSpaceNumStored)
        BEopt_MainForm.UpdateFinishedFloorArea(DwgGeo.GetFinishedFloorArea(False))

        'Update floor sensitivity
        DwgGeo.UpdateFloorSensitivity()

        'Draw 3D using OpenGL renderer.
        DwgGeo.RenderObject_Create(True, True)
        'Make sure at least walls are retained in drawing.
        If DwgGeo.NumSurfaces = 0 Then
            DwgGeo.UpdateSpacesVisibilityAndPositions()
            DwgGeo.AutoDraw_ResetLastSpaceNums()
        End If

        'Update Levels tree with new walls, floors, etc.
        DwgGeo.UpdateLevelDetails()

        ' Update the drawing after rendering
        BEopt_MainForm.UpdateDrawing()

        'Check for foundation swap
        If SpaceNumChanged <> -1 AndAlso MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.ShowPierBeamWarning Then
            Dim DoNotShowAgainMessage As String = "The entire foundation has been changed to " & DwgGeo.spaces(SpaceNumChanged).Name & " because all spaces on a given level are required to be at the same elevation (i.e., not split-level)."
            Dim warningForm As New DoNotShowAgainForm(DoNotShowAgainMessage, "BEopt", False)
            warningForm.ShowDialog()
            If warningForm.DoNotShowAgain Then
                MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.ShowPierBeamWarning = False
                MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.Save()
            End If
        End If

    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs) ';MouseMove
        MyBase.OnMouseMove(e)

        Try
            'Setup
            Dim mouseX, mouseY As Integer

            'Get the cursor point
            mouseX = e.Location.X
            mouseY = e.Location.Y

            'Pan
            If e.Button = System.Windows.Forms.MouseButtons.Middle Then
                CType(Me.Parent, DrawingFrame).PanDrawing(mouseX, mouseY, Pan, True)
                Return
            End If
            'Don't allow any other modifications in Roof level
            If DwgGeo.ActiveLevelNum = 6 Then Return

            'Get current cell based on mouse position
            Dim NewCell As New Point
            Dim ActiveLevelNum As Integer = DwgGeo.ActiveLevelNum
            Dim CurrSpaceNum As UShort
            NewCell.X = GetXgridCellNumFromPosVB(mouseX)
            NewCell.Y = GetYgridCellNumFromPosVB(mouseY)

            ' Without a press in progress, only the hover label is updated. DrawingMouseDown
            ' is only set in OnMouseDown after the HasOutput check, so a case with output
            ' cannot be painted here. Middle-button panning still works.
            If Not DrawingMouseDown Then
                Dim SpaceArea As Single = 0
                Dim SpaceWidth As Single = 0
                Dim SpaceDepth As Single = 0
                'Show space area in tooltip
                ShowSpaceAreaInToolTip(CShort(mouseX), CShort(mouseY), NewCell, CShort(ActiveLevelNum), SpaceArea, SpaceWidth, SpaceDepth)
                Exit Sub
            End If

            'Redraw the grid based on the DispGridSpaceNum. This prevents stray cursor marks from appearing.
            DwgGeo.DwgRenderer.REN_Render()
            LastMouseMoveX = mouseX
            LastMouseMoveY = mouseY

            'Determine area to fill
            Dim OrigCell1 As Point
            Dim OrigCell2 As Point
            ' The old rectangle, OrigCell to CurrCell, is restored from the stored grid before
            ' the new one, OrigCell to NewCell, is filled. Shrinking a drag therefore
            ' un-paints the cells it left. For example, dragging from (5,5) to (9,9) and back
            ' to (7,7) restores rows and columns 8 and 9.
            OrigCell1.X = CShort(Math.Min(OrigCell.X, CurrCell.X))
            OrigCell2.X = CShort(Math.Max(OrigCell.X, CurrCell.X))
            OrigCell1.Y = CShort(Math.Min(OrigCell.Y, CurrCell.Y))
            OrigCell2.Y = CShort(Math.Max(OrigCell.Y, CurrCell.Y))
            For X As Integer = OrigCell1.X To OrigCell2.X
                For y As Integer = OrigCell1.Y To OrigCell2.Y
                    DwgGeo.GridSpaceNumNew(X, y) = DwgGeo.GridSpaceNumStored(ActiveLevelNum, X, y)
                Next
            Next

            'Create new selection
            OrigCell1.X = CShort(Math.Min(OrigCell.X, NewCell.X))
            OrigCell2.X = CShort(Math.Max(OrigCell.X, NewCell.X))
            OrigCell1.Y = CShort(Math.Min(OrigCell.Y, NewCell.Y))
            OrigCell2.Y = CShort(Math.Max(OrigCell.Y, NewCell.Y))
            CurrSpaceNum = DwgGeo.ActiveSpaceNum
            For X As Integer = OrigCell1.X To OrigCell2.X
                For y As Integer = OrigCell1.Y To OrigCell2.Y
                    DwgGeo.GridSpaceNumNew(X, y) = CurrSpaceNum 'ZZ Need alternative here to have selection area fill be any selected space.
                Next
            Next
            'Get dimensions of current selection
            Dim SpaceDimsText As String = DwgGeo.SpaceDims(OrigCell2, OrigCell1)

            'This code allows scrolling from the edge of the window 
            Dim PanAmount As New Point

            ' Auto-scroll sends PanDrawing +15 on an axis when the cursor is before the first
            ' visible cell and -15 when it is past the last. Pan is zeroed first as the
            ' reference for that call.
            Pan.X = 0
            Pan.Y = 0
            If NewCell.X < VisibleCellMin.X Then
                PanAmount.X = 15
            ElseIf NewCell.X > VisibleCellMax.X Then
                PanAmount.X = -15
            End If
            If NewCell.Y < VisibleCellMin.Y Then
                PanAmount.Y = 15
            ElseIf NewCell.Y > VisibleCellMax.Y Then
                PanAmount.Y = -15
            End If
            ' Exactly one DrawSpaces runs per move: here when not panning, otherwise after
            ' PanDrawing below. CurrCell is updated in between either way.
            If PanAmount.X = 0 AndAlso PanAmount.Y = 0 Then
                'Draw the grid if pan is not being updated automatically
                DrawSpaces(DwgGeo.GridSpaceNumNew, SpaceDimsText, mouseX, mouseY)
            End If

            CurrCell.X = NewCell.X
            CurrCell.Y = NewCell.Y

            If Not PanAmount.X = 0 OrElse Not PanAmount.Y = 0 Then
                CType(Me.Parent, DrawingFrame).PanDrawing(PanAmount.X, PanAmount.Y, Pan, False)
                DrawSpaces(DwgGeo.GridSpaceNumNew, SpaceDimsText, mouseX, mouseY)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub


    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs) ';MouseDblClick
        Try

            UIEventLogger.LogUIEvent(e.ToBEoptString)

            Dim g As GeometryControl = CType(Parent.Parent, GeometryControl)
            If g.parentCase.HasOutput Then Return

            MyBase.OnMouseDoubleClick(e)
            Dim OrigLevelNum, RightSpaceNum As UShort
            Dim UpperLevel As UShort
            Dim ActiveLevelNumBig As Short
            Dim ActiveSpaceNum As UShort
            Dim GridSurf(,,) As Boolean
            Dim FoundArray As IList(Of Cell) = New List(Of Cell)
            Dim ListCurrGridSpaceNum As IList(Of UndoRedoCell)
            Dim CurrCell As Cell

            ' OrigCell holds 0 only before the first press, because the cell lookups never
            ' return 0. A double-click before any press is ignored.
            If OrigCell.X = 0 OrElse OrigCell.Y = 0 Then Exit Sub

            'Begin
            ActiveLevelNumBig = DwgGeo.ActiveLevelNum
            ActiveSpaceNum = DwgGeo.ActiveSpaceNum
            ' Don't allow roof surfaces to be changed
            If ActiveLevelNumBig = 6 Then Exit Sub


            ' MouseDown runs just before MouseDoubleClick and captured this cell's stored
            ' value, which is written back here. If the cells to the left, right, above and
            ' below then all hold the same space, the centre cell is given that space as well.
            DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X, OrigCell.Y) = PrevSpaceNumForOrigCell
            'Get rid of the center dot if center cell is surrounded on all 4 sides by identical cells
            If DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X - 1, OrigCell.Y) = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X + 1, OrigCell.Y) And
                  DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X - 1, OrigCell.Y) = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X, OrigCell.Y - 1) And
                  DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X - 1, OrigCell.Y) = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X, OrigCell.Y + 1) Then
                'Now turn the center cell to the same type as the surrounding cells
                DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X, OrigCell.Y) = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, OrigCell.X - 1, OrigCell.Y)
            End If

            OrigLevelNum = PrevSpaceNumForOrigCell
            ' These are the levels at index +1 and -1 of the active one. The exit below skips
            ' the fill when this cell has SpaceType 0 and each shown neighbour-level outline
            ' there has SpaceType 0 or ignores its border.
            RightSpaceNum = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig + 1, OrigCell.X, OrigCell.Y)
            UpperLevel = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig - 1, OrigCell.X, OrigCell.Y)
            'Don't save if original space is interior and space above is an interior and space below is above. This will be a single exterior space, not 2 separate interior and exterior ones.
            If DwgGeo.spaces(OrigLevelNum).SpaceType = 0 And _
                    ((Not ShowBelowOutline) OrElse (ShowBelowOutline AndAlso (DwgGeo.spaces(UpperLevel).SpaceType = 0 OrElse DwgGeo.spaces(UpperLevel).IgnoreDrawingBorderOnAboveLevel))) And _
                    ((Not ShowAboveOutline) OrElse (ShowAboveOutline AndAlso (DwgGeo.spaces(RightSpaceNum).SpaceType = 0 OrElse DwgGeo.spaces(RightSpaceNum).IgnoreDrawingBorderOnBelowLevel))) Then Exit Sub

            'Redim if necessary
            ReDim GridSurf(6, DwgGeo.NumGridCells.X, DwgGeo.NumGridCells.Y) 'change if number of surfaces change. 
            FoundArray.Clear()

            'Reset border for the highlighted space
            DwgGeo.RenderObject_FloorGetGridCells(GridSurf, OrigLevelNum, UpperLevel, RightSpaceNum, ActiveLevelNumBig, OrigCell.X, OrigCell.Y, FoundArray, True, ShowBelowOutline, ShowAboveOutline, False, False, 0, False)

            ' Each found cell is recorded with its stored value before it takes the active
            ' space in GridSpaceNumNew, so the undo entry holds the values from before the
            ' fill. Nothing is saved when no cell is found.
            If FoundArray.Count > 0 Then
                ListCurrGridSpaceNum = New List(Of UndoRedoCell)
                For Each CurrCell In FoundArray
                    ListCurrGridSpaceNum.Add(New UndoRedoCell(New Point(CurrCell.X, CurrCell.y), ActiveLevelNumBig, DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, CurrCell.X, CurrCell.y)))
                    DwgGeo.GridSpaceNumNew(CurrCell.X, CurrCell.y) = ActiveSpaceNum
                Next
                'save the current GridSpaceNums to the Undo list
                DwgGeo.SaveUndoState(ListCurrGridSpaceNum)
                DrawSpaces(DwgGeo.GridSpaceNumNew)
                DwgGeo.IsDirty = True
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
#End Region

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        'To prevent flicker during draw like when resizing
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs) ';Paint 
        ' Call the OnPaint method of the base class.  
        MyBase.OnPaint(e)

        Try
            If Not DesignMode AndAlso DwgGeo IsNot Nothing Then 'This is important for proper redraw when resizing
                'Redraw the grid and spaces
                'Need to pass Nothing here so that formGraphics = Nothing instead of 0
                Dim tmpNull As Graphics = Nothing
                DrawGrid(tmpNull)
                DrawSpaces(DwgGeo.GridSpaceNumNew)
                'Redefined references were having issues with accessing DwgRenderer
                If DwgGeo IsNot Nothing AndAlso DwgGeo.DwgRenderer IsNot Nothing Then DwgGeo.DwgRenderer.REN_Render()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub Redraw()
        'Redraw all spaces (search all floor levels) . Also used when changing active level.
        If ParentWidth = 0 Then Exit Sub 'The parent coordinates need to be properly set, otherwise, an error occurs when trying to access other floor levels in the drawing.
        DrawSpaces(DwgGeo.GridSpaceNumStored)
        DwgGeo.DwgRenderer.REN_Render()
    End Sub

    ''' <summary>
    ''' With no Graphics, the lines go to the shared DisplayBuffer, which is created at
    ''' ClientRectangle if needed. Nothing reaches the screen until a DrawSpaces renders the
    ''' buffer.
    ''' </summary>
    Public Sub DrawGrid(Optional ByRef formGraphics As Graphics = Nothing)
        If IsNothing(formGraphics) Then
            If Not DisplayBuffer.HasBeenCreated(ClientRectangle) Then
                DisplayBuffer.CreateGraphics(ClientRectangle)
            End If
            ' Draw the horizontal grid lines to the buffer
            DrawHorizontalGridLines(DisplayBuffer.BufferGraphics)
            ' Draw the vertical grid lines to the buffer
            DrawVerticalGridLines(DisplayBuffer.BufferGraphics)
        Else
            DrawHorizontalGridLines(formGraphics)
            DrawVerticalGridLines(formGraphics)
        End If
    End Sub

    Private Sub DrawHorizontalGridLines(ByRef formGraphics As Graphics)
        'Draw horizontal grid lines.
        For y As Integer = 0 To Me.Height Step 10 'Need to convert all to screen pixels.
            If y >= CInt(DwgGeo.CellPos.TopGS(VisibleCellMin.Y) + DwgGeo.CellPos.TopOffset(VisibleCellMin.Y)) AndAlso y <= CInt(DwgGeo.CellPos.TopGS(VisibleCellMax.Y) + DwgGeo.CellPos.TopOffset(VisibleCellMax.Y)) Then
                'Bold every 10 cells
                Dim dashWidth As Single
                Dim myColor As Color
                ' At 10 px per foot, lines fall every 10 px and the black one every 50 px, so
                ' every fifth line is black. Both branches use width 1, so only the colour
                ' differs.
                If y Mod (5 * NumPixelsPerFoot) <> 0 Then
                    dashWidth = 1.0F
                    myColor = Color.LightGray
                Else
                    dashWidth = 1.0F
                    myColor = Color.Black
                End If
                _pen.Color = myColor
                _pen.Width = dashWidth
                ' The horizontal extents run from the left edge of the first visible column to
                ' the left edge of the column after the last visible one.
                Dim x1 As Integer = CInt(DwgGeo.CellPos.LeftGS(VisibleCellMin.X) + DwgGeo.CellPos.LeftOffset(VisibleCellMin.X))
                Dim x2 As Integer = CInt(DwgGeo.CellPos.LeftGS(VisibleCellMax.X + 1) + DwgGeo.CellPos.LeftOffset(VisibleCellMax.X + 1))
                formGraphics.DrawLine(_pen, x1, y, x2, y)
            End If
        Next
    End Sub
    Public Sub DrawSpaceDimensions(ByVal size As String, ByVal X As Integer, ByVal Y As Integer, ByRef formGraphics As Graphics)
        ' Single-cell labels, "(1 x 1)", are not drawn; lastToolTipText is updated in every
        ' case.
        If Len(size) > 0 AndAlso Not size.Contains("(1 x 1)") Then
            Dim rectX As Single = X + 15
            Dim rectY As Single = Y + 15
            Dim labelSize As SizeF = formGraphics.MeasureString(size, m_font)
            Dim minOffFromEdge As Integer = 15
            Dim otherOffFromEdge As Integer = 35
            ' The label is kept inside the parent's viewport. Left and Top go negative as the
            ' canvas scrolls, so positions are tested in parent coordinates. For example, Left
            ' -500 and X 100 give 115, which is -385 in the parent, so the label moves to 515,
            ' 15 px inside the left edge. The right and bottom margins are 35 px.
            If rectX + Me.Left < minOffFromEdge Then
                rectX = -Me.Left + minOffFromEdge
            End If
            If rectY + Me.Top < minOffFromEdge Then
                rectY = -Me.Top + minOffFromEdge
            End If
            If rectX + labelSize.Width + Me.Left + otherOffFromEdge > Me.Parent.Width Then
                rectX = Me.Parent.Width - labelSize.Width - Me.Left - otherOffFromEdge
            End If
            If rectY + labelSize.Height + Me.Top + otherOffFromEdge > Me.Parent.Height Then
                rectY = Me.Parent.Height - labelSize.Height - Me.Top - otherOffFromEdge
            End If
            formGraphics.FillRectangle(Brushes.White, rectX, rectY, labelSize.Width, labelSize.Height)
            formGraphics.DrawString(size, m_font, Brushes.Black, rectX, rectY)
        End If
        lastToolTipText = size
    End Sub
    Private Sub DrawVerticalGridLines(ByRef formGraphics As Graphics)
        'Draw vertical grid lines.
        For X As Integer = 0 To Me.Width Step 10 'Retrieved horizontal step size from screen ruler. Need to convert all to screen pixels.
            If X >= CInt(DwgGeo.CellPos.LeftGS(VisibleCellMin.X) + DwgGeo.CellPos.LeftOffset(VisibleCellMin.X)) AndAlso X <= CInt(DwgGeo.CellPos.LeftGS(VisibleCellMax.X) + DwgGeo.CellPos.LeftOffset(VisibleCellMax.X)) Then
                'Bold every 10 cells
                Dim dashWidth As Single
                Dim myColor As Color
                If X Mod (5 * NumPixelsPerFoot) <> 0 Then
                    dashWidth = 1.0F
                    myColor = Color.LightGray
                Else
                    dashWidth = 1.0F
                    myColor = Color.Black
                End If
                _pen.Color = myColor
                _pen.Width = dashWidth
                Dim y1 As Integer = CInt(DwgGeo.CellPos.LeftGS(VisibleCellMin.Y) + DwgGeo.CellPos.LeftOffset(VisibleCellMin.Y))
                Dim y2 As Integer = CInt(DwgGeo.CellPos.LeftGS(VisibleCellMax.Y + 1) + DwgGeo.CellPos.LeftOffset(VisibleCellMax.Y + 1))
                formGraphics.DrawLine(_pen, X, y1, X, y2)
            End If
        Next
    End Sub
#Region "Draw spaces"
    Public Sub DrawSpaces(ByRef GridSpaceNum As UShort(,,), Optional ByVal spaceDimsText As String = "", Optional ByVal SpaceDimsX As Integer = -1, Optional ByVal SpaceDimsY As Integer = -1)  'Draws the spaces of the active level.
        Dim GridSpaceNumNow(,) As UShort

        ' Takes the upper bounds of the level array's second and third dimensions as the X and
        ' Y bounds of a 2D grid. DrawingCopyArray fills that grid before the 2D overload draws
        ' it.
        ReDim GridSpaceNumNow(UBound(GridSpaceNum, 2), UBound(GridSpaceNum, 3))
        DwgGeo.DrawingCopyArray(GridSpaceNum, GridSpaceNumNow, -1)
        DrawSpaces(GridSpaceNumNow, spaceDimsText, SpaceDimsX, SpaceDimsY)
    End Sub
    Public Sub DrawSpaces(ByRef GridSpaceNum As UShort(,), Optional ByVal spaceDimsText As String = "", Optional ByVal SpaceDimsX As Integer = -1, Optional ByVal SpaceDimsY As Integer = -1)  'Draws the spaces of the active level, with the outlines of the levels above and below.
        If DwgGeo.NumGridCells.X = 0 Then Exit Sub 'This is important as DwgGeo.GridSpaceNumNew and DwgGeo.GridSpaceNumDisplayed are of size 1,1 and an error occurs in the Array.copy calls if DwgGeo.NumGridCells is not dimensioned 
        If DwgGeo.NumGridCells.Y = 0 Then Exit Sub 'This is important as DwgGeo.GridSpaceNumNew and DwgGeo.GridSpaceNumDisplayed are of size 1,1 and an error occurs in the Array.copy calls if DwgGeo.NumGridCells is not dimensioned 
        Dim UpperGridSpaceNum, LowerGridSpaceNum, CurrGridSpaceNum As UShort
        Dim x1, y1, x2, y2 As Single
        Dim upperlevel As Integer
        Dim adjacentdirection As Short
        Dim solidbrushColor As SolidBrush
        Dim rectColored As Rectangle

        upperlevel = DwgGeo.ActiveLevelNum
        Dim GridSurf(,,) As Integer
        ' Holds a value per visible cell and side (0 top, 1 bottom, 2 left, 3 right). A value
        ' of 1 is a border on the active level, drawn solid; 2 is an outline from level index
        ' -1 or +1, drawn dashed; 0 is none. A side that differs on the active level takes
        ' precedence over both outlines.
        ReDim GridSurf(DwgGeo.NumGridCells.X, DwgGeo.NumGridCells.Y, 4)

        For x As Integer = VisibleCellMin.X To VisibleCellMax.X
            For y As Integer = VisibleCellMin.Y To VisibleCellMax.Y
                CurrGridSpaceNum = DwgGeo.GridSpaceNumStored(upperlevel, x, y)
                UpperGridSpaceNum = DwgGeo.GridSpaceNumStored(upperlevel - 1, x, y)
                LowerGridSpaceNum = DwgGeo.GridSpaceNumStored(upperlevel + 1, x, y)

                For adjacentdirection = 0 To 3  'The 4 directions around the current cell.
                    If DwgGeo.AdjacentCellDiffers(upperlevel, CurrGridSpaceNum, x, y, adjacentdirection) Then
                        GridSurf(x, y, adjacentdirection) = 1
                    ElseIf ShowBelowOutline AndAlso DwgGeo.AdjacentCellDiffersAboveBelow(upperlevel - 1, UpperGridSpaceNum, x, y, adjacentdirection, True) Then
                        'include the check on adjacent cells for the floor from level above 
                        GridSurf(x, y, adjacentdirection) = 2
                    ElseIf ShowAboveOutline AndAlso DwgGeo.AdjacentCellDiffersAboveBelow(upperlevel + 1, LowerGridSpaceNum, x, y, adjacentdirection, False) Then
                        'include the check on adjacent cells for the floor from level below 
                        GridSurf(x, y, adjacentdirection) = 2
                    End If
                Next
            Next
        Next
        solidbrushColor = New SolidBrush(Color.Empty)
        'Draw color
        If Not DisplayBuffer.HasBeenCreated(ClientRectangle) Then
            DisplayBuffer.CreateGraphics(ClientRectangle)
        End If
        For x As Integer = VisibleCellMin.X To VisibleCellMax.X
            For y As Integer = VisibleCellMin.Y To VisibleCellMax.Y
                ' Cells are 10 / CurrZoomScale pixels wide and high, less the offsets; at zoom
                ' 2 that is 5 px.
                rectColored = New Rectangle(CInt(DwgGeo.CellPos.LeftGS(x) + DwgGeo.CellPos.LeftOffset(x)), CInt(DwgGeo.CellPos.TopGS(y) + DwgGeo.CellPos.TopOffset(y)), CInt(10 / CurrZoomScale - DwgGeo.CellPos.RightOffset(x)), CInt(10 / CurrZoomScale - DwgGeo.CellPos.BottomOffset(y)))
                CurrGridSpaceNum = GridSpaceNum(x, y)
                solidbrushColor.Color = CType(DwgGeo.spaces(CurrGridSpaceNum).Color, System.Drawing.Color)
                DisplayBuffer.BufferGraphics.FillRectangle(solidbrushColor, rectColored)
            Next
        Next
        solidbrushColor.Dispose()
        'Draw horizontal and vertical grid lines
        DrawGrid(DisplayBuffer.BufferGraphics())

        'Draw colored grid for roof if upperlevel=6 (working in roof).
        If upperlevel = 6 Then DrawSpaces_RoofLevel(DisplayBuffer.BufferGraphics)

        ' Draws the lines between cells
        Dim BlackPen As New Pen(Brushes.Black, 3)
        ' Used for GridSurf value 2; it is black like BlackPen and differs only in its dash.
        Dim RedPen As New Pen(Brushes.Black, 3)
        RedPen.DashStyle = DashStyle.Dash
        RedPen.DashOffset = 2
        ' Different brush based on adjacent cell
        For x As Integer = VisibleCellMin.X To VisibleCellMax.X
            For y As Integer = VisibleCellMin.Y To VisibleCellMax.Y
                If GridSurf(x, y, 0) > 0 Then
                    ' A line on the top of the cell
                    x1 = DwgGeo.CellPos.LeftGS(x)
                    y1 = DwgGeo.CellPos.TopGS(y)
                    x2 = DwgGeo.CellPos.RightGS(x)
                    y2 = DwgGeo.CellPos.TopGS(y)
                    DrawLine(x1, y1, x2, y2, DisplayBuffer.BufferGraphics, CType(IIf(GridSurf(x, y, 0) = 1, BlackPen, RedPen), Pen))
                End If
                If GridSurf(x, y, 1) > 0 Then
                    ' A line on the bottom of the cell
                    x1 = DwgGeo.CellPos.LeftGS(x)
                    y1 = DwgGeo.CellPos.BottomGS(y)
                    x2 = DwgGeo.CellPos.RightGS(x)
                    y2 = DwgGeo.CellPos.BottomGS(y)
                    DrawLine(x1, y1, x2, y2, DisplayBuffer.BufferGraphics, CType(IIf(GridSurf(x, y, 1) = 1, BlackPen, RedPen), Pen))
                End If
                If GridSurf(x, y, 2) > 0 Then
                    ' A line on the left of the cell
                    x1 = DwgGeo.CellPos.LeftGS(x)
                    y1 = DwgGeo.CellPos.TopGS(y)
                    x2 = DwgGeo.CellPos.LeftGS(x)
                    y2 = DwgGeo.CellPos.BottomGS(y)
                    DrawLine(x1, y1, x2, y2, DisplayBuffer.BufferGraphics, CType(IIf(GridSurf(x, y, 2) = 1, BlackPen, RedPen), Pen))
                End If
                If GridSurf(x, y, 3) > 0 Then
                    ' A line on the right of the cell
                    x1 = DwgGeo.CellPos.RightGS(x)
                    y1 = DwgGeo.CellPos.TopGS(y)
                    x2 = DwgGeo.CellPos.RightGS(x)
                    y2 = DwgGeo.CellPos.BottomGS(y)
                    DrawLine(x1, y1, x2, y2, DisplayBuffer.BufferGraphics, CType(IIf(GridSurf(x, y, 3) = 1, BlackPen, RedPen), Pen))
                End If
            Next
        Next
        BlackPen.Dispose()
        RedPen.Dispose()
        'End Lines

        Array.Copy(GridSpaceNum, DwgGeo.GridSpaceNumDisplayed, GridSpaceNum.Length)
        ' Whatever grid was just drawn becomes both GridSpaceNumDisplayed and GridSpaceNumNew,
        ' so after any DrawSpaces the New grid matches the screen. Array.Copy copies flat by
        ' length, so these arrays must share the shape of the drawn grid.
        Array.Copy(DwgGeo.GridSpaceNumDisplayed, DwgGeo.GridSpaceNumNew, DwgGeo.GridSpaceNumDisplayed.Length)

        If SpaceDimsX <> -1 AndAlso SpaceDimsY <> -1 Then
            DrawSpaceDimensions(spaceDimsText, SpaceDimsX, SpaceDimsY, DisplayBuffer.BufferGraphics)
        End If
        ' The buffer is shown and then disposed. The next DrawGrid or DrawSpaces recreates it
        ' through the HasBeenCreated check.
        Using g As Graphics = CreateGraphics()
            DisplayBuffer.Render(g)
        End Using
        DisplayBuffer.Dispose()
    End Sub
    Private Sub DrawLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByRef formGraphics As Graphics, ByRef aPen As Pen)
        formGraphics.DrawLine(aPen, x1, y1, x2, y2)
    End Sub
#End Region

    Public Sub UpdateCellPos()
        If DwgGeo IsNot Nothing Then
            DwgGeo.UpdateCellPos(Me.Width, Me.Height, 10, NumPixelsPerFoot)
        End If
    End Sub

    ''' <summary>
    ''' At 10 px per foot, with scroll 300 and parent width 800, the columns run from CInt(29)
    ''' to CInt(111), one cell of margin on each side; the vertical maximum has no +1. Both
    ''' ranges are then kept at 1 or above, and a maximum past NumGridCells becomes NumGridCells
    ''' - 1.
    ''' </summary>
    Public Sub UpdateVisibleCells()
        'Set horizontal dims
        VisibleCellMin.X = CInt(HorzScrollVal / NumPixelsPerFoot - 1)
        VisibleCellMax.X = CInt((HorzScrollVal + ParentWidth) / NumPixelsPerFoot + 1)
        'make sure not to access the invalid points
        If VisibleCellMin.X < 1 Then VisibleCellMin.X = 1
        If VisibleCellMax.X > DwgGeo.NumGridCells.X Then VisibleCellMax.X = DwgGeo.NumGridCells.X - 1
        If VisibleCellMax.X < 1 Then VisibleCellMax.X = 1
        If VisibleCellMin.X > DwgGeo.NumGridCells.X Then VisibleCellMin.X = DwgGeo.NumGridCells.X - 1

        'Set vertical dims
        VisibleCellMin.Y = CInt(VertScrollVal / NumPixelsPerFoot - 1)
        VisibleCellMax.Y = CInt((VertScrollVal + ParentHeight) / NumPixelsPerFoot)
        'make sure not to access the invalid points
        If VisibleCellMin.Y < 1 Then VisibleCellMin.Y = 1
        If VisibleCellMax.Y > DwgGeo.NumGridCells.Y Then VisibleCellMax.Y = DwgGeo.NumGridCells.Y - 1
        If VisibleCellMax.Y < 1 Then VisibleCellMax.Y = 1
        If VisibleCellMin.Y > DwgGeo.NumGridCells.Y Then VisibleCellMin.Y = DwgGeo.NumGridCells.Y - 1
    End Sub

    Public Sub OnParentResized(ByVal HorzScrollVal As Integer, ByVal VertScrollVal As Integer, ByVal ParentWidth As Integer, ByVal ParentHeight As Integer)
        'Keeps track of the parent's horiz and vert scroll values
        Me.HorzScrollVal = HorzScrollVal
        Me.VertScrollVal = VertScrollVal
        Me.ParentWidth = ParentWidth
        Me.ParentHeight = ParentHeight

        'This code finds the cells that are currently visible.
        UpdateVisibleCells()

        'Resize the display buffer.  This takes a long time
        DisplayBuffer.Dispose()
        DisplayBuffer.CreateGraphics(ClientRectangle)
    End Sub

#Region "Zoom"
    ''' <summary>
    ''' The setter must run in this order. SetScale derives NumPixelsPerFoot from the new zoom,
    ''' SetCanvasSize needs that value, and UpdateCellPos needs both the new size and the new
    ''' scale. UpdateNumGridCells is not called here; Initialize calls it after assigning the
    ''' zoom.
    ''' </summary>
    Public Property CurrZoomScale() As Integer
        Set(ByVal Value As Integer)
            DwgGeo.ZoomScale = Value
            SetScale()
            SetCanvasSize()

            'Adjust cell boundaries array
            UpdateCellPos()

            RaiseEvent UpdateZoomControlsSensitivity()
        End Set
        Get
            Return DwgGeo.ZoomScale
        End Get
    End Property
    Public Sub SetScale()
        ' This is floating division followed by CShort rounding to nearest even. Zoom 1 gives
        ' 10 px per foot, 2 gives 5, 3 gives 3 (from 3.33) and 4 gives 2 (2.5 rounds to even).
        ' A zoom of 0 makes the quotient infinite, and CShort throws.
        NumPixelsPerFoot = CShort(10 / CurrZoomScale)
    End Sub
    Public Sub SetCanvasSize()
        ' Width is 200 cells of NumPixelsPerFoot pixels, and UpdateNumGridCells divides it
        ' back by the same value. The grid therefore stays 200 by 200 cells at every zoom. For
        ' example, 5 px per foot gives a 1000 px square, and 1000 \ 5 = 200.
        Me.Width = CType(200 * NumPixelsPerFoot, Short)
        Me.Height = Me.Width
    End Sub
#End Region

#Region "CellsFunctions"
    Public Sub UpdateNumGridCells()
        Dim newVal As New Point
        If DwgGeo IsNot Nothing Then
            newVal.X = Me.Width \ NumPixelsPerFoot
            newVal.Y = Me.Height \ NumPixelsPerFoot

            DwgGeo.NumGridCells = newVal
        End If
    End Sub
    ''' <summary>
    ''' Returns the first cell whose right edge lies beyond the x position. Cell 0 is never
    ''' returned: a hit in cell 0 maps to 1, and a position past every right edge maps to
    ''' NumGridCells.X - 1. Callers can then read the x - 1 neighbour without going below 0, and
    ''' x + 1 stays at most NumGridCells.X.
    ''' </summary>
    Public Function GetXgridCellNumFromPosVB(ByRef XposVB As Integer) As Integer 'both in VB coords
        Dim ActualGridCell As Integer = 0
        Dim CellNum As Integer
        Dim CorrectLevelFound As Boolean

        For CellNum = LBound(DwgGeo.CellPos.LeftGS) To UBound(DwgGeo.CellPos.LeftGS) - 1
            If DwgGeo.CellPos.RightGS(CellNum) > XposVB Then
                ActualGridCell = CellNum
                CorrectLevelFound = True
                Exit For
            End If
        Next

        'If level was not found then select either the first level or the last level depending on the cursor position
        If ActualGridCell = 0 Then
            If CorrectLevelFound Then
                ActualGridCell = 1
            Else
                ActualGridCell = DwgGeo.NumGridCells.X - 1
            End If
        End If

        Return ActualGridCell
    End Function

    ''' <summary>
    ''' Follows the same rule as the X lookup, tested against bottom edges, so results fall
    ''' between 1 and NumGridCells.Y - 1.
    ''' </summary>
    Public Function GetYgridCellNumFromPosVB(ByRef YposVB As Integer) As Integer 'both in VB coords
        Dim ActualGridCell As Integer = 0
        Dim CellNum As Integer
        Dim CorrectLevelFound As Boolean

        For CellNum = LBound(DwgGeo.CellPos.TopGS) To UBound(DwgGeo.CellPos.TopGS) - 1
            If DwgGeo.CellPos.BottomGS(CellNum) > YposVB Then
                ActualGridCell = CellNum
                CorrectLevelFound = True
                Exit For
            End If
        Next

        'If level was not found then select either the first level or the last level depending on the cursor position
        If ActualGridCell = 0 Then
            If CorrectLevelFound Then
                ActualGridCell = 1
            Else
                ActualGridCell = DwgGeo.NumGridCells.Y - 1
            End If
        End If

        Return ActualGridCell
    End Function
    Public Sub ShowSpaceAreaInToolTip(ByVal X As Integer, ByVal Y As Integer, ByVal NewCell As Point, ByVal LevelNum As Integer, ByVal SpaceArea As Single, ByVal SpaceWidth As Single, ByVal SpaceDepth As Single)
        Dim ShowText As Boolean = False
        Dim ToolTipText As String

        ' The label is redrawn only after the cursor moves more than 1 px on either axis. A
        ' width or depth of -1 after GetSpaceAreaAroundCell leaves the dimensions out.
        If Math.Abs(LastMouseMoveX - X) > 1 OrElse Math.Abs(LastMouseMoveY - Y) > 1 Then
            If DwgGeo.spaces(DwgGeo.GridSpaceNumStored(LevelNum, NewCell.X, NewCell.Y)).SpaceType <> 0 Then
                ToolTipText = Replace(DwgGeo.spaces(DwgGeo.GridSpaceNumStored(LevelNum, NewCell.X, NewCell.Y)).Name, vbCrLf, " ")
                DwgGeo.GetSpaceAreaAroundCell(LevelNum, NewCell.X, NewCell.Y, SpaceArea, SpaceWidth, SpaceDepth)
                ToolTipText += ": " & SpaceArea & " sqft"
                If SpaceWidth <> -1 AndAlso SpaceDepth <> -1 Then
                    ToolTipText += "   (" & SpaceWidth & " x " & SpaceDepth & ")"
                End If
                DrawSpaces(DwgGeo.GridSpaceNumStored, ToolTipText, X, Y)
                ShowText = True
            End If
            If Not ShowText Then
                ' Passing "" at 0,0 still runs DrawSpaceDimensions, which draws nothing but
                ' clears lastToolTipText. Later moves over SpaceType 0 cells then stop
                ' redrawing the grid.
                If Len(lastToolTipText) > 0 Then
                    'remove the tooltip on the screen
                    DrawSpaces(DwgGeo.GridSpaceNumStored, "", 0, 0)
                End If
            End If
        End If
        LastMouseMoveX = X
        LastMouseMoveY = Y
    End Sub

#End Region

    ''' <summary>
    ''' Converts, in one step, every cell from 0 to NumGridCells inclusive on both axes that
    ''' meets one of two tests. Either its own space has a non-zero SpaceType, or its level
    ''' index -1 or +1 space does, with that outline shown and not ignored. Cells are written to
    ''' GridSpaceNumNew, and their stored values are kept for one undo entry. UpdateDrawing runs
    ''' even when nothing changed.
    ''' </summary>
    Public Sub DRAW_ActiveSpaceDblClick()
        'Select adjacent spaces and convert them to the currently selected space type. This is useful when several neighboring floors need to be changed simultaneously.
        Dim i, j As Integer
        Dim ActiveLevelNumBig As Short
        Dim TypeChanged As Boolean
        Dim LevelNumAbove, LevelNumBelow As UShort
        Dim spacenumber As UShort
        spacenumber = DwgGeo.ActiveSpaceNum
        ActiveLevelNumBig = DwgGeo.ActiveLevelNum

        Dim ListCurrGridSpaceNum As IList(Of UndoRedoCell) = New List(Of UndoRedoCell)
        For i = 0 To DwgGeo.NumGridCells.X
            For j = 0 To DwgGeo.NumGridCells.Y
                'Get new types
                LevelNumAbove = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig - 1, i, j)
                LevelNumBelow = DwgGeo.GridSpaceNumStored(ActiveLevelNumBig + 1, i, j)
                If DwgGeo.spaces(DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, i, j)).SpaceType <> 0 OrElse (ShowBelowOutline AndAlso DwgGeo.spaces(LevelNumAbove).SpaceType <> 0 AndAlso Not DwgGeo.spaces(LevelNumAbove).IgnoreDrawingBorderOnAboveLevel) OrElse (ShowAboveOutline AndAlso DwgGeo.spaces(LevelNumBelow).SpaceType <> 0 AndAlso Not DwgGeo.spaces(LevelNumBelow).IgnoreDrawingBorderOnBelowLevel) Then
                    ListCurrGridSpaceNum.Add(New UndoRedoCell(New Point(i, j), ActiveLevelNumBig, DwgGeo.GridSpaceNumStored(ActiveLevelNumBig, i, j)))
                    DwgGeo.GridSpaceNumNew(i, j) = spacenumber
                    TypeChanged = True
                End If
            Next
        Next
        If TypeChanged Then
            'save the current GridSpaceNums to the Undo list
            DwgGeo.SaveUndoState(ListCurrGridSpaceNum)

            ' This DrawSpaces copies the new grid into the displayed grid before AutoDraw
            ' runs.
            DrawSpaces(DwgGeo.GridSpaceNumNew)
            'Auto draw walls.
            DwgGeo.AutoDraw()

            'Get new floor area
            BEopt_MainForm.UpdateFinishedFloorArea(DwgGeo.GetFinishedFloorArea(False))

            'Update floor sensitivity
            DwgGeo.UpdateFloorSensitivity()

            'Draw space
            DrawSpaces(DwgGeo.GridSpaceNumNew)

            'Draw 3D using OpenGL renderer.
            DwgGeo.RenderObject_Create(True, True)
            'Make sure at least walls are retained in drawing.
            If DwgGeo.NumSurfaces = 0 Then
                DwgGeo.AutoDraw_ResetLastSpaceNums()
                DwgGeo.UpdateSpacesVisibilityAndPositions()
            End If

            DwgGeo.UpdateLevelDetails()
            DwgGeo.IsDirty = True
        End If
        BEopt_MainForm.UpdateDrawing()
    End Sub
    ''' <summary>
    ''' Draws roof plane edges over the grid: RoofCeiling surfaces, plus shaded floors whose
    ''' space below is not RoofAttic.
    ''' </summary>
    Public Sub DrawSpaces_RoofLevel(ByRef formGraphics As Graphics)
        'For drawing lines in the roof, lines need to be drawn in addition to checking for roof attics shown in 3D.
        Dim i, j, k As Integer
        Dim SX, SX2, SY, SY2 As Single
        Dim tmpRoofAtticFloors As New SurfaceArrayList
        Dim AdjSurfs() As Short
        Dim found As Boolean
        Dim roofPen As Pen

        ' The list keeps one spare slot. Each match fills the last slot and grows the list by
        ' one, and the final resize drops the spare, leaving 0 entries when nothing matched.
        tmpRoofAtticFloors.Resize(1, False)

        'Do not draw roof attics until drawing is updated to show them
        For i = 0 To DwgGeo.NumSurfaces - 1
            With DwgGeo.Surfaces(i)
                If .SurfaceType = Surface.SurfaceTypeEnum.Ceiling Or (.SurfaceType = Surface.SurfaceTypeEnum.FloorSim And .IsShade And DwgGeo.spaces(.SpaceBelow).SpaceType <> Space.SpaceTypeEnum.Roof) Then
                    tmpRoofAtticFloors(tmpRoofAtticFloors.Count - 1) = DwgGeo.Surfaces(i).DeepClone()
                    tmpRoofAtticFloors.Resize(tmpRoofAtticFloors.Count + 1, True)
                End If
            End With
        Next
        tmpRoofAtticFloors.Resize(tmpRoofAtticFloors.Count - 1, True)

        roofPen = New Pen(Brushes.Black)
        roofPen.Width = 3

        For i = 0 To tmpRoofAtticFloors.Count - 1
            With tmpRoofAtticFloors(i)
                For j = 0 To .NumVertices - 1
                    ' Wraps to close the polygon: with 4 vertices, j = 3 pairs with vertex 0.
                    k = (j + 1) Mod .NumVertices

                    'added the procedure so the line between different tilts of slanted surfaces will be drawn correctly
                    'so far the procedure considered two edges are joint only at their end points. The end point of one edge on the other can also make the two edges joint.
                    'to determine whether a line is inside the building the procedure cannot find out the reference point outside the line and the building, then the middle 
                    'point inside the building is found by finding the intersection of a horizontal line in the middle of two vertices. Then reversing the y axis to get the points 
                    ' in the screen coordinates.

                    'Find adjacent surfaces
                    AdjSurfs = DwgGeo.GetSurfacesAdjacentToEdge(.Vertices(j), .Vertices(k), CShort(i), tmpRoofAtticFloors)

                    ' Neighbours start at index 1, so UBound 0 means the edge is shared with
                    ' no surface and is drawn. Otherwise the first neighbour that decides
                    ' wins. If both surfaces are flat the edge is hidden; a different tilt or
                    ' azimuth shows it. Neighbours matching in both tilt and azimuth are
                    ' passed over.
                    If UBound(AdjSurfs) = 0 Then
                        found = True
                    Else
                        found = False
                        For Z As Integer = 1 To UBound(AdjSurfs)
                            'Same surface tilt and azimuth as adjacent surface
                            If .SurfaceTilt = 0 AndAlso tmpRoofAtticFloors(AdjSurfs(Z)).SurfaceTilt = 0 Then 'these are necessary for the surfaces with 0 tilt but written slightly differently not being shown correctly (boundary lines cannot be calculated correctly because of small floating point differences)
                                Exit For
                            ElseIf Not .SurfaceTilt = tmpRoofAtticFloors(AdjSurfs(Z)).SurfaceTilt OrElse Not .SurfaceAzimuth = tmpRoofAtticFloors(AdjSurfs(Z)).SurfaceAzimuth Then
                                found = True
                                Exit For
                            End If
                        Next Z
                    End If

                    If found Then
                        ' Vertices are in feet and are converted to screen pixels at the
                        ' current NumPixelsPerFoot.
                        SX = DwgGeo.GetXPosGSfromFt(CSng(.Vertices(j).x), NumPixelsPerFoot)
                        SX2 = DwgGeo.GetXPosGSfromFt(CSng(.Vertices(k).x), NumPixelsPerFoot)
                        SY = DwgGeo.GetYPosGSfromFt(CSng(.Vertices(j).y), NumPixelsPerFoot)
                        SY2 = DwgGeo.GetYPosGSfromFt(CSng(.Vertices(k).y), NumPixelsPerFoot)
                        formGraphics.DrawLine(roofPen, SX, SY, SX2, SY2)
                    End If


                Next
            End With
        Next
        roofPen.Dispose()
    End Sub

#Region "Event handlers"
    ''' <summary>
    ''' Exceptions from subscribers are shown here instead of reaching DwgGeo.
    ''' </summary>
    Private Sub UpdateErrorMessage(ByVal ErrorMessage As String) Handles DwgGeo.ErrorMessage
        Try
            UIEventLogger.LogUIEvent("ErrorMessage: " & ErrorMessage.ToBEoptString)
            RaiseEvent ErrorMessage(ErrorMessage)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub UndoRedoControls(ByVal UndoNum As Integer, ByVal RedoNum As Integer) Handles DwgGeo.UpdateUndoRedoControls
        Try
            UIEventLogger.LogUIEvent("UndoNum: " & UndoNum.ToBEoptString & ", RedoNum: " & RedoNum.ToBEoptString)
            RaiseEvent UpdateUndoRedoControls(UndoNum, RedoNum)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
#End Region

    Private Sub Drawing_Move(sender As Object, e As EventArgs) Handles Me.Move

    End Sub
End Class
