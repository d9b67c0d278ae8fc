' Hosts a plan-view Drawing in a scrolling panel and keeps the drawing's stored scroll positions
' in DwgGeo in step with the panel's AutoScrollPosition. It also places sibling controls around
' the panel. ConfigDrawing must run first, because the other methods use _planView and the sibling
' controls without null checks. OnParentResized lays out the controls and keeps the same view
' center when the size changes. RepositionCanvas applies the stored positions, and PanDrawing
' turns a mouse drag into new positions. OnScroll copies user scrolling back into DwgGeo.
Imports MELTEBEX.BEopt.BEoptCommon

Public Class DrawingFrame
    Inherits System.Windows.Forms.Panel

    Private _planView As Drawing
    Private ZoomGroup As System.Windows.Forms.GroupBox
    Private FrontLabel As System.Windows.Forms.Label
    Private ScaleLabel As System.Windows.Forms.Label
    Private SpacesPanel As System.Windows.Forms.FlowLayoutPanel
    Private LevelsPanel As System.Windows.Forms.Panel
    Private DataPanel As System.Windows.Forms.Panel
    Private LevelInfoPanel As System.Windows.Forms.TableLayoutPanel

    ''' <summary>
    ''' Chooses the top margin in OnParentResized: 60 pixels when true, 40 when false.
    ''' </summary>
    Private _caseHasOutputLabelVisible As Boolean

    Public Sub New()
        ' Each scroll-arrow click moves the view by 10 pixels.
        Me.HorizontalScroll.SmallChange = 10
        Me.VerticalScroll.SmallChange = 10
    End Sub

    Public Property PlanView() As Drawing
        Get
            Return Me._planView
        End Get
        Set(ByVal value As Drawing)
            _planView = value
        End Set
    End Property

    Public WriteOnly Property CaseHasOutputLabelVisible() As Boolean
        Set(value As Boolean)
            Me._caseHasOutputLabelVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Errors are shown to the user rather than propagated. After the base scroll, the panel's
    ''' current offsets become the drawing's stored positions, and the drawing is told the visible
    ''' area before it repaints.
    ''' </summary>
    Protected Overrides Sub OnScroll(ByVal se As System.Windows.Forms.ScrollEventArgs)
        Try
            UIEventLogger.LogUIEvent(CommonMethods.ToBEoptString(se))
            MyBase.OnScroll(se)
            If Not _planView Is Nothing Then
                _planView.DwgGeo.ScrollHorizontalPosition = Me.HorizontalScroll.Value
                _planView.DwgGeo.ScrollVerticalPosition = Me.VerticalScroll.Value
                'Notify plan view that it has been scrolled to reset it's autoscroll minimum
                _planView.OnParentResized(Me.HorizontalScroll.Value, Me.VerticalScroll.Value, Me.Width, Me.Height)
                _planView.Refresh()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub 'OnScroll

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub 'OnSizeChanged


    ''' <summary>
    ''' dwg is stored by reference. The drawing then computes its scale, canvas size and grid cell
    ''' count in that order.
    ''' </summary>
    Public Sub ConfigDrawing(ByRef dwg As Drawing, ByVal zoomgrp As System.Windows.Forms.GroupBox, ByVal frontlbl As System.Windows.Forms.Label, ByVal scalelbl As System.Windows.Forms.Label, ByVal spacespnl As System.Windows.Forms.FlowLayoutPanel, levelspnl As System.Windows.Forms.Panel, levelinfopnl As System.Windows.Forms.TableLayoutPanel, datapnl As System.Windows.Forms.Panel)
        PlanView = dwg
        ZoomGroup = zoomgrp
        FrontLabel = frontlbl
        ScaleLabel = scalelbl
        SpacesPanel = spacespnl
        LevelInfoPanel = levelinfopnl
        LevelsPanel = levelspnl
        DataPanel = datapnl
        _planView.SetScale()
        _planView.SetCanvasSize()
        _planView.UpdateNumGridCells()
    End Sub

    ''' <summary>
    ''' Centers the visible page on the drawing. For example, a drawing 2000 wide with a LargeChange
    ''' of 500 gives 1000 - 250 = 750, so the page spans 750 to 1250.
    ''' </summary>
    Public Sub CenterCanvas()
        _planView.DwgGeo.ScrollHorizontalPosition = _planView.Width / 2 - Me.HorizontalScroll.LargeChange / 2
        _planView.DwgGeo.ScrollVerticalPosition = _planView.Height / 2 - Me.VerticalScroll.LargeChange / 2
        RepositionCanvas()
    End Sub

    Public Sub RepositionCanvas()
        ' Calculated after initial UpdateLayout so that child controls have been sized
        If _planView.DwgGeo.ScrollHorizontalPosition = -1 OrElse _planView.DwgGeo.ScrollVerticalPosition = -1 Then
            CenterCanvas()
            Exit Sub
        End If
        ' Now that parent container is sized, set it to the scroll positions calculated in OnChildResized
        Me.AutoScrollPosition = New Point(_planView.DwgGeo.ScrollHorizontalPosition, _planView.DwgGeo.ScrollVerticalPosition)
        _planView.OnParentResized(_planView.DwgGeo.ScrollHorizontalPosition, _planView.DwgGeo.ScrollVerticalPosition, Me.Width, Me.Height)
    End Sub


    ''' <summary>
    ''' Does not call the base, so the base resize handling is skipped. Layout is done only through
    ''' OnParentResized.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
    End Sub


    ''' <summary>
    ''' Height excludes the top margin. With the caption visible on a 1200x800 parent, uScreenHeight
    ''' is 740.
    ''' </summary>
    Public Overloads Sub OnParentResized(ByVal parent As System.Windows.Forms.UserControl)
        Dim uScreenWidth, uScreenHeight As Integer
        Dim relatePosition As Point
        Dim gridSize As Integer

        Dim levelsm As Integer
        If Me._caseHasOutputLabelVisible Then
            levelsm = 60
        Else
            levelsm = 40
        End If
        uScreenWidth = parent.ClientRectangle.Width
        uScreenHeight = parent.ClientRectangle.Height - levelsm
        SpacesPanel.Left = 20
        LevelsPanel.Top = levelsm
        SpacesPanel.Top = LevelsPanel.Top + LevelsPanel.Height + 5
        SpacesPanel.Height = 360
        DataPanel.Top = SpacesPanel.Top + SpacesPanel.Height + 10
        DataPanel.Left = 20
        LevelsPanel.Left = SpacesPanel.Left + SpacesPanel.Width
        Me.Top = SpacesPanel.Top
        Me.Left = LevelsPanel.Left
        ' For example, a parent 1200 wide and a SpacesPanel 200 wide give 636 - 100 - 40 = 496.
        Me.Width = uScreenWidth * 0.53 - SpacesPanel.Width / 2 - 40
        Me.Height = uScreenHeight - Me.Top

        ' Allow for panning while staying centered on same coordinates
        gridSize = Me.HorizontalScroll.Maximum
        ' These scroll sizes are read before the resize takes effect, so they describe the old
        ' view.
        Dim HorizLargeChng As Integer = Me.HorizontalScroll.LargeChange
        Dim VertGridSize As Integer = Me.VerticalScroll.Maximum
        Dim VertLargeChng As Integer = Me.VerticalScroll.LargeChange
        Dim curHorzPosRelToGrid, curVertPosRelToGrid As Double
        Dim curPos As Point

        curPos.X = _planView.DwgGeo.ScrollHorizontalPosition
        curPos.Y = _planView.DwgGeo.ScrollVerticalPosition

        ' Stores the page center as a fraction of the old Maximum: 0 at the start and 1 when the
        ' page touches the end. For example, X 750, LargeChange 500 and Maximum 2000 give (750 +
        ' 250) / 2000 = 0.5.
        If curPos.X = 0 Then
            curHorzPosRelToGrid = 0
        Else
            If curPos.X + HorizLargeChng = gridSize + 1 Then
                curHorzPosRelToGrid = 1
            Else
                curHorzPosRelToGrid = (curPos.X + HorizLargeChng / 2) / gridSize
            End If
        End If

        If curPos.Y = 0 Then
            curVertPosRelToGrid = 0
        Else
            If curPos.Y + VertLargeChng = VertGridSize + 1 Then
                curVertPosRelToGrid = 1
            Else
                curVertPosRelToGrid = (curPos.Y + VertLargeChng / 2) / VertGridSize
            End If
        End If

        ' Scrolling is reset to the origin before the new position is applied.
        _planView.DwgGeo.ScrollHorizontalPosition = 0
        _planView.DwgGeo.ScrollVerticalPosition = 0
        Me.AutoScrollPosition = New Point(_planView.DwgGeo.ScrollHorizontalPosition, _planView.DwgGeo.ScrollVerticalPosition)  ' Reset auto-scroll


        ' new horizontal scroll position should be MAX * current % relative to new gridsize
        ' take off half of the largechange value because the scroll position is the minium value
        HorizLargeChng = Me.HorizontalScroll.LargeChange
        VertLargeChng = Me.VerticalScroll.LargeChange
        _planView.Top = -11
        _planView.Left = -11
        ' Turns the center fraction back into a page start with the old gridSize and the new page
        ' size. For example, 2000 * (0.5 - 600 / 2 / 2000) = 700.
        curPos.X = gridSize * (curHorzPosRelToGrid - (HorizLargeChng / 2 / gridSize))
        curPos.Y = VertGridSize * (curVertPosRelToGrid - (VertLargeChng / 2 / VertGridSize))

        _planView.DwgGeo.ScrollHorizontalPosition = curPos.X
        _planView.DwgGeo.ScrollVerticalPosition = curPos.Y
        Me.AutoScrollPosition = New Point(_planView.DwgGeo.ScrollHorizontalPosition, _planView.DwgGeo.ScrollVerticalPosition)
        ' Negating the read-back AutoScrollPosition gives the positive offsets the panel actually
        ' accepted.
        _planView.OnParentResized(-1 * Me.AutoScrollPosition.X, -1 * Me.AutoScrollPosition.Y, Me.Width, Me.Height)

        '***************POSITION CONTROLS***************
        ZoomGroup.Left = Me.Left + 5
        ZoomGroup.Top = Me.Top + 5

        LevelInfoPanel.Top = Me.Top + 5
        LevelInfoPanel.Left = Me.Left + Me.Width - LevelInfoPanel.Width - 10 - SystemInformation.VerticalScrollBarWidth

        ScaleLabel.Top = Me.Top + Me.Height + 5
        ScaleLabel.Left = Me.Left

        FrontLabel.Top = Me.Top + Me.Height + 5
        ' FrontLabel is centered horizontally just below the panel.
        FrontLabel.Left = Me.Left + (Me.Width / 2) - (FrontLabel.Width / 2)
    End Sub
    ''' <summary>
    ''' OldPoint is the mouse-down point and NewX and NewY are the current mouse position. On each
    ''' axis, a drag of 10 pixels or less keeps the current offset. A larger drag adds the drag to
    ''' the offset and clamps the result to 0 through Maximum - LargeChange. For example, OldPoint.X
    ''' 300, NewX 250 and AutoScrollPosition.X -400 give 50 + 400 = 450, which is within a limit of
    ''' 2000 - 500 = 1500.
    ''' </summary>
    Public Overloads Sub PanDrawing(ByRef NewX As Integer, ByRef NewY As Integer, ByRef OldPoint As Point, ByVal refresh As Boolean)
        Dim ViewChangeX As Integer = OldPoint.X - NewX
        Dim ViewChangeY As Integer = OldPoint.Y - NewY
        Dim ViewChangeMX As Integer
        Dim ViewChangeMY As Integer

        If (Math.Abs(ViewChangeX) > 10) Then
            'If Changed in X dir continue
            ViewChangeMX = ViewChangeX - Me.AutoScrollPosition.X
            If (ViewChangeMX > (Me.HorizontalScroll.Maximum - Me.HorizontalScroll.LargeChange)) Then
                ViewChangeMX = Me.HorizontalScroll.Maximum - Me.HorizontalScroll.LargeChange
            ElseIf ViewChangeMX < 0 Then
                ViewChangeMX = 0
            End If
        Else
            'Else Mouse not moved enough in x dir so page stays the same
            ViewChangeMX = Me.AutoScrollPosition.X * -1 'Remeber stays the same thue the negative

        End If

        If (Math.Abs(ViewChangeY) > 10) Then
            'If Changed in Y dir continue
            ViewChangeMY = ViewChangeY - Me.AutoScrollPosition.Y
            If (ViewChangeMY > (Me.VerticalScroll.Maximum - Me.VerticalScroll.LargeChange)) Then
                ViewChangeMY = Me.VerticalScroll.Maximum - Me.VerticalScroll.LargeChange
            ElseIf ViewChangeMY < 0 Then
                ViewChangeMY = 0
            End If
        Else
            'Else Mouse not moved enough in y dir so page stays the same
            ViewChangeMY = Me.AutoScrollPosition.Y * -1 'Remeber stays the same thue the negative

        End If


        'Moves the panel so mouse down point is in the center of view showing
        _planView.DwgGeo.ScrollHorizontalPosition = ViewChangeMX
        _planView.DwgGeo.ScrollVerticalPosition = ViewChangeMY

        'Need this to line up the drawing origin with the mouse down point
        RepositionCanvas()

        ' Callers can pass False to update the positions without repainting.
        If refresh Then _planView.Refresh()

    End Sub

End Class
