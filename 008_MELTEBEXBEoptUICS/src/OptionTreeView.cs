/*
 * Shows option groups as top-level tree nodes and their categories as child nodes, and keeps an
 * OptionList control beside each category node; the text-draw handler positions each strip at
 * MaxNodeTextWidth on that node's row. PopulateNodes measures labels, builds or updates nodes and
 * strips, and then sizes the strips through CalcOptionControlWindowWidth, which also configures
 * the parent's horizontal scroll bar that HScrollOptionStrips follows. A strip is matched to its
 * node by comparing the category name, with each & doubled, to the node text. Expand and collapse
 * events record level-0 node texts in BEoptProject.ExpandedNodes and save them. Two suspend flags
 * stop those handlers, strip placement and selection tracking from reacting while nodes are
 * rebuilt or restored.
 */
using NLog;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.UICS
{
    [ToolboxBitmapAttribute(typeof(TreeView))]
    public class OptionTreeView : TreeView
    {
        #region Consts, Constructors etc.

        /// <summary>
        /// Windows message identifiers intercepted in WndProc: vertical scroll and background
        /// erase.
        /// </summary>
        private const int WM_VSCROLL = 277;
        private const int WM_ERASEBKGND = 0x14;
        /// <summary>
        /// Widest TotalLabelWidth of any strip, recomputed by PopulateNodes and RefreshOptions; it
        /// caps OptionStripBaseWidth and becomes the scroll bar maximum.
        /// </summary>
        private int _maxTotalLabelWidth;
        private int _optionStripBaseWidth;
        /// <summary>
        /// Set during PopulateNodes, ClearAllNodes and ResetNodeExpansionState so that the draw,
        /// expand and collapse handlers skip strip placement and ExpandedNodes bookkeeping while
        /// nodes are being rebuilt or restored.
        /// </summary>
        private bool _suspendExpandedNodesChanges;
        /// <summary>
        /// Set only during ResetNodeExpansionState, so that the selections made there do not
        /// overwrite ParentOptionControl.CurrentNode, the value being restored.
        /// </summary>
        private bool _suspendCurrentNodeSelection;

        private System.ComponentModel.IContainer components;
        private Timer tmrOptionScroll;
        public OptionControl ParentOptionControl
        {
            get
            {
                // Walks three levels up the parent chain and returns null until the control is
                // nested that deep; the cast throws if that ancestor is not an OptionControl.
                if (((Parent != null) && (Parent.Parent != null) && (Parent.Parent.Parent != null)))
                {
                    return (OptionControl)Parent.Parent.Parent;
                }
                return null;
            }
        }
        /// <summary>
        /// When true, OnResize skips width recalculation; PopulateNodes and ClearAllNodes hold it
        /// for their whole run.
        /// </summary>
        public bool SuspendResize { get; set; }
        /// <summary>
        /// Pixel x at which option strips start: the widest measured group or category name plus
        /// 60, set in PopulateNodes.
        /// </summary>
        public int MaxNodeTextWidth { get; set; }
        /// <summary>
        /// Strip of the most recently selected category node, set in the AfterSelect handler; it is
        /// null if no strip matches.
        /// </summary>
        public OptionList CurrentOptionStrip { get; set; }

        /// <summary>
        /// Font is set before InitializeComponent, which replaces it with a bold copy of itself.
        /// The control has no parent yet, so ParentOptionControl is null and PopulateNodes skips
        /// its strip shifting and scroll bar updates. Failures are shown to the user rather than
        /// thrown out of the constructor.
        /// </summary>
        public OptionTreeView(MELTEBEX.BEopt.ObjLibCS.BEoptDesign currentDesign, IList<MELTEBEX.BEopt.ObjLibCS.Category> visibleCategories, System.Drawing.Font parentFont)
        {
            Font = parentFont;
            InitializeComponent();

            try
            {
                PopulateNodes(currentDesign, visibleCategories);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }

        }

        #endregion

        #region Properties

        public MELTEBEX.BEopt.ObjLibCS.BEoptDesign CurrentDesign
        {
            get
            {
                return ParentOptionControl.CurrentDesign;
            }
        }

        public int HBarValue
        {
            get
            {
                // Current horizontal scroll offset, or 0 when there is no parent OptionControl.
                if (ParentOptionControl != null)
                {
                    return ParentOptionControl.HBar.Value;
                }
                return 0;
            }
        }

        public int OptionStripBaseWidth
        {
            get
            {
                return _optionStripBaseWidth;
            }
            set
            {
                // Clamps to the widest strip's label width: for example, value 500 with
                // _maxTotalLabelWidth 320 stores 320. The width is then applied to the strip of
                // each category node currently in the tree.
                _optionStripBaseWidth = (value > _maxTotalLabelWidth ? _maxTotalLabelWidth : value);
                foreach (TreeNode catNode in Nodes)
                {
                    foreach (TreeNode subcatNode in catNode.Nodes)
                    {
                        var strip = GetOptionStripForNode(subcatNode);
                        if (strip != null)
                        {
                            strip.Width = _optionStripBaseWidth;
                        }
                    }
                }
            }
        }

        public int MaxTotalLabelWidth
        {
            get
            {
                return _maxTotalLabelWidth;
            }
        }

        #endregion
        #region Methods

        //Returns true if the tree contains nodes that are not fully visible (i.e., it has a scroll bar)
        public bool IsVScrollBarVisible()
        {
            // Checks only group nodes and their direct children. A node counts as not fully shown
            // when its bottom is past the control height or its top is above zero.
            foreach (TreeNode node in Nodes)
            {
                if (node.Bounds.Bottom > Height || node.Bounds.Top < 0)
                {
                    return true;
                }
                foreach (TreeNode level1node in node.Nodes)
                {
                    if (level1node.Bounds.Bottom > Height || level1node.Bounds.Top < 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public void HScrollOptionStrips(int PositionInPoints)
        {
            // Shifts every OptionList child by the same offset inside one layout suspension,
            // whether the strip is visible or not, so all strips stay aligned.
            SuspendLayout();
            foreach (System.Windows.Forms.Control ctrl in Controls)
            {
                OptionList strip = ctrl as OptionList;
                if (strip != null)
                {
                    strip.Shift(PositionInPoints);
                }
            }
            ResumeLayout();
        }

        public void RefreshOptions()
        {
            SuspendLayout();
            // Reset before the loop so the maximum is rebuilt from the refreshed strips and not
            // kept from earlier contents.
            _maxTotalLabelWidth = 0;
            foreach (Control ctrl in Controls)
            {
                OptionList strip = ctrl as OptionList;
                if (strip != null)
                {
                    // Each strip takes the parent's multi-select and read-only modes before it
                    // refreshes against the parent's current design.
                    strip.IsMultiSelect = ParentOptionControl.IsMultiSelect;
                    strip.IsReadOnly = ParentOptionControl.ReadOnly;
                    strip.RefreshOptions(ParentOptionControl.CurrentDesign);
                    if (strip.TotalLabelWidth > _maxTotalLabelWidth)
                    {
                        _maxTotalLabelWidth = strip.TotalLabelWidth;
                    }
                }
            }
            ResumeLayout();
        }

        public void RefreshSelections()
        {
            foreach (Control ctrl in Controls)
            {
                OptionList strip = (ctrl as OptionList);
                if (strip != null)
                {
                    // Refreshes selections on every strip, hidden ones included.
                    strip.RefreshSelections(null);
                }
            }
        }

        public void SetCurrentNode(MELTEBEX.BEopt.ObjLibCS.Category cat)
        {
            foreach (TreeNode node in Nodes)
            {
                foreach (TreeNode subnode in node.Nodes)
                {
                    // Node texts store names with & doubled, so the category name is escaped the
                    // same way before comparing. Only child nodes are searched, the first match
                    // wins, and the selection is left unchanged if nothing matches.
                    if (subnode.Text == cat.Name.Replace("&", "&&"))
                    {
                        SelectedNode = subnode;
                        return;
                    }
                }
            }
        }

        public OptionList GetOptionStripForNode(TreeNode node)
        {
            // Linear scan over the child controls that compares each escaped category name with
            // node.Text; it returns the first match, or null.
            foreach (Control ctrl in Controls)
            {
                OptionList strip = (ctrl as OptionList);
                if (strip != null && strip.Category.Name.Replace("&", "&&") == node.Text)
                {
                    return strip;
                }
            }
            return null;
        }

        public void ResetReadOnly()
        {
            SuspendLayout();
            foreach (Control ctrl in Controls)
            {
                OptionList strip = (ctrl as OptionList);
                if (strip != null)
                {
                    // Copies the parent's read-only mode to every strip without refreshing its
                    // options.
                    strip.IsReadOnly = ParentOptionControl.ReadOnly;
                }
            }
            ResumeLayout();
        }

        #endregion

        #region Events

        /// <summary>
        /// Runs for every node paint because DrawMode is OwnerDrawText. Besides the default
        /// drawing, it moves each category's strip onto the row being painted, so strips follow
        /// scrolling and expansion as rows redraw. Nothing is drawn or placed here while
        /// _suspendExpandedNodesChanges is set.
        /// </summary>
        protected override void OnDrawNode(DrawTreeNodeEventArgs e)
        {
            base.OnDrawNode(e);
            try
            {
                //Add the following code to the default paint handler code.
                if (!_suspendExpandedNodesChanges)
                {
                    SuspendLayout();
                    e.DrawDefault = true;
                    // Mono's default drawing of a selected node gives it the highlight text colour
                    // but no highlight behind it, so the label vanishes: it is drawn here instead.
                    if (CommonMethods.RunningOnUnix && (e.State & TreeNodeStates.Selected) != 0)
                    {
                        e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds);
                        TextRenderer.DrawText(e.Graphics, e.Node.Text, e.Node.NodeFont ?? Font, e.Bounds, SystemColors.HighlightText, TextFormatFlags.VerticalCenter);
                        e.DrawDefault = false;
                    }

                    if (e.Node.Level > 0)
                    {
                        var strip = GetOptionStripForNode(e.Node);
                        if (strip != null)
                        {
                            // Strip x is the shared text column MaxNodeTextWidth and y is one
                            // pixel below the node top: a node at Y 40 puts its strip at
                            // (MaxNodeTextWidth, 41).
                            strip.Location = new System.Drawing.Point(MaxNodeTextWidth, e.Node.Bounds.Y + 1);
                            strip.Show();
                        }
                    }
                    ResumeLayout();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Selects a node only when the click lands on its text or, for category nodes, on the
        /// strip area to its right; clicks elsewhere on the row leave the selection unchanged.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent(e.ToBEoptString());
                base.OnMouseDown(e);

                //Get the node
                var node = GetNodeAt(e.X, e.Y);
                if (node == null)
                {
                    return;
                }
                Rectangle hitRect = node.Bounds;

                if (node.Level > 0)
                {
                    var optionList = GetOptionStripForNode(node);
                    int optionStripWidth;
                    if (optionList != null)
                    {
                        optionStripWidth = MaxNodeTextWidth + optionList.Width;
                    }
                    else
                    {
                        // Without a strip, the hit width is the control width, but at least
                        // MaxNodeTextWidth + 100.
                        optionStripWidth = (Width > MaxNodeTextWidth + 100 ? Width : MaxNodeTextWidth + 100);
                    }

                    //Increase hitRect to include OptionStrip
                    hitRect.Offset(optionStripWidth / 2, 0);
                    // Offsetting by half and then inflating by half on each side widens the
                    // rectangle by the full amount while keeping its left edge. For example,
                    // bounds X 20, width 80 and optionStripWidth 400: the offset gives X 220, and
                    // the inflate gives X 20, width 480.
                    hitRect = Rectangle.Inflate(hitRect, optionStripWidth / 2, 0);
                }

                if (hitRect.Contains(e.X, e.Y))
                {
                    SelectedNode = node;
                }

            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        protected override void OnAfterCollapse(TreeViewEventArgs e)
        {
            // Recolours node texts. Outside bulk operations it removes a collapsed group from
            // ExpandedNodes and hides its children's strips, since those rows are no longer shown;
            // the expansion state is saved even while suspended.
            try
            {
                UIEventLogger.LogUIEvent(e.ToBEoptString());
                base.OnAfterCollapse(e);
                SetTextColor();

                if (!_suspendExpandedNodesChanges)
                {
                    if (e.Node.Level == 0 && BEoptProject.ExpandedNodes.Contains(e.Node.Text))
                    {
                        BEoptProject.ExpandedNodes.Remove(e.Node.Text);
                    }

                    foreach (TreeNode node in e.Node.Nodes)
                    {
                        var optionList = GetOptionStripForNode(node);
                        if (optionList != null)
                        {
                            optionList.Visible = false;
                        }

                    }
                }
                BEoptProject.SaveExpandedNodeState();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        protected override void OnAfterExpand(TreeViewEventArgs e)
        {
            // Records a newly expanded group and selects its first child if nothing is selected.
            // It then hides strips whose rows are not fully in view and re-applies the horizontal
            // offset, leaving OnDrawNode to show strips again as rows paint.
            try
            {
                UIEventLogger.LogUIEvent(e.ToBEoptString());
                base.OnAfterExpand(e);
                if (!_suspendExpandedNodesChanges)
                {
                    if (e.Node.Level == 0 && !BEoptProject.ExpandedNodes.Contains(e.Node.Text))
                    {
                        BEoptProject.ExpandedNodes.Add(e.Node.Text);
                    }

                    if (SelectedNode == null)
                    {
                        SelectedNode = e.Node.FirstNode;
                        SelectedNode.EnsureVisible();
                    }

                    HideOptionStrips();
                    HScrollOptionStrips((ParentOptionControl != null && ParentOptionControl.HBar.Visible) ? ParentOptionControl.HBar.Value : 0);

                }
                BEoptProject.SaveExpandedNodeState();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        protected override void OnResize(EventArgs e)
        {
            // base runs first so the new size is in place; recalculation is skipped while
            // SuspendResize is set.
            base.OnResize(e);
            try
            {
                if (SuspendResize)
                {
                    return;
                }
                CalcOptionControlWindowWidth();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            // Hides strips only when the wheel can scroll the tree. That is downward while the
            // last row (the last group, or its last child if expanded) reaches the bottom edge, or
            // upward while the first group's top is at or above the top edge.
            try
            {
                UIEventLogger.LogUIEvent(e.ToBEoptString());
                base.OnMouseWheel(e);

                //Compare last node position with control height (used to decide if option strip should be hidden)
                if (
                    (e.Delta < 0 && !Nodes[Nodes.Count - 1].IsExpanded && Nodes[Nodes.Count - 1].Bounds.Bottom >= this.Height) ||
                    (e.Delta < 0 && Nodes[Nodes.Count - 1].IsExpanded && Nodes[Nodes.Count - 1].LastNode.Bounds.Bottom >= this.Height) ||
                    (e.Delta > 0 && Nodes[0].Bounds.Top <= 0)
                    )
                {
                    // The wheel delta widens the top margin: with delta 120 a row at Top -50 keeps
                    // its strip, while with delta -120 only rows with Top above 120 keep theirs.
                    HideOptionStrips(e.Delta);
                    this.Focus();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        [System.Diagnostics.DebuggerStepThrough]
        protected override void WndProc(ref Message m)
        {
            // Background-erase messages are not passed to base and return zero, so the default
            // erase does not run. A vertical scroll first hides strips whose rows are not fully in
            // view and then falls through to normal handling.
            switch (m.Msg)
            {
                case WM_ERASEBKGND:
                    m.Result = IntPtr.Zero;
                    break;
                case WM_VSCROLL:
                    //Hiding the option list here - ensures that they don't remain visible
                    HideOptionStrips(0);
                    goto default;
                default:
                    base.WndProc(ref m);
                    break;
            }
        }

        #endregion

        #region Private methods
        private void OptionTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Unless a restore is in progress, records the selection in
            // ParentOptionControl.CurrentNode as level||text and recolours texts. Selecting a
            // category picks its strip, refreshes the parent's grid options and shows the grid;
            // selecting a group hides the grid.
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                if (!_suspendCurrentNodeSelection)
                {
                    ParentOptionControl.CurrentNode = GetNodeTextAndLevel(e.Node);
                    SetTextColor();
                }
                if (ParentOptionControl != null)
                {
                    this.Refresh();
                }
                if (e.Node.Level > 0)
                {
                    CurrentOptionStrip = GetOptionStripForNode(e.Node);
                    ParentOptionControl?.RefreshGridOptions(null);

                    ParentOptionControl.SetGridVisibility(true);
                }
                else
                {
                    ParentOptionControl.SetGridVisibility(false);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        private void OptionTreeView_VisibleChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                if (Visible)
                {
                    SetTextColor();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Key format for CurrentNode: a level-1 node with text Roof gives 1||Roof.
        /// ResetNodeExpansionState matches saved selections against it.
        /// </summary>
        private string GetNodeTextAndLevel(TreeNode n)
        {
            return n.Level.ToString() + "||" + n.Text;
        }

        /// <summary>
        /// The selected node gets white text and every other group and category node black,
        /// recomputed over the whole two-level tree on each call.
        /// </summary>
        private void SetTextColor()
        {
            foreach (TreeNode catNode in Nodes)
            {
                foreach (TreeNode subcatNode in catNode.Nodes)
                {
                    if (subcatNode.IsSelected)
                    {
                        subcatNode.ForeColor = Color.White;
                    }
                    else
                    {
                        subcatNode.ForeColor = Color.Black;
                    }
                }
                if (catNode.IsSelected)
                {
                    catNode.ForeColor = Color.White;
                }
                else
                {
                    catNode.ForeColor = Color.Black;
                }
            }
        }

        /// <summary>
        /// Hides the strips of category rows that are not fully inside the visible area. A row
        /// keeps its strip only if its bottom is above the horizontal bar and its top is greater
        /// than -offset, so with offset 0 a row at Top 0 loses its strip. Without a parent
        /// OptionControl every strip is hidden, and nothing happens while the control is disposing.
        /// </summary>
        private void HideOptionStrips(int offset = 0)
        {
            if (!Disposing)
            {
                foreach (TreeNode catNode in Nodes)
                {
                    foreach (TreeNode subcatNode in catNode.Nodes)
                    {
                        //Hide strip in some conditions during this scroll operation
                        if (ParentOptionControl != null && subcatNode.Bounds.Bottom < (Height - ParentOptionControl.HBar.Height) && subcatNode.Bounds.Top > -offset)
                        {
                            continue;
                        }

                        var strip = GetOptionStripForNode(subcatNode);
                        if (strip != null)
                        {
                            strip.Visible = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Sizes strips to the space right of the text column and configures the parent's scroll
        /// bar. Example: Width 600, MaxNodeTextWidth 200 and a vertical scroll bar give 600-200-27
        /// = 373. With _maxTotalLabelWidth 500 the bar is shown with LargeChange 373, and Value is
        /// capped at 127 so the strip end stays reachable. Otherwise the bar is hidden and reset to
        /// Minimum.
        /// </summary>
        private void CalcOptionControlWindowWidth()
        {
            if (Nodes.Count == 0)
                return;

            //determine maximum option strip base width
            OptionStripBaseWidth = Width - MaxNodeTextWidth - (IsVScrollBarVisible() ? 27 : 10);

            //set horizontal bar LargeChange, if needed set all option strips to correct horizontal scroll position, and update hbar position if needed
            if (ParentOptionControl != null)
            {
                ParentOptionControl.HBar.LargeChange = OptionStripBaseWidth;
                if (_maxTotalLabelWidth > OptionStripBaseWidth)
                {
                    if (ParentOptionControl.HBar.Value > (_maxTotalLabelWidth - OptionStripBaseWidth))
                    {
                        ParentOptionControl.HBar.Value = _maxTotalLabelWidth - OptionStripBaseWidth;
                    }
                    if (!ParentOptionControl.HBar.Visible)
                    {
                        ParentOptionControl.HBar.Visible = true;
                    }
                }
                else
                {
                    if (ParentOptionControl.HBar.Visible)
                    {
                        ParentOptionControl.HBar.Visible = false;
                    }
                    ParentOptionControl.HBar.Value = ParentOptionControl.HBar.Minimum;
                }
                // Strips follow the bar only while it is visible; otherwise they are shifted back
                // to offset 0.
                HScrollOptionStrips(ParentOptionControl.HBar.Visible ? ParentOptionControl.HBar.Value : 0);
            }
        }

        #endregion

        #region Methods
        /// <summary>
        /// Builds the tree, or with isRefresh updates it in place, from BEoptProject.Groups
        /// filtered by visibleCategories; an empty list means every category is shown. Groups and
        /// categories are added in DisplayOrder. Both suspend flags are held until the final widths
        /// are computed, so the resize and draw handlers stay quiet.
        /// </summary>
        internal void PopulateNodes(MELTEBEX.BEopt.ObjLibCS.BEoptDesign currentDesign, IList<MELTEBEX.BEopt.ObjLibCS.Category> visibleCategories, bool isRefresh = false)
        {
            if (!isRefresh)
            {
                ClearAllNodes();
            }
            SuspendResize = true;
            _suspendExpandedNodesChanges = true;

            //Calculate maximum node text width
            MaxNodeTextWidth = 0;
            // The text column width is taken over all groups and visible categories, including
            // groups that end up with no visible category; every name is measured with the control
            // Font.
            using (Graphics g = CreateGraphics())
            {
                foreach (var group in BEoptProject.Groups)
                {
                    int newNodeTextWidth = (int)g.MeasureString(group.Name, Font).Width;
                    if (MaxNodeTextWidth < newNodeTextWidth)
                    {
                        MaxNodeTextWidth = newNodeTextWidth;
                    }
                    foreach (var cat in group.Categories)
                    {
                        if ((visibleCategories.Count == 0) || visibleCategories.Contains(cat))
                        {
                            newNodeTextWidth = (int)g.MeasureString(cat.Name, Font).Width;
                            if (MaxNodeTextWidth < newNodeTextWidth)
                            {
                                MaxNodeTextWidth = newNodeTextWidth;
                            }
                        }
                    }
                }
            }
            MaxNodeTextWidth += 60; //Create space between node and option strip

            //Limit mininum width of control
            MinimumSize = new Size(MaxNodeTextWidth + 100, 100);

            //Create nodes for each category
            _maxTotalLabelWidth = 0;
            // Regular-weight copy of the bold tree font, shared by all new category nodes, so
            // categories show unbolded under bold group nodes.
            Font newFont = new Font(Font.FontFamily, Font.Size, FontStyle.Regular);
            {
                //Create nodes
                foreach (var group in BEoptProject.Groups.OrderBy(g => g.DisplayOrder).ToList())
                {
                    //Determine if node/strips need to be shown
                    TreeNode topLevelNode = null;
                    // A new group node is made on a full build, or on refresh when no node has the
                    // group's key; otherwise the existing node is found by key and reused.
                    if (!isRefresh || !Nodes.ContainsKey(group.Name))
                    {
                        topLevelNode = new TreeNode(group.Name.Replace("&", "&&"))
                        {
                            Tag = group,
                            Name = group.Name,
                            NodeFont = Font
                        };
                    }
                    else
                    {
                        topLevelNode = Nodes.Find(group.Name, true)[0];
                    }
                    // i counts every category in display order, visible or not, and serves as the
                    // insert position for new child nodes.
                    int i = 0;
                    bool hasVisibleNode = false;

                    //Create subnodes and OptionLists
                    foreach (var cat in group.Categories.OrderBy(c => c.DisplayOrder).ToList())
                    {
                        //Determine if node/strip need to be shown
                        if ((visibleCategories.Count == 0) || visibleCategories.Contains(cat))
                        {
                            hasVisibleNode = true;

                            //Add node and strip if node is new
                            if (!topLevelNode.Nodes.ContainsKey(cat.Name))
                            {
                                //Make a new node
                                TreeNode subNode = new TreeNode(cat.Name.Replace("&", "&&"))
                                {
                                    Name = cat.Name,
                                    Tag = cat,
                                    NodeFont = newFont
                                };
                                topLevelNode.Nodes.Insert(i, subNode);

                                //Make a new option list for each catgory
                                var strip = new OptionList(cat, currentDesign, Font)
                                {
                                    Name = cat.Name
                                };
                                // A new strip gets its labels sized and is shifted to the current
                                // horizontal offset so it lines up with the existing strips.
                                strip.ResizeOptionLabels();
                                if (ParentOptionControl != null)
                                {
                                    strip.Shift(ParentOptionControl.HBar.Visible ? ParentOptionControl.HBar.Value : 0);
                                }
                                if (!Controls.Contains(strip))
                                {
                                    // Added hidden; OnDrawNode shows it when its row is painted.
                                    strip.Visible = false;
                                    Controls.Add(strip);
                                }
                            }
                        }
                        else if (topLevelNode.Nodes.ContainsKey(cat.Name))
                        {
                            // A category that is no longer visible loses both its node and its
                            // strip, found through the shared key cat.Name.
                            topLevelNode.Nodes.RemoveByKey(cat.Name);
                            Controls.RemoveByKey(cat.Name);
                        }
                        i++;
                    }

                    //Add or remove nodes
                    if (!isRefresh)
                    {
                        if (hasVisibleNode)
                        {
                            this.Nodes.Add(topLevelNode);
                        }
                    }
                    else if (!hasVisibleNode)
                    {
                        if (this.Nodes.Contains(topLevelNode))
                        {
                            this.Nodes.Remove(topLevelNode);
                        }
                    }
                    else if (!this.Nodes.Contains(topLevelNode))
                    {
                        this.Nodes.Add(topLevelNode);
                    }
                }
            }

            //Get max option strip width
            foreach (Control ctrl in Controls)
            {
                OptionList strip = (ctrl as OptionList);
                // Widest strip across all children, new and existing, which becomes the clamp for
                // OptionStripBaseWidth and the bar maximum.
                if (strip != null && (strip.TotalLabelWidth > _maxTotalLabelWidth))
                {
                    _maxTotalLabelWidth = strip.TotalLabelWidth;
                }
            }

            //Calc base width for option strips
            CalcOptionControlWindowWidth();

            // Handlers are re-enabled only after the widths have been computed.
            _suspendExpandedNodesChanges = false;
            SuspendResize = false;

            if (isRefresh)
            {
                ParentOptionControl.Refresh();
            }

            if (ParentOptionControl != null && ParentOptionControl.HBar != null)
            {
                // Scroll range covers the widest strip's label width.
                ParentOptionControl.HBar.Maximum = MaxTotalLabelWidth;
            }
        }

        /// <summary>
        /// Restores expansion, the top row and the selection from saved project state. Both suspend
        /// flags are set, so the expand and select calls here change neither ExpandedNodes nor
        /// CurrentNode.
        /// </summary>
        internal void ResetNodeExpansionState(string topNode)
        {
            this.SuspendLayout();
            _suspendCurrentNodeSelection = true;
            _suspendExpandedNodesChanges = true;

            //reset expanded nodes to value in project as written to xml
            ExpandAll();
            // ExpandAll followed by CollapseAll leaves every node collapsed before only the
            // recorded groups, matched by text, are expanded again.
            CollapseAll();
            foreach (string toExpand in BEoptProject.ExpandedNodes)
            {
                foreach (TreeNode node in Nodes)
                {
                    if (node.Text == toExpand)
                    {
                        node.Expand();
                        break;
                    }
                }
            }

            //reset top node to value in xml
            foreach (TreeNode node in this.Nodes)
            {
                // Searches each group and then its children for the saved top-row text, stopping
                // at the first match.
                if (node.Text == topNode)
                {
                    TopNode = node;
                    break;
                }
                foreach (TreeNode subnode in node.Nodes)
                {
                    if (subnode.Text == topNode)
                    {
                        TopNode = subnode;
                        break;
                    }
                }
                if (TopNode.Text == topNode)
                {
                    break;
                }
            }

            //It is possible that the "currentNode" is found where its actual path does not contain its
            //parent. For example, the current node might be a level-1 node, but that level-1 node may
            //not be  found within its parent level-0 node.
            SelectedNode = null;
            foreach (TreeNode node in this.Nodes)
            {

                // Matches the saved level||text key against each group and then its children. If
                // nothing matches, selection falls back to the first child of the first expanded
                // group, then to the first child of the first group.
                if (GetNodeTextAndLevel(node) == ParentOptionControl.CurrentNode)
                {
                    SelectedNode = node;
                    break;
                }
                foreach (TreeNode subnode in node.Nodes)
                {
                    if (GetNodeTextAndLevel(subnode) == ParentOptionControl.CurrentNode)
                    {
                        SelectedNode = subnode;
                        break;
                    }
                }
                if (SelectedNode != null)
                {
                    break;
                }
            }

            //If we haven't found a valid node yet, pick the first expanded node and subnode
            if (SelectedNode == null)
            {
                foreach (TreeNode node in this.Nodes)
                {
                    if (node.Level == 0 && node.IsExpanded)
                    {
                        SelectedNode = node.FirstNode;
                        break;
                    }
                }
            }

            //If we still haven't found a valid node yet, pick the first subnode
            if (SelectedNode == null)
            {
                foreach (TreeNode node in this.Nodes)
                {
                    if (node.Level == 0)
                    {
                        SelectedNode = node.FirstNode;
                        break;
                    }
                }
            }

            // Strips are hidden and re-shifted below only after the selection is scrolled into
            // view and the flags are cleared.
            SelectedNode?.EnsureVisible();

            _suspendExpandedNodesChanges = false;
            _suspendCurrentNodeSelection = false;
            HideOptionStrips();
            HScrollOptionStrips((ParentOptionControl != null && ParentOptionControl.HBar.Visible) ? ParentOptionControl.HBar.Value : 0);
            this.ResumeLayout();
        }

        /// <summary>
        /// Disposes every child control from the last index down, because a disposed control leaves
        /// its parent's collection. The nodes are then cleared inside BeginUpdate/EndUpdate while
        /// both suspend flags are held.
        /// </summary>
        internal void ClearAllNodes()
        {
            SuspendResize = true;
            _suspendExpandedNodesChanges = true;
            this.SuspendLayout();
            this.BeginUpdate();
            for (int i = this.Controls.Count - 1; i >= 0; --i)
            {
                this.Controls[i].Dispose();
            }
            this.Nodes.Clear();
            this.EndUpdate();
            this.ResumeLayout();
            _suspendExpandedNodesChanges = false;
            SuspendResize = false;
        }

        #endregion

        /// <summary>
        /// Context-menu Help item opens the options-input section of the help.
        /// </summary>
        private void TsmHelp_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                CommonMethods.GoToHelp("inputs.html#options-input-screen");
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Releases the designer container, which owns the timer and the context menu.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Context menu with a single Help item, attached to the tree in InitializeComponent.
        /// </summary>
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem tsmHelp;

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tmrOptionScroll = new System.Windows.Forms.Timer(this.components);
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmHelp});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(107, 26);
            // 
            // tsmHelp
            // 
            this.tsmHelp.Name = "tsmHelp";
            this.tsmHelp.Size = new System.Drawing.Size(106, 22);
            this.tsmHelp.Text = "Help";
            this.tsmHelp.Click += new System.EventHandler(this.TsmHelp_Click);
            // 
            // OptionTreeView
            // 
            this.BackColor = System.Drawing.Color.AliceBlue;
            this.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.ContextMenuStrip = this.contextMenuStrip1;
            this.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText;
            this.Font = new System.Drawing.Font(this.Font.FontFamily, this.Font.Size, System.Drawing.FontStyle.Bold);
            this.HideSelection = false;
            this.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.OptionTreeView_AfterSelect);
            this.VisibleChanged += new System.EventHandler(this.OptionTreeView_VisibleChanged);
            this.contextMenuStrip1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
