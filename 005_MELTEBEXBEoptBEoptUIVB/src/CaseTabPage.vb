' Builds and runs the tab page for one building case: an input toolbar, a has-output notice, a row
' of design tabs, an option grid, site and geometry panels, and an output chart view with its own
' toolbar, all created in the constructor around ParentCase. LoadDesigns keeps the design tabs in
' step with ParentCase.Designs in a fixed order, and the selected tab decides which design
' OptionControl shows. Context-menu handlers create, rename and delete designs in ParentCase and
' then drop matching output points, while LayoutControls places every child by hand from the page
' size and whether the notice counts as shown. SetInputControlStates and SetOutputControlStates
' disable children while remembering each one's prior Enabled value, and restore those values on
' the matching enable call. Public handler methods keep the geometry XML, tabs and option grid
' current when the case changes.
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.UICS

Partial Public Class CaseTabPage
    Inherits System.Windows.Forms.TabPage

    ''' <summary>
    ''' Last analysis mode and application type seen by the change handlers below; a handler acts
    ''' only when the case reports a value different from the one held here, and then stores the new
    ''' one.
    ''' </summary>
    Private _priorAnalysisMode As MELTEBEX.BEopt.ObjLibCS.AnalysisModeEnum
    Private _priorApplicationType As MELTEBEX.BEopt.ObjLibCS.BEoptCase.ApplicationTypeEnum

    ''' <summary>
    ''' Text is kept in this class's own field; the getter and setter never read or write the base
    ''' TabPage.Text.
    ''' </summary>
    Private _Text As String = String.Empty
    Public Overrides Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Tab whose design OptionControl shows. It stays Nothing until LoadDesigns or a selection
    ''' event assigns it, and LoadDesigns treats Nothing as the signal to pick a default tab.
    ''' </summary>
    Private _selectedDesignTab As MELTEBEX.BEopt.UICS.DesignTabPage

    ''' <summary>
    ''' Raised by ExportPointsClickedHandler with the case returned by
    ''' ParentCase.ExportSelectedPoints, so the owner receives the new case object.
    ''' </summary>
    Public Event NewBEoptCaseObjectCreated(ByVal sender As Object, ByVal e As System.EventArgs, ByVal newCase As MELTEBEX.BEopt.ObjLibCS.BEoptCase)
    ''' <summary>
    ''' CreateBEoptCase and ClearBEoptCase carry no data; they are raised from the "new case" and
    ''' "clear" links of the has-output notice, and any work is left to their handlers.
    ''' </summary>
    Public Event CreateBEoptCase()
    Public Event ClearBEoptCase()

    ''' <summary>
    ''' Case this page displays. Every child control is built from it in the constructor, and most
    ''' methods here read it without a Nothing check, so it has to be set before any of them run.
    ''' </summary>
    Public WithEvents ParentCase As MELTEBEX.BEopt.ObjLibCS.BEoptCase

    ''' <summary>
    ''' Children are declared WithEvents so the Handles clauses in this class bind to their events;
    ''' assigning a new control to one of these fields moves those bindings to the new object.
    ''' </summary>
    Private WithEvents DesignTabCtrl As MELTEBEX.BEopt.UICS.DraggableTabControl
    Private WithEvents OptCtrl As MELTEBEX.BEopt.UICS.OptionControl
    Private WithEvents GeoCtrl As GeometryControl
    Private WithEvents SiteCtrl As SiteControl
    Private WithEvents OutputCtrl As MELTEBEX.BEopt.UICS.DefaultChartView
    Private WithEvents CaseInputToolStripCtrl As CaseInputToolStrip
    Private WithEvents CaseOutputToolStripCtrl As CaseOutputToolStrip
    ''' <summary>
    ''' Panel holding the has-output notice label; its Visible state feeds the top offset that
    ''' LayoutControls uses for the design tabs.
    ''' </summary>
    Private WithEvents CaseHasOutputCtrl As System.Windows.Forms.Panel
    Private WithEvents CaseHasOutputLbl As System.Windows.Forms.LinkLabel

    ''' <summary>
    ''' Each constant is both the word searched for inside the notice text to place a link and the
    ''' LinkData that CaseHasOutputLbl_LinkClicked compares to tell the two links apart.
    ''' </summary>
    Private Const linktextclear As String = "clear"
    Private Const linktextnew As String = "new case"

    ''' <summary>
    ''' Index of a design tab to switch to on the next Selecting event, set by RemoveDesign. Zero
    ''' means nothing is pending, so a pending index of zero is never applied there.
    ''' </summary>
    Private _designTabNumToSelect As Integer = 0

    ''' <summary>
    ''' A width or height of -1 keeps that dimension as InitializeComponent left it.
    ''' CaseForNewProject is passed only to GeometryControl. The font is assigned first so it is in
    ''' place before any child control is created.
    ''' </summary>
    Sub New(ByVal aCase As MELTEBEX.BEopt.ObjLibCS.BEoptCase,
            ByVal CaseForNewProject As Boolean,
            ByVal width As Integer,
            ByVal height As Integer,
            ByVal parentFont As Font)
        'This should become the new constructor for this class.
        'It will eventually replace the constructor in the TabPages item of the main window.
        '==========================================================

        Me.Font = parentFont 'for components 

        InitializeComponent()

        ' Any exception during construction is shown through ErrorDisplayForm and not rethrown, so
        ' the caller still receives the page object.
        Try
            ' Layout stays suspended while children are created, added, loaded and positioned, so
            ' the page lays out once at ResumeLayout.
            SuspendLayout()

            If width <> -1 Then Me.Width = width
            If height <> -1 Then Me.Height = height

            Me.Margin = New Padding(0, 0, 0, 0)
            Me.Padding = New Padding(0, 0, 0, 0)

            ParentCase = aCase

            'Base UI Tab Page on the ParentCase object
            Me.CaseInputToolStripCtrl = New CaseInputToolStrip(ParentCase, Me.Font)
            Me.CaseInputToolStripCtrl.Name = "CaseInputStrip"
            Me.CaseInputToolStripCtrl.Dock = DockStyle.Top
            Me.CaseInputToolStripCtrl.Anchor = AnchorStyles.Left Or AnchorStyles.Right

            Me.GeoCtrl = New GeometryControl(ParentCase, Me.Font, CaseForNewProject)
            Me.GeoCtrl.Name = "CaseGeometry"
            Me.GeoCtrl.Dock = DockStyle.Fill

            Me.DesignTabCtrl = New MELTEBEX.BEopt.UICS.DraggableTabControl
            Me.DesignTabCtrl.DrawMode = TabDrawMode.Normal
            Me.DesignTabCtrl.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            Me.DesignTabCtrl.Name = "DesignTabs"
            Me.DesignTabCtrl.SelectedIndex = 0
            Me.DesignTabCtrl.TabIndex = 0
            Me.DesignTabCtrl.Visible = False
            Me.DesignTabCtrl.ShowToolTips = True

            'Find a design to use to initialize the option grid.
            Dim refBldgDesign As MELTEBEX.BEopt.ObjLibCS.BEoptDesign = ParentCase.GetDesign(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ExistingBuilding)
            'Maybe we don't need to pass the font here.  All sub-controls of this control should be inheriting.
            If refBldgDesign IsNot Nothing Then
                ' The option grid starts on the existing-building design when the case has one.
                ' Otherwise, for an AllExistingMFBlockAvg reference building whose first design is
                ' the reference and which holds more than one design, it starts on the second
                ' design, matching LoadDesigns, which shows no reference tab for that type; any
                ' other case starts on Designs(0).
                Me.OptCtrl = New MELTEBEX.BEopt.UICS.OptionControl(refBldgDesign, ParentCase, Me.Font)
            ElseIf (ParentCase.ReferenceBuilding.Type = RefBldgType.AllExistingMFBlockAvg AndAlso ParentCase.Designs.Count > 1 AndAlso ParentCase.Designs(0).DesignType = BEoptDesign.DesignTypeEnum.ReferenceBuilding) Then
                Me.OptCtrl = New MELTEBEX.BEopt.UICS.OptionControl(ParentCase.Designs(1), ParentCase, Me.Font)
            Else
                Me.OptCtrl = New MELTEBEX.BEopt.UICS.OptionControl(ParentCase.Designs(0), ParentCase, Me.Font)
            End If
            Me.OptCtrl.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            Me.OptCtrl.Name = "SelectedOptions"
            Me.OptCtrl.TabIndex = 0
            Me.OptCtrl.Visible = False

            Me.SiteCtrl = New SiteControl(ParentCase, Me.Font)
            Me.SiteCtrl.Name = "CaseSiteSettings"
            Me.SiteCtrl.Visible = False

            Me.CaseHasOutputCtrl = New System.Windows.Forms.Panel
            Me.CaseHasOutputCtrl.Name = "caseHasOutputNotifier"
            Me.CaseHasOutputCtrl.Visible = False
            Me.CaseHasOutputCtrl.Dock = DockStyle.Top
            Me.CaseHasOutputCtrl.BorderStyle = BorderStyle.None
            Me.CaseHasOutputLbl = New System.Windows.Forms.LinkLabel
            Me.CaseHasOutputLbl.TextAlign = ContentAlignment.MiddleCenter
            Me.CaseHasOutputLbl.BorderStyle = BorderStyle.None
            Me.CaseHasOutputLbl.BackColor = SystemColors.Info
            Me.CaseHasOutputLbl.ForeColor = SystemColors.InfoText
            Me.CaseHasOutputCtrl.Controls.Add(Me.CaseHasOutputLbl)

            Me.OutputCtrl = New MELTEBEX.BEopt.UICS.DefaultChartView(ParentCase, Me.CaseInputToolStripCtrl.Height, Me.Font)
            Me.OutputCtrl.Name = "CaseOutput"
            Me.OutputCtrl.Visible = False

            ' The output toolbar is bound to OutputCtrl, so the chart view has to be created
            ' before it.
            Me.CaseOutputToolStripCtrl = New CaseOutputToolStrip(ParentCase, Me.OutputCtrl, Me.Font)
            Me.CaseOutputToolStripCtrl.Name = "CaseOutputStrip"
            Me.CaseOutputToolStripCtrl.Visible = False
            Me.CaseOutputToolStripCtrl.Dock = DockStyle.Top
            Me.CaseOutputToolStripCtrl.Anchor = AnchorStyles.Left Or AnchorStyles.Right 'Does not appear to be active; this control worked fine before this line added.
            '--------------------------------

            'All the existing input controls for Tab Page are added through the
            'following method.  This method should be the same as the method called
            'in main form.
            Me.Controls.Add(OutputCtrl)
            Me.Controls.Add(CaseOutputToolStripCtrl)
            Me.Controls.Add(CaseInputToolStripCtrl)
            Me.Controls.Add(CaseHasOutputCtrl)
            Me.Controls.Add(GeoCtrl)
            Me.Controls.Add(DesignTabCtrl)
            Me.Controls.Add(OptCtrl)
            Me.Controls.Add(SiteCtrl)
            ' LoadDesigns suspends OptCtrl and inserts pages into DesignTabCtrl, and
            ' LayoutControls positions every child, so both run only after all children exist and
            ' have been added.
            LoadDesigns(Nothing) 'Populate the ctls for this project

            'Set Layout for the controls
            LayoutControls()

            'Place Geometry package into DrawingGeometry object
            Try
                ' RefreshGeometry is called only on the first Normal, Opt or Param design found;
                ' an error there is reported in a message box and construction carries on.
                For Each design As MELTEBEX.BEopt.ObjLibCS.BEoptDesign In aCase.Designs
                    If design.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal _
                    Or design.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Opt Or design.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Param Then
                        design.RefreshGeometry()
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            'Resume Layout
            ResumeLayout()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    'propertize events for access if needed somewhere else as a call-back
    'e.g: see the MainForm's new event "GeoCtrlCallBack using CurCtrl.GeometryChanged.
    'this will probably better considered as a strategy in the next refactoring if needed.

    Public Property DesignTabControl() As MELTEBEX.BEopt.UICS.DraggableTabControl
        Get
            ' These properties hand out and replace the child controls directly; a setter changes
            ' only the field and leaves the page's Controls collection as it was.
            Return Me.DesignTabCtrl
        End Get
        Set(ByVal value As MELTEBEX.BEopt.UICS.DraggableTabControl)
            Me.DesignTabCtrl = value
        End Set
    End Property

    Public Property OptionControl() As MELTEBEX.BEopt.UICS.OptionControl
        Get
            Return Me.OptCtrl
        End Get
        Set(ByVal value As MELTEBEX.BEopt.UICS.OptionControl)
            Me.OptCtrl = value
        End Set
    End Property

    Public Property GeoControl() As GeometryControl
        Get
            Return Me.GeoCtrl
        End Get
        Set(ByVal value As GeometryControl)
            Me.GeoCtrl = value
        End Set
    End Property

    Public Property SiteControl() As SiteControl
        Get
            Return Me.SiteCtrl
        End Get
        Set(ByVal value As SiteControl)
            Me.SiteCtrl = value
        End Set
    End Property

    Public Property OutputControl() As MELTEBEX.BEopt.UICS.DefaultChartView
        Get
            Return Me.OutputCtrl
        End Get
        Set(ByVal value As MELTEBEX.BEopt.UICS.DefaultChartView)
            Me.OutputCtrl = value
        End Set
    End Property

    Public Property CaseHasOutputControl() As Panel
        Get
            Return Me.CaseHasOutputCtrl
        End Get
        Set(ByVal value As Panel)
            Me.CaseHasOutputCtrl = value
        End Set
    End Property

    Public Property CaseInputToolStripControl() As CaseInputToolStrip
        Get
            Return Me.CaseInputToolStripCtrl
        End Get
        Set(ByVal value As CaseInputToolStrip)
            Me.CaseInputToolStripCtrl = value
        End Set
    End Property

    Public Property CaseOutputToolStripControl() As CaseOutputToolStrip
        Get
            Return Me.CaseOutputToolStripCtrl
        End Get
        Set(ByVal value As CaseOutputToolStrip)
            Me.CaseOutputToolStripCtrl = value
        End Set
    End Property

    ''' <summary>
    ''' When DesignTabCtrl exists, setting this also selects that page in it; selecting a different
    ''' page raises SelectedIndexChanged, whose handler assigns this property again and loads the
    ''' design into OptionControl.
    ''' </summary>
    Public Property SelectedDesignTab() As MELTEBEX.BEopt.UICS.DesignTabPage
        Get
            Return _selectedDesignTab
        End Get
        Set(ByVal value As MELTEBEX.BEopt.UICS.DesignTabPage)
            _selectedDesignTab = value
            If Not DesignTabCtrl Is Nothing Then Me.DesignTabCtrl.SelectedTab = _selectedDesignTab
        End Set
    End Property

    '==========================================================
    'Public & Protected Methods
    '==========================================================
    Public Sub SetTabLabel(ByVal CaseTabCtl As CaseTabControl)
        ' The tab's image key comes from the case's analysis mode, chosen with whether the case
        ' has output and the image-list mode of the owning CaseTabControl.
        Text = ParentCase.Name
        ImageKey = ParentCase.AnalysisMode.GetCaseImage(ParentCase.HasOutput, CaseTabCtl.ImlstMode)
    End Sub

    ''' <summary>
    ''' Output appearing or disappearing changes whether designs may be deleted or created, so the
    ''' context-menu items are evaluated again for the selected tab.
    ''' </summary>
    Public Sub HandleCaseHasOutputChanged()
        CheckDeleteEnabled(SelectedDesignTab)
    End Sub


    ''' <summary>
    ''' On the input screen both the notice panel and the input toolbar are docked to the top and
    ''' the notice is brought to the front of the z-order, which decides how the two stack; the
    ''' notice's own visibility is left to UpdateCaseHasOutputLabelState. On the output screen the
    ''' notice and input toolbar are hidden and only the output toolbar shows.
    ''' </summary>
    Public Sub UpdateCaseToolStrip(ByVal IsInputScreen As Boolean)
        If IsInputScreen Then
            CaseInputToolStripControl.Visible = True
            CaseHasOutputCtrl.Dock = DockStyle.Top
            CaseInputToolStripControl.Dock = DockStyle.Top
            CaseHasOutputCtrl.BringToFront()
            CaseOutputToolStripControl.Visible = False
        Else
            CaseHasOutputCtrl.Visible = False
            CaseInputToolStripControl.Visible = False
            CaseOutputToolStripControl.Visible = True
        End If
    End Sub


    Public Sub UpdateCaseHasOutputLabelState(ByVal onInputScreen As Boolean)

        'Moved this here instead of the main screen, since presentation is really up to the Case Tab page.

        Dim relayoutControls As Boolean = False
        ' The notice shows only on the input screen when the case has output and RunMgr.State
        ' converts to True, that is, is non-zero. Text and links are rebuilt only when the notice
        ' goes from hidden to shown, and LayoutControls runs only when visibility actually
        ' changes, so repeated calls in the same state do nothing.
        If onInputScreen And ParentCase.HasOutput And CBool(MELTEBEX.BEopt.ObjLibCS.RunMgr.State) Then
            If CaseHasOutputCtrl.Visible = False Then
                Dim residentialtext As String = String.Empty
                ' In Design mode the text also offers creating a new design; that phrase contains
                ' neither link word, so it does not shift where the links land.
                If ParentCase.AnalysisModeID = MELTEBEX.BEopt.ObjLibCS.AnalysisModeEnum.Design Then
                    residentialtext = " or create a new design"
                End If
                CaseHasOutputLbl.Text = "This case contains output associated with these inputs and therefore inputs are disabled. "
                CaseHasOutputLbl.Text += "To modify inputs" & residentialtext & _
                    ", either clear the existing output or create a new case."
                ' Old links are cleared, then each link is placed where its word first occurs in
                ' the finished text and stores that word as LinkData. The first "clear" is in
                ' "either clear the existing output" and the first "new case" is the closing
                ' phrase, so the links fall on those words.
                CaseHasOutputLbl.Links.Clear()
                CaseHasOutputLbl.Links.Add(New LinkLabel.Link(CaseHasOutputLbl.Text.IndexOf(linktextclear),
                                                              linktextclear.Length,
                                                              linktextclear))
                CaseHasOutputLbl.Links.Add(New LinkLabel.Link(CaseHasOutputLbl.Text.IndexOf(linktextnew),
                                                              linktextnew.Length,
                                                              linktextnew))
                ' The label is widened to the measured width of its text in its own font so
                ' LayoutControls can centre it in the panel, and the panel takes the label's
                ' height.
                Using g As Graphics = CreateGraphics()
                    CaseHasOutputLbl.Width = CInt(g.MeasureString(CaseHasOutputLbl.Text, CaseHasOutputLbl.Font).Width)
                End Using
                CaseHasOutputCtrl.Height = CaseHasOutputLbl.Height
                CaseHasOutputCtrl.Visible = True
                CaseHasOutputLbl.Visible = True
                relayoutControls = True
            End If

        Else
            If CaseHasOutputCtrl.Visible = True Then
                CaseHasOutputCtrl.Visible = False
                relayoutControls = True
            End If
        End If

        If relayoutControls Then LayoutControls()

    End Sub

    ''' <summary>
    ''' SetDisabled True disables the leaf controls of the geometry, site and option panels and the
    ''' case toolbar; False restores them. The Static dictionary belongs to this page and keeps each
    ''' affected control's prior Enabled value, keyed by window handle, from the disabling call to
    ''' the restoring call. A restore with no stored dictionary returns at once, and a restore
    ''' discards the dictionary afterwards, so only the first restore after a disable applies the
    ''' saved values.
    ''' </summary>
    Public Sub SetInputControlStates(ByVal SetDisabled As Boolean, ByVal mainForm As BEopt_MainForm)
        'May want to consider consolidating these 3 into one like the method for SetOutputControlStates(below)
        'Input screen
        'Save current control prev state and disable the controls
        Static prevControlState As Dictionary(Of String, Boolean)
        If SetDisabled Then
            If prevControlState Is Nothing Then prevControlState = New Dictionary(Of String, Boolean)
            prevControlState.Clear()
        Else
            If prevControlState Is Nothing Then
                Exit Sub
            End If
        End If
        'Geometry Control
        Dim excludeGeoCtrlTypes As IList(Of String) = New List(Of String)(New String() {"System.Windows.Forms.HScrollBar",
                                                                                        "System.Windows.Forms.VScrollBar",
                                                                                        "System.Windows.Forms.RadioButton",
                                                                                        "System.Windows.Forms.Label",
                                                                                        "OpenTK.GLControl"})

        ' Excluded types must equal a leaf control's full type name, while excluded names are
        ' matched as substrings, so a geometry child named, for example, "btnZoomIn" stays enabled
        ' because its name contains "Zoom".
        Dim excludeGeoCtrlNames As IList(Of String) = New List(Of String)({"Zoom",
                                                                           "Render",
                                                                           "DrawFront",
                                                                           "DrawScale",
                                                                           "GeomErrors",
                                                                           "PlanView"})
        SetChildStatesForControl(GeoCtrl, SetDisabled, prevControlState, excludeGeoCtrlTypes, excludeGeoCtrlNames, mainForm)

        'Site Control
        Dim excludeSiteCtrlTypes As IList(Of String) = New List(Of String)(New String() {"System.Windows.Forms.HScrollBar",
                                                                                         "System.Windows.Forms.VScrollBar"})
        ' The listed site fields, their labels and these buttons keep their Enabled state while
        ' the other site inputs are locked.
        Dim excludeSiteCtrlNames As IList(Of String) = New List(Of String)({"txtBldgName",
                                                                            "txtBldgStreet",
                                                                            "txtBldgCity",
                                                                            "txtBldgState",
                                                                            "txtBldgZip",
                                                                            "txtBldgCountry",
                                                                            "txtBldgNotes",
                                                                            "lblBldgName",
                                                                            "lblBldgStreet",
                                                                            "lblBldgCity",
                                                                            "lblBldgState",
                                                                            "lblBldgZip",
                                                                            "lblBldgCountry",
                                                                            "lblBldgNotes",
                                                                            "btnHideShow",
                                                                            "btnEfficiencyIncentives",
                                                                            "btnPVincentives",
                                                                            "btnVisualizeWeather",
                                                                            "btnViewOpenEIUtilityRate",
                                                                            "btnEditCustomRate"})
        SetChildStatesForControl(SiteCtrl, SetDisabled, prevControlState, excludeSiteCtrlTypes, excludeSiteCtrlNames, mainForm)

        'Option Control
        Dim excludeOptCtrlTypes As IList(Of String) = New List(Of String)(New String() {"System.Windows.Forms.Button",
                                                                                        "System.Windows.Forms.Label",
                                                                                        "System.Windows.Forms.LinkLabel",
                                                                                        "System.Windows.Forms.HScrollBar",
                                                                                        "System.Windows.Forms.VScrollBar",
                                                                                        "Syncfusion.Windows.Forms.Grid.GridControl"})
        Dim excludeOptCtrlNames As IList(Of String) = New List(Of String)({"CoolingSizeCombo",
                                                                           "HeatingSizeCombo",
                                                                           "SupplHeatingSizeCombo"})
        SetChildStatesForControl(OptionControl, SetDisabled, prevControlState, excludeOptCtrlTypes, excludeOptCtrlNames, mainForm)

        'Case toolbar
        Dim excludeToolStripNames As IList(Of String) = New List(Of String)({"tscbRefBldg", "tslRefBldg"})
        ' Toolbar items go through the main form's helper with the same dictionary, so one restore
        ' call covers the panels and the toolbar together; the reference-building combo and its
        ' label are left untouched.
        mainForm.SetChildStatesForToolStrip(CaseInputToolStripCtrl.ToolStrip1, SetDisabled, prevControlState, excludeToolStripNames)

        If Not SetDisabled Then prevControlState = Nothing
    End Sub

    ''' <summary>
    ''' Same save-and-restore scheme as SetInputControlStates, with its own Static dictionary,
    ''' applied to the main menu, the output toolbar and the main toolbar.
    ''' </summary>
    Public Sub SetOutputControlStates(ByVal SetDisabled As Boolean, ByVal mainForm As BEopt_MainForm)
        'Output screen
        'Save current control prev state and disable the controls
        Static prevControlState As Dictionary(Of String, Boolean)
        If SetDisabled Then
            If prevControlState Is Nothing Then prevControlState = New Dictionary(Of String, Boolean)
            prevControlState.Clear()
        Else
            If prevControlState Is Nothing Then
                Exit Sub
            End If
        End If
        mainForm.SetChildStatesForMenuStrip(mainForm.MainMenuStrip, SetDisabled, prevControlState)
        mainForm.SetChildStatesForToolStrip(CaseOutputToolStripCtrl.ToolStrip1, SetDisabled, prevControlState, New List(Of String))
        mainForm.SetChildStatesForToolStrip(mainForm.MainToolStrip, SetDisabled, prevControlState, New List(Of String))

        ' After the blanket disable, Abort and Pause are turned back on, and each matching menu
        ' item is enabled only when its toolbar button is visible. A restore call leaves them to
        ' the stored states like every other item.
        If SetDisabled Then
            mainForm.tsbAbort.Enabled = True
            If mainForm.tsbAbort.Visible Then mainForm.AbortToolStripMenuItem.Enabled = True
            mainForm.tsbPause.Enabled = True
            If mainForm.tsbPause.Visible Then mainForm.PauseToolStripMenuItem.Enabled = True
        End If

        If Not SetDisabled Then prevControlState = Nothing

    End Sub

    ''' <summary>
    ''' Assigning OptCtrl.CurrentDesign to itself runs that property's setter again with the same
    ''' design; this happens only when the case's application type differs from the last one seen.
    ''' </summary>
    Public Sub ApplicationTypeChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' sender is expected to be the BEoptCase; the conversion from Object is late-bound,
            ' and any other sender type throws, which the Catch shows through ErrorDisplayForm.
            Dim newCase As MELTEBEX.BEopt.ObjLibCS.BEoptCase = sender
            If newCase.ApplicationType <> _priorApplicationType Then
                _priorApplicationType = newCase.ApplicationType
                OptCtrl.CurrentDesign = OptCtrl.CurrentDesign
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub AnalysisModeChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Dim newCase As MELTEBEX.BEopt.ObjLibCS.BEoptCase = sender
            ' A changed mode is only recorded here; no control is updated by this handler.
            If newCase.AnalysisModeID <> _priorAnalysisMode Then
                _priorAnalysisMode = newCase.AnalysisModeID
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub ReferenceBuildingChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Tabs are rebuilt with no design to select, which can add or drop the reference tab;
            ' for AllExistingMFBlockAvg LoadDesigns removes it.
            LoadDesigns(Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub DesignsChangedHandler(ByVal sender As Object, ByVal DesignToSelect As String)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & "DesignToSelect: " & CommonMethods.ToBEoptString(DesignToSelect))
            ' DesignToSelect names the design whose tab becomes selected once LoadDesigns has
            ' inserted it.
            LoadDesigns(DesignToSelect)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    '==========================================================
    'Private & Friend Methods
    '==========================================================

    Private Sub TsmNewDesign_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsmNewDesign.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' A design is created only when some tab's text equals the selected design's name;
            ' CreateDesign gets the case, the selected design and the Normal type.
            ' SelectedDesignTab has to be set, since a Nothing value throws here and ends in the
            ' Catch.
            For Each page As TabPage In DesignTabCtrl.TabPages
                If page.Text = SelectedDesignTab.Design.Name Then
                    ParentCase.CreateDesign(_ParentCase, SelectedDesignTab.Design, MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal)
                    Me.CaseInputToolStripCtrl.SetReferenceBuilding("")
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CaseHasOutputLbl_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles CaseHasOutputLbl.LinkClicked
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))

            ' LinkData holds the word stored by UpdateCaseHasOutputLabelState, so comparing it
            ' identifies which of the two links was clicked.
            If e.Link.LinkData.ToString = linktextnew Then
                RaiseEvent CreateBEoptCase()
            ElseIf e.Link.LinkData.ToString = linktextclear Then
                RaiseEvent ClearBEoptCase()
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsmRename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsmRename.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Names are compared case-insensitively against every design of the case, including
            ' the one being renamed, so changing only the letter case, such as "Design 1" to
            ' "design 1", is refused as a duplicate.
            Dim tab As MELTEBEX.BEopt.UICS.DesignTabPage = Me.DesignTabCtrl.SelectedTab
            Dim inputForm As New MELTEBEX.BEopt.BEoptCommon.StringInputForm("Please specify a name for this design.", "Rename design", tab.Text, Me.Font)
            If inputForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                If IsUniqueDesignName(inputForm.NewValue) Then
                    RenameDesign(inputForm.NewValue)
                    Me.CaseInputToolStripCtrl.SetReferenceBuilding(SelectedDesignTab.Text)
                Else
                    MessageBox.Show("A design with this name already exists.", "Rename design", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsmDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TsmDelete.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' After removal SelectedDesignTab is read again for the toolbar, so it names whichever
            ' tab the removal left selected.
            If MessageBox.Show("Are you sure you wish to delete the current design?", "Delete design", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                RemoveDesign()
                Me.CaseInputToolStripCtrl.SetReferenceBuilding(SelectedDesignTab.Text)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsmDeleteOthers_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _
        TsmDeleteOthers.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            If MessageBox.Show("Are you sure you wish to delete all designs but this one?", "Delete other designs", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                RemoveOtherDesigns()

                Me.CaseInputToolStripCtrl.SetReferenceBuilding(SelectedDesignTab.Text)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsmHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmHelp.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            CommonMethods.GoToHelp("inputs.html#design-tabs")
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub DesignTabCtrl_ControlAdded(ByVal sender As [Object], ByVal e As ControlEventArgs) Handles DesignTabCtrl.ControlAdded
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))
            ' Adding or removing a tab page changes both the tooltips needed and the per-index
            ' reorder flags, so both are rebuilt each time.
            UpdateDesignTabTooltips()
            UpdateTabReorderArray()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub DesignTabCtrl_ControlRemoved(ByVal sender As [Object], ByVal e As ControlEventArgs) Handles DesignTabCtrl.ControlRemoved
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))
            UpdateDesignTabTooltips()
            UpdateTabReorderArray()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub DesignTabCtrl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DesignTabCtrl.MouseUp
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))
            ' A right-click first selects the tab under the pointer, found by hit-testing each tab
            ' rectangle, so the menu checks and later menu actions apply to that tab; the menu
            ' opens only when it holds any items.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                For idx As Integer = 0 To Me.DesignTabCtrl.TabCount - 1
                    If Me.DesignTabCtrl.GetTabRect(idx).Contains(e.Location) Then
                        If Not Me.DesignTabCtrl.TabPages(idx) Is SelectedDesignTab Then
                            SelectedDesignTab = Me.DesignTabCtrl.TabPages(idx)
                            DesignTabCtrl.SelectedIndex = idx
                        End If
                        PopulateContextMenuForTab(SelectedDesignTab)
                        If CtxMnuDesignOptions.Items.Count > 0 Then
                            CtxMnuDesignOptions.Show(DesignTabCtrl, e.Location, ToolStripDropDownDirection.BelowRight)
                        End If
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub DesignTabCtrl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DesignTabCtrl.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            SelectedDesignTab = CType(sender, MELTEBEX.BEopt.UICS.DraggableTabControl).SelectedTab
            ' During a drag reorder the option grid is not switched; instead each design's
            ' DisplayOrder and the PointNumber of the output point with the same name are set to
            ' the tab's new index.
            If Not SelectedDesignTab Is Nothing AndAlso Not DesignTabCtrl.isReorderingTabs Then
                OptionControl.CurrentDesign = SelectedDesignTab.Design
            End If

            'update the design's displayorder
            If DesignTabCtrl.isReorderingTabs Then
                ' Example: dragging D2 in front of D1 in [Existing, Reference, D1, D2] sets D2's
                ' order to 2 and D1's to 3, and renumbers their output points the same way.
                For i = 0 To DesignTabCtrl.TabPages.Count - 1
                    Dim designTab As DesignTabPage = DesignTabCtrl.TabPages(i)
                    designTab.Design.DisplayOrder = i

                    For Each op In Me.ParentCase.OutputPoints
                        If op.Name = designTab.Design.Name Then
                            op.PointNumber = i
                        End If
                    Next
                Next
                CaseInputToolStripCtrl.SetReferenceBuilding(SelectedDesignTab.Text)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    'added for the output design tab
    Public Sub CaseTab_Resize(sender As Object, e As EventArgs) Handles MyClass.Resize
        ' Every resize of the page recomputes all child positions.
        LayoutControls()
    End Sub

    Public Sub GeometryChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Events from any DrawingGeometry other than this case's own are ignored.
            If ParentCase Is Nothing Then
                Exit Sub
            End If

            If Not ParentCase.DwgGeo.Equals(DirectCast(sender, ObjLibVB.DrawingGeometry)) Then
                Exit Sub
            End If
            ' The handler is detached while DrawingGeometryXML is written, so if that assignment
            ' raises GeometryChanged it is not handled here a second time.
            RemoveHandler ParentCase.DwgGeo.GeometryChanged, AddressOf GeometryChangedHandler
            ParentCase.DwgGeo.DrawingGeometryXML = BEoptXML.CreateXMLFromGeometry(ParentCase.DwgGeo, ParentCase.ApplicationType = BEoptCase.ApplicationTypeEnum.Retrofit, False, Application.ProductVersion)
            AddHandler ParentCase.DwgGeo.GeometryChanged, AddressOf GeometryChangedHandler

            'Record change in the category visibility based on the new geometry
            If ParentCase.DwgGeo.DrawingGeometryXML <> ParentCase.DwgGeo.PriorDrawingGeometryXML Then
                ParentCase.DwgGeo.PriorDrawingGeometryXML = ParentCase.DwgGeo.DrawingGeometryXML
                ParentCase.DetermineCategoryVisibilityFromGeometry()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
            ' Removing and then adding leaves exactly one subscription whether or not the
            ' exception came while the handler was detached.
            RemoveHandler ParentCase.DwgGeo.GeometryChanged, AddressOf GeometryChangedHandler
            AddHandler ParentCase.DwgGeo.GeometryChanged, AddressOf GeometryChangedHandler
        End Try
    End Sub

    Private Sub DesignTabCtrl_Selecting(ByVal sender As Object, ByVal e As TabControlCancelEventArgs) Handles DesignTabCtrl.Selecting
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender) & CommonMethods.ToBEoptString(e))
            ' RemoveDesign stores the index of the tab that should follow the deleted one; the
            ' first Selecting event afterwards jumps there and clears the value.
            If _designTabNumToSelect > 0 Then
                Me.DesignTabControl.SelectTab(_designTabNumToSelect)
                _designTabNumToSelect = 0
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    '==========================================================
    'Private Methods
    '==========================================================
    Private Sub LoadDesigns(ByVal DesignToSelect As String)
        ' Tabs are matched to designs on type and name: stale tabs are removed, missing ones are
        ' inserted in a fixed order (existing building, reference, then the designs of the
        ' analysis mode), and a default tab is picked if none is selected. Tabs that still match
        ' are kept, not recreated.
        Me.DesignTabCtrl.SuspendLayout()
        Me.OptCtrl.SuspendLayout()

        'Clear "DesignToSelect" since it's getting handled below
        'Added condition to avoid infinite loop when selecting a new BEopt case
        If Not DesignToSelect Is Nothing And DesignToSelect <> "" Then Me.DesignTabCtrl.SelectedIndex = -1

        'Remove tabs that no longer are in design
        Dim tabsToRemove As IList(Of DesignTabPage) = New List(Of DesignTabPage)
        ' Tabs are gathered first and removed afterwards, so the For Each over TabPages never runs
        ' over a collection that is changing.
        For Each tab As DesignTabPage In Me.DesignTabCtrl.TabPages
            Dim tabPresent As Boolean = False
            For Each caseDesign As MELTEBEX.BEopt.ObjLibCS.BEoptDesign In ParentCase.Designs
                If tab.DesignType = caseDesign.DesignType AndAlso tab.Text = caseDesign.Name Then
                    tabPresent = True
                    Exit For
                End If
            Next
            If Not tabPresent Then
                tabsToRemove.Add(tab)
            End If
        Next
        For Each tab As DesignTabPage In tabsToRemove
            Me.RemoveDesignTab(tab.DesignType, tab.Text)
        Next
        ' For the AllExistingMFBlockAvg reference type the reference tab is dropped even when its
        ' design still exists, and the check further down keeps it from being added again.
        If ParentCase.ReferenceBuilding.Type = RefBldgType.AllExistingMFBlockAvg Then
            For i As Integer = Me.DesignTabCtrl.TabPages.Count - 1 To 0 Step -1
                With Me.DesignTabCtrl.TabPages(i)
                    If DirectCast(Me.DesignTabCtrl.TabPages(i), DesignTabPage).DesignType = ObjLibCS.BEoptDesign.DesignTypeEnum.ReferenceBuilding Then
                        Me.DesignTabCtrl.TabPages.RemoveAt(i)
                        Exit For
                    End If
                End With
            Next
        End If

        'Add new tabs
        Dim displayIndex As Integer = 0

        ' displayIndex counts every design slot in order whether its tab already existed or was
        ' just inserted, so a new tab lands at its design's place in that sequence. Example: with
        ' existing and reference tabs present in Design mode, D1 at DisplayOrder 0 and a new D2 at
        ' 1, D2 is inserted at index 3.
        Dim x As MELTEBEX.BEopt.ObjLibCS.BEoptDesign
        'Base (Existing Building)
        x = ParentCase.GetDesign(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ExistingBuilding)
        If Not x Is Nothing Then
            If Not HasDesignTab(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ExistingBuilding) Then
                AddDesignToTabCollection(design:=x, tabPos:=displayIndex, selectTab:=x.Name = DesignToSelect)
            End If
            displayIndex += 1
        End If

        'Base (Reference Tab)
        x = ParentCase.GetDesign(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ReferenceBuilding)

        If Not x Is Nothing AndAlso ParentCase.ReferenceBuilding.Type <> RefBldgType.AllExistingMFBlockAvg Then
            If Not HasDesignTab(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ReferenceBuilding) Then
                AddDesignToTabCollection(design:=x, tabPos:=displayIndex, selectTab:=x.Name = DesignToSelect)
            End If
            displayIndex += 1
        End If
        Select Case ParentCase.AnalysisModeID
            Case ObjLibCS.AnalysisModeEnum.Design
                'Designs
                For Each x In (From design In ParentCase.Designs Order By design.DisplayOrder)
                    If x.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal Then
                        If Not HasDesignTab(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal, x.Name) Then
                            AddDesignToTabCollection(design:=x, tabPos:=displayIndex, selectTab:=x.Name = DesignToSelect)
                        End If
                        displayIndex += 1
                    End If
                Next

            Case ObjLibCS.AnalysisModeEnum.Optimization
                'Base
                x = ParentCase.GetDesign(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Base)
                ' Base and Opt designs are fetched with GetDesign and used without a Nothing
                ' check, so in Optimization mode the case has to hold both; Param is handled the
                ' same way in Parametric mode.
                If Not HasDesignTab(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Base) Then
                    AddDesignToTabCollection(design:=x, tabPos:=displayIndex, selectTab:=x.Name = DesignToSelect)
                End If
                displayIndex += 1

                'Opt
                x = ParentCase.GetDesign(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Opt)
                If Not HasDesignTab(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Opt) Then
                    AddDesignToTabCollection(design:=x, tabPos:=displayIndex, selectTab:=x.Name = DesignToSelect)
                End If
                displayIndex += 1

            Case ObjLibCS.AnalysisModeEnum.Parametric
                'Param
                x = ParentCase.GetDesign(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Param)
                If Not HasDesignTab(MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Param) Then
                    AddDesignToTabCollection(design:=x, tabPos:=displayIndex, selectTab:=x.Name = DesignToSelect)
                End If
                displayIndex += 1
        End Select

        ' With no selected tab, as on first load, the first tab that is neither reference nor Base
        ' becomes selected and its design goes to the grid; if only such tabs exist, nothing is
        ' selected.
        If SelectedDesignTab Is Nothing Then
            For Each page As TabPage In Me.DesignTabCtrl.TabPages
                If CType(page, DesignTabPage).DesignType <> ObjLibCS.BEoptDesign.DesignTypeEnum.ReferenceBuilding AndAlso
                    CType(page, DesignTabPage).DesignType <> ObjLibCS.BEoptDesign.DesignTypeEnum.Base Then
                    SelectedDesignTab = page
                    CaseInputToolStripCtrl.SetReferenceBuilding("")
                    OptionControl.CurrentDesign = SelectedDesignTab.Design
                    Exit For
                End If
            Next
        End If

        Me.OptionControl.ResumeLayout()
        Me.DesignTabCtrl.ResumeLayout()
        UpdateDesignTabTooltips()

    End Sub

    ''' <summary>
    ''' The design is wrapped in a new DesignTabPage, appended when no tabPos is given or inserted
    ''' at tabPos otherwise. selectTab takes effect only with a tabPos, selecting the page at that
    ''' index and loading its design into the grid.
    ''' </summary>
    Private Sub AddDesignToTabCollection(ByVal design As ObjLibCS.BEoptDesign, Optional ByVal tabPos As Integer? = Nothing, Optional ByVal selectTab As Boolean = False)
        Dim tab As New DesignTabPage(design)
        If tabPos Is Nothing Then
            Me.DesignTabCtrl.TabPages.Add(tab)
        Else
            ' TabControl ignores TabPages.Insert until its window handle exists; reading Handle
            ' forces it to be created. Mono inserts without one, and there a handle made before
            ' this page has its own would stay outside the page's window, so it is not forced.
            Dim handle As System.IntPtr = If(CommonMethods.RunningOnUnix, IntPtr.Zero, Me.DesignTabCtrl.Handle)
            Me.DesignTabCtrl.TabPages.Insert(tabPos, tab)
        End If

        'Select New Tab for New Design
        If selectTab And Not tabPos Is Nothing Then
            SelectedDesignTab = Me.DesignTabCtrl.TabPages.Item(tabPos.Value)
            Me.OptionControl.CurrentDesign = SelectedDesignTab.Design
        End If
    End Sub

    ''' <summary>
    ''' The selected tab's page and design are renamed together and the case is marked dirty; the
    ''' first output point bearing the old name takes the new one, is saved and the chart views
    ''' refresh. A design with no output point only changes its name.
    ''' </summary>
    Private Sub RenameDesign(ByVal newDesignName As String)
        Dim tab As MELTEBEX.BEopt.UICS.DesignTabPage = Me.DesignTabCtrl.SelectedTab

        'Change name
        Dim oldDesignName As String = tab.Design.Name
        tab.Text = newDesignName
        tab.Design.Name = newDesignName
        tab.Refresh()

        'Mark case as dirty
        Me.ParentCase.IsDirty = True

        'Change output points
        For Each pt As MELTEBEX.BEopt.ObjLibCS.OutputPoint In Me.ParentCase.OutputPoints
            If pt.Name = oldDesignName Then
                pt.Name = newDesignName
                pt.Save(False)
                Me.OutputCtrl.RefreshSubViews()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when any tab has the given type and, if a name is given, that text. A VB string
    ''' compared with Nothing counts as empty, so an empty designName also matches any tab of the
    ''' type.
    ''' </summary>
    Private Function HasDesignTab(ByVal designType As MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum, Optional designName As String = Nothing) As Boolean
        For Each tab As DesignTabPage In Me.DesignTabControl.TabPages
            If tab.DesignType = designType Then
                If designName = Nothing OrElse tab.Text = designName Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Children are placed by hand from the page size: both toolbars at the top margin across the
    ''' full width, the tab row 20 high inset 15 on each side below the top area, the option grid
    ''' filling the rest, the site panel centred and the output view under its toolbar.
    ''' </summary>
    Private Sub LayoutControls()
        'Handle the case where we don't get completely constructed. 
        'This is probably a bug, but for now this is a work around
        If CaseHasOutputCtrl Is Nothing Then Exit Sub

        'The Site/geometry anchor of the geometry screen is positioned half way between
        'the top of the tab control and the bottom of the option control.
        'This method should not be called until all controls have been instantiated.
        'Hence the redundancy in the checking below. Needs further fixing somewhere else in the future.

        'This method lives in the CaseTabPage object, since it refers to
        'the ParentCase object and so that the new case tab object can use this function for localized layout.
        ' A page that is not shown reads every child as hidden, so there the case's output decides.
        Dim CaseHasOutputVisible As Integer = CaseHasOutputCtrl.Visible OrElse (Not Visible AndAlso _ParentCase.HasOutput)

        ' topHeight is the input toolbar height, plus the notice height when the notice counts as
        ' shown; it is read before the toolbar height is set to 25 below, so it uses whatever
        ' height the toolbar had already.
        Dim topHeight As Integer
        If CaseHasOutputVisible Then
            topHeight = CaseInputToolStripCtrl.Height + CaseHasOutputCtrl.Height
        Else
            topHeight = CaseInputToolStripCtrl.Height
        End If

        If Not CaseInputToolStripCtrl Is Nothing Then
            CaseInputToolStripCtrl.Width = Me.Width - Me.Margin.Left - Me.Margin.Right
            CaseInputToolStripCtrl.Height = 25
            CaseInputToolStripCtrl.Left = Me.Margin.Left
            CaseInputToolStripCtrl.Top = Me.Margin.Top
        End If

        If Not Me.CaseHasOutputLbl Is Nothing AndAlso Not Me.CaseHasOutputCtrl Is Nothing Then
            Me.CaseHasOutputLbl.Left = (Me.CaseHasOutputCtrl.Left + Me.CaseHasOutputCtrl.Width / 2) - Me.CaseHasOutputLbl.Width / 2
        End If

        If Not Me.DesignTabCtrl Is Nothing Then
            DesignTabCtrl.Width = Me.Width - Me.Margin.Left - Me.Margin.Right - 30
            DesignTabCtrl.Height = 20
            DesignTabCtrl.Left = Me.Margin.Left + 15
            DesignTabCtrl.Top = Me.Margin.Top + topHeight + 15
        End If

        ' Example with Width 1000, Height 600, zero margins, no notice and a 25-high toolbar: the
        ' tab row is 970 wide at Left 15, Top 40 and Bottom 60, and the option grid starts at 61
        ' and is 600 - 60 - 15 = 525 high.
        If Not Me.OptCtrl Is Nothing Then
            OptCtrl.Width = Me.Width - Me.Margin.Left - Me.Margin.Right - 30
            OptCtrl.Height = Me.Height - Me.DesignTabCtrl.Bottom - 15
            OptCtrl.Left = Me.Margin.Left + 15
            OptCtrl.Top = DesignTabCtrl.Bottom + 1
        End If

        If Not CaseOutputToolStripCtrl Is Nothing Then
            CaseOutputToolStripCtrl.Width = Me.Width - Me.Margin.Left - Me.Margin.Right
            CaseOutputToolStripCtrl.Height = 25
            CaseOutputToolStripCtrl.Left = Me.Margin.Left
            CaseOutputToolStripCtrl.Top = Me.Margin.Top
        End If

        ' SiteCtrl lays itself out for the page width first, because its resulting Width and
        ' Height are used to centre it: horizontally on the page and vertically on half of (tab
        ' row bottom + topHeight + page Bottom).
        If Not Me.SiteCtrl Is Nothing Then
            Me.SiteCtrl.LayoutControls(Me.Width)
            Me.SiteCtrl.Left = Me.Width / 2 - SiteCtrl.Width / 2
            Me.SiteCtrl.Top = (DesignTabCtrl.Bottom + topHeight + CInt(Me.Bottom)) / 2 - SiteCtrl.Height / 2
        End If

        If Not GeoCtrl Is Nothing Then
            ' The plan view's own has-output label follows ParentCase.HasOutput directly rather
            ' than the notice's visibility.
            GeoCtrl.PlanViewFrame.CaseHasOutputLabelVisible = ParentCase.HasOutput
            GeoCtrl.Resize()
        End If

        ' The output view fills the width and the height left after the output toolbar; its Top is
        ' not set here.
        If Not Me.OutputCtrl Is Nothing Then
            OutputCtrl.Width = Me.Width - Me.Margin.Left - Me.Margin.Right
            OutputCtrl.Height = Me.Height - Me.Margin.Top - Me.Margin.Bottom - CaseOutputToolStripCtrl.Height
        End If

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Starts file-generation runs for the selected output points after a confirmation dialog and
    ''' returns the reports folder RunMgr gives back, or an empty string when nothing is selected or
    ''' the dialog is cancelled. GenerateTimeseriesResults changes the dialog wording and goes
    ''' negated as the last argument of StartGenerateFileRuns.
    ''' </summary>
    Private Function GenerateFilesForOutputPoints(ByVal GenerateTimeseriesResults As Boolean) As String
        If ParentCase.NumberOfSelectedOutputPoints = 0 Then
            MessageBox.Show("You must select an output point.", "Timeseries Output", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return String.Empty
        End If
        Dim IncludeRefBldg As Boolean = False
        Dim RefBldgExists As Boolean = False
        Dim outputPointsToRun As IList(Of MELTEBEX.BEopt.ObjLibCS.OutputPoint) = New List(Of MELTEBEX.BEopt.ObjLibCS.OutputPoint)
        Dim selectedPoint As MELTEBEX.BEopt.ObjLibCS.OutputPoint
        For Each selectedPoint In ParentCase.OutputPoints
            If selectedPoint.IsSelected Then
                outputPointsToRun.Add(selectedPoint)
                If selectedPoint.IsRefBldg Then
                    RefBldgExists = True
                    IncludeRefBldg = True
                End If
            End If
        Next
        ' IncludeRefBldg ends True only when exactly one point is selected and it is a reference
        ' point: selecting only the reference gives True, selecting it plus one design gives
        ' False, and RefBldgExists is True in both.
        If outputPointsToRun.Count > 1 Then
            IncludeRefBldg = False
        End If

        ' The dialog receives a Nullable start year: the economics analysis period for retrofit
        ' cases and no value otherwise.
        Dim startYr? As Integer
        If ParentCase.ApplicationType = BEoptCase.ApplicationTypeEnum.Retrofit Then
            startYr = CInt(ParentCase.Economics.AnalysisPd)
        Else
            startYr = Nothing
        End If

        Dim analysisType As String = "Simulation Input Files"
        Dim analysisPrompt As String = "Are you sure you wish to generate simulation input files for the selected point(s)?"
        If GenerateTimeseriesResults Then
            analysisType = "Timeseries Output"
            analysisPrompt = "Are you sure you wish to generate timeseries output for the selected points? This will involve running additional simulations."
        End If

        Dim optionsOptions As New HourlyOutputDialog(analysisType,
                                                         analysisPrompt,
                                                         "Include reference building",
                                                         RefBldgExists,
                                                         Not IncludeRefBldg,
                                                         Me.Font,
                                                         startYr)

        If optionsOptions.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The dialog's checkbox then decides the reference point: a reference point missing
            ' from the list is put first when checked, or one in the list is removed when
            ' unchecked, and the loop stops after the first such change.
            For Each op As MELTEBEX.BEopt.ObjLibCS.OutputPoint In ParentCase.OutputPoints
                If op.IsRefBldg And Not outputPointsToRun.Contains(op) And optionsOptions.chkChoice1.Checked Then
                    outputPointsToRun.Insert(0, op)
                    Exit For
                ElseIf op.IsRefBldg And outputPointsToRun.Contains(op) And Not optionsOptions.chkChoice1.Checked Then
                    outputPointsToRun.Remove(op)
                    Exit For
                End If
            Next
            Dim analysisYear As Integer
            ' Retrofit cases take the year from the dialog's combo text converted to Int32; other
            ' cases use the economics analysis period.
            If ParentCase.ApplicationType = BEoptCase.ApplicationTypeEnum.Retrofit Then
                analysisYear = Convert.ToInt32(optionsOptions.cmb_AnalysisYear.Text)
            Else
                analysisYear = ParentCase.Economics.AnalysisPd
            End If

            Dim ReportsFolder As String = MELTEBEX.BEopt.ObjLibCS.RunMgr.StartGenerateFileRuns(ParentCase, analysisYear, Me.Parent.TabIndex, outputPointsToRun, Not GenerateTimeseriesResults)
            Return ReportsFolder
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Entry point for input files without timeseries simulations; returns the reports folder or an
    ''' empty string as GenerateFilesForOutputPoints does.
    ''' </summary>
    Public Function GenerateSimulationInputFiles() As String
        Return GenerateFilesForOutputPoints(False)
    End Function

    Public Sub RunTimeseriesOutputHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            ' The returned folder is not used by this handler.
            GenerateFilesForOutputPoints(True)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub ExportPointsClickedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))

            Dim newCase As MELTEBEX.BEopt.ObjLibCS.BEoptCase = ParentCase.ExportSelectedPoints

            RaiseEvent NewBEoptCaseObjectCreated(sender, e, newCase)

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first. ToolStrip, MenuStrip and DataGridView children go to the
    ''' main form's helpers, other containers are recursed into, and only controls with no children
    ''' are disabled or restored, so containers keep their own Enabled state and the exclusion lists
    ''' are checked on leaves alone.
    ''' </summary>
    Private Sub SetChildStatesForControl(ByVal ParentControl As Control,
                                         ByRef SetDisabled As Boolean,
                                         ByRef prevControlState As Dictionary(Of String, Boolean),
                                         ByVal ExcludeControlTypes As IList(Of String),
                                         ByVal ExcludeControlNames As IList(Of String),
                                         ByVal mainForm As BEopt_MainForm,
                                         Optional ByVal PrintDebug As Boolean = False)
        'DEBUG
        If PrintDebug = True Then
            ' With PrintDebug set, each visited control and its state before and after the change
            ' are written to the console.
            Console.WriteLine(ParentControl.Name)
        End If
        If ParentControl.Controls.Count > 0 Then
            For Each ctl As Control In ParentControl.Controls
                If TypeOf (ctl) Is ToolStrip Then
                    mainForm.SetChildStatesForToolStrip(ctl, SetDisabled, prevControlState, New List(Of String))
                ElseIf TypeOf (ctl) Is MenuStrip Then
                    mainForm.SetChildStatesForMenuStrip(ctl, SetDisabled, prevControlState)
                ElseIf TypeOf (ctl) Is DataGridView Then
                    mainForm.SetChildStatesForDataGridView(ctl, SetDisabled, prevControlState)
                Else
                    SetChildStatesForControl(ctl, SetDisabled, prevControlState, ExcludeControlTypes, ExcludeControlNames, mainForm, PrintDebug)
                End If
            Next
        Else
            'DEBUG
            If PrintDebug = True Then
                Console.WriteLine("1: " & ParentControl.GetType.ToString & ", " & ParentControl.Name & ": " & SetDisabled.ToString)
            End If
            ' A leaf whose full type name equals an excluded type, or whose name contains an
            ' excluded name, is left untouched.
            Dim controlType As String = ParentControl.GetType.ToString
            For Each ctlName In ExcludeControlTypes
                If controlType = ctlName Then Return
            Next
            Dim controlName As String = ParentControl.Name
            For Each ctlName In ExcludeControlNames
                If controlName.Contains(ctlName) Then Return
            Next
            ' Disabling records the current Enabled value under the handle text before clearing
            ' it; restoring uses the stored value, and a leaf with no entry is simply enabled.
            ' Reading Handle creates a window handle when the control has none yet.
            If SetDisabled = True Then
                prevControlState.Add(ParentControl.Handle.ToString, ParentControl.Enabled)
                ParentControl.Enabled = False
            Else
                If prevControlState.ContainsKey(ParentControl.Handle.ToString) Then
                    ParentControl.Enabled = prevControlState.Item(ParentControl.Handle.ToString)
                Else
                    ParentControl.Enabled = True
                End If
            End If
            'DEBUG
            If PrintDebug = True Then
                Console.WriteLine("2: " & ParentControl.GetType.ToString & ", " & ParentControl.Name & ": " & ParentControl.Enabled.ToString)
            End If

        End If
    End Sub

    ''' <summary>
    ''' One flag per tab, True for every tab that is not a Normal design, is handed to
    ''' DesignTabCtrl; [Existing, Reference, D1, D2] gives [True, True, False, False]. With no tabs
    ''' the array is empty.
    ''' </summary>
    Private Sub UpdateTabReorderArray()
        Dim preventTabPageToBeReordered(Me.DesignTabCtrl.TabCount - 1) As Boolean
        Dim i As Integer = 0
        For Each t As System.Windows.Forms.TabPage In Me.DesignTabCtrl.TabPages
            preventTabPageToBeReordered(i) = CType(t, DesignTabPage).DesignType <> ObjLibCS.BEoptDesign.DesignTypeEnum.Normal
            i += 1
        Next
        DesignTabCtrl.preventTabPageToBeReordered = preventTabPageToBeReordered
    End Sub

    ''' <summary>
    ''' Tooltip text depends only on the design type and is wrapped by SetToolTipTextWidth with 100
    ''' as the width argument; a tab of any other type keeps its current tooltip.
    ''' </summary>
    Private Sub UpdateDesignTabTooltips()
        For Each tab As MELTEBEX.BEopt.UICS.DesignTabPage In Me.DesignTabCtrl.TabPages
            Select Case tab.DesignType
                Case MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal
                    'Shortened up the warning
                    tab.ToolTipText = CommonMethods.SetToolTipTextWidth("User-specified design. Right-click to create, rename, or delete.", 100)
                Case MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ExistingBuilding
                    tab.ToolTipText = CommonMethods.SetToolTipTextWidth("The existing building. Its options are combined with options from the other tabs to calculate energy and costs over the analysis period.", 100)
                Case MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Opt
                    tab.ToolTipText = CommonMethods.SetToolTipTextWidth("Selected options are evaluated for optimization analysis.", 100)
                Case MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Param
                    tab.ToolTipText = CommonMethods.SetToolTipTextWidth("Selected options are evaluated for parametric analysis.", 100)
                Case MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ReferenceBuilding
                    tab.ToolTipText = CommonMethods.SetToolTipTextWidth("The reference affects energy savings and incremental costs on the output screen.", 100)
                Case MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Base
                    tab.ToolTipText = CommonMethods.SetToolTipTextWidth("The starting building for the optimization search technique.", 100)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Delete and Delete Others appear only in Design mode on a Normal tab when more than one
    ''' Normal design exists; otherwise they and the separator are hidden. The separator shows only
    ''' when Rename or New Design is already enabled, so CheckNewDesignEnabled and
    ''' CheckRenameEnabled have to run first.
    ''' </summary>
    Private Sub CheckDeleteEnabled(ByVal tab As MELTEBEX.BEopt.UICS.DesignTabPage)
        Select Case ParentCase.AnalysisModeID

            Case ObjLibCS.AnalysisModeEnum.Design
                'If there at 2 designs allow the current one to be deleted
                If ParentCase.Designs.Where(Function(des) des.DesignType = ObjLibCS.BEoptDesign.DesignTypeEnum.Normal).Select(Function(des) des).Count > 1 And tab.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal Then
                    If TsmRename.Enabled Or TsmNewDesign.Enabled Then Me.ToolStripSeparator1.Visible = True
                    TsmDelete.Enabled = True
                    TsmDelete.Visible = True
                    TsmDeleteOthers.Enabled = True
                    TsmDeleteOthers.Visible = True
                Else
                    ToolStripSeparator1.Visible = False
                    TsmDelete.Enabled = False
                    TsmDelete.Visible = False
                    TsmDeleteOthers.Enabled = False
                    TsmDeleteOthers.Visible = False
                End If

            Case ObjLibCS.AnalysisModeEnum.Parametric
                ToolStripSeparator1.Visible = False
                TsmDelete.Enabled = False
                TsmDelete.Visible = False
                TsmDeleteOthers.Enabled = False
                TsmDeleteOthers.Visible = False

            Case ObjLibCS.AnalysisModeEnum.Optimization
                ToolStripSeparator1.Visible = False
                TsmDelete.Enabled = False
                TsmDelete.Visible = False
                TsmDeleteOthers.Enabled = False
                TsmDeleteOthers.Visible = False

            Case Else
                ToolStripSeparator1.Visible = False
                TsmDelete.Enabled = False
                TsmDelete.Visible = False
                TsmDeleteOthers.Enabled = False
                TsmDeleteOthers.Visible = False
        End Select

        'Can't manipulate designs if outputs exist
        If ParentCase.HasOutput Then
            TsmDelete.Enabled = False
            TsmDeleteOthers.Enabled = False
            TsmNewDesign.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rename is offered only on Normal design tabs.
    ''' </summary>
    Private Sub CheckRenameEnabled(ByVal tab As MELTEBEX.BEopt.UICS.DesignTabPage)
        If tab.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal Then
            TsmRename.Enabled = True
            TsmRename.Visible = True
        Else
            TsmRename.Visible = False
            TsmRename.Enabled = False
        End If
    End Sub

    Private Sub CheckNewDesignEnabled(ByVal tab As MELTEBEX.BEopt.UICS.DesignTabPage)
        Select Case ParentCase.AnalysisModeID
            Case ObjLibCS.AnalysisModeEnum.Design
                ' New Design shows on a Normal tab only while the Normal-design count is below the
                ' MaxSelectedDesigns setting; with a limit of 10 and 10 Normal designs the item is
                ' hidden.
                If _ParentCase.Designs.Where(Function(design) design.DesignType = ObjLibCS.BEoptDesign.DesignTypeEnum.Normal).Select(Function(design) design).Count < MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns And tab.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.Normal Then
                    TsmNewDesign.Enabled = True
                    TsmNewDesign.Visible = True
                Else
                    TsmNewDesign.Enabled = False
                    TsmNewDesign.Visible = False
                End If
            Case ObjLibCS.AnalysisModeEnum.Optimization
                TsmNewDesign.Enabled = False
                TsmNewDesign.Visible = False
            Case ObjLibCS.AnalysisModeEnum.Parametric
                TsmNewDesign.Enabled = False
                TsmNewDesign.Visible = False
            Case Else
                TsmNewDesign.Enabled = False
                TsmNewDesign.Visible = False
        End Select
    End Sub

    Private Function IsUniqueDesignName(ByVal newDesignName As String) As Boolean
        For Each x As MELTEBEX.BEopt.ObjLibCS.BEoptDesign In ParentCase.Designs
            If x.Name.ToUpper() = newDesignName.ToUpper() Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub PopulateContextMenuForTab(ByVal tab As MELTEBEX.BEopt.UICS.DesignTabPage)
        ' Order matters: CheckDeleteEnabled reads the Enabled states these two calls leave behind.
        CheckNewDesignEnabled(tab)
        CheckRenameEnabled(tab)
        CheckDeleteEnabled(tab)
    End Sub

    ''' <summary>
    ''' The selected design is deleted from the case and its tab removed, then the first output
    ''' point with its name loses its database output and is removed. The tab to select next keeps
    ''' the same index when a tab follows, else the previous one: with four tabs, deleting index 1
    ''' keeps 1, deleting index 3 gives 2.
    ''' </summary>
    Private Sub RemoveDesign()
        Dim designTab As MELTEBEX.BEopt.UICS.DesignTabPage = Me.DesignTabCtrl.SelectedTab
        Dim selectedIndex As Integer = Me.DesignTabControl.SelectedIndex

        If selectedIndex + 1 <= Me.DesignTabCtrl.TabPages.Count - 1 Then
            _designTabNumToSelect = selectedIndex
        Else
            _designTabNumToSelect = selectedIndex - 1
        End If

        Dim designName As String = designTab.Design.Name
        Me.ParentCase.DeleteDesign(designTab.Design)
        Me.DesignTabCtrl.TabPages.Remove(designTab)
        ' Mono neither shows nor reports the tab that moves into the removed tab's place, so it is
        ' selected anew.
        If _designTabNumToSelect = selectedIndex Then Me.DesignTabCtrl.SelectedIndex = -1 : Me.DesignTabCtrl.SelectedIndex = selectedIndex
        Me.ParentCase.IsDirty = True
        For Each pt As ObjLibCS.OutputPoint In Me.ParentCase.OutputPoints
            If pt.Name = designName Then
                ' The loop exits right after Remove, so enumeration never continues over the
                ' changed OutputPoints collection.
                Me.ParentCase.OutputPoints.Remove(pt)
                Me.ParentCase.DeleteCaseDBOutputData(designName, True)
                Me.OutputCtrl.RefreshSubViews()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every tab except the existing-building tab, the reference tab and the current one is
    ''' deleted, walking from the last index down so removals never shift tabs not yet visited. Each
    ''' deleted design loses its first matching output point and database output, and the chart
    ''' views refresh once at the end if any point went.
    ''' </summary>
    Private Sub RemoveOtherDesigns()
        Dim tab As MELTEBEX.BEopt.UICS.DesignTabPage
        Dim pt As ObjLibCS.OutputPoint

        'Designs
        Dim pointsRemoved As Boolean = False
        Dim currentTab As TabPage = Me.DesignTabCtrl.SelectedTab
        For i As Integer = Me.DesignTabCtrl.TabCount - 1 To 0 Step -1
            tab = Me.DesignTabCtrl.TabPages.Item(i)
            If Not (tab.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ExistingBuilding Or tab.DesignType = MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum.ReferenceBuilding Or tab Is currentTab) Then
                'Handle the "reference building" case as well.
                Dim designName = tab.Design.Name
                Me.ParentCase.DeleteDesign(tab.Design)
                Me.DesignTabCtrl.TabPages.Remove(tab)
                For Each pt In Me.ParentCase.OutputPoints
                    If pt.Name = designName Then
                        Me.ParentCase.OutputPoints.Remove(pt)
                        Me.ParentCase.DeleteCaseDBOutputData(designName, True)
                        pointsRemoved = True
                        Exit For
                    End If
                Next
            End If
        Next
        If pointsRemoved Then Me.OutputCtrl.RefreshSubViews()
        Me.ParentCase.IsDirty = True
    End Sub

    ''' <summary>
    ''' Removes the first tab matching the type and, when given, the name, then exits at once
    ''' because the TabPages collection being enumerated has just changed. An empty or Nothing name
    ''' matches any tab of the type.
    ''' </summary>
    Private Sub RemoveDesignTab(ByVal designType As MELTEBEX.BEopt.ObjLibCS.BEoptDesign.DesignTypeEnum, Optional designName As String = Nothing)
        For Each tab As DesignTabPage In Me.DesignTabControl.TabPages
            If tab.DesignType = designType Then
                If designName = Nothing OrElse tab.Text = designName Then
                    Me.DesignTabControl.TabPages.Remove(tab)
                    Exit For
                End If
            End If
        Next
    End Sub

End Class
