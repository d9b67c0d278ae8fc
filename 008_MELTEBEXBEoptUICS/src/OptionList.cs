/*
 * A user control that shows one category's options as a single row of numbered cells: a
 * multi-column ListBox inside a panel, which the parent OptionTreeView slides sideways through
 * Shift. RefreshOptions rebuilds the cells from the category, and RefreshSelections copies the
 * design's selected flags onto them. Going the other way, user clicks are written back into the
 * current design's DesignOptions. _suspendListRefresh is set around every change the code makes to
 * the selection itself, so the SelectedIndexChanged handler does not treat it as user input. The
 * design is reached through Parent, so most members expect the control to sit inside an
 * OptionTreeView.
 */
using System;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    public class OptionList : UserControl
    {
        private bool _readOnly;
        private bool _suspendListRefresh;
        private System.ComponentModel.IContainer components;
        private ListBox lstOptionList;
        private Panel pnlOptionList;

        public Category Category { get; private set; }
        private readonly ToolTip t = new ToolTip();

        public OptionList(Category parentCategory, BEoptDesign design, System.Drawing.Font parentFont)
        {
            // The scale works out to 11/11 × 0.9 × 0.909 ≈ 0.818, so an 11-point parent font gives
            // about 9 points. It is set before InitializeComponent because that method assigns
            // this Font to the list.
            Font = new System.Drawing.Font(parentFont.FontFamily, parentFont.Size * 11f / 11f * 0.9f * 0.909f, System.Drawing.FontStyle.Regular);
            InitializeComponent();

            try
            {
                //Constructor.
                // Shown while the pointer rests, as long as a tooltip can stay: Mono takes the
                // delay as a timer's interval, which must be above 0.
                t.AutoPopDelay = short.MaxValue;
                // With a zero initial delay, the name set in MouseMove appears as soon as the
                // pointer reaches a new cell.
                t.InitialDelay = 0;
                t.ReshowDelay = 0;
                //Force the ToolTip text to be displayed whether or not the form is active.
                t.ShowAlways = true;

                lstOptionList.SuspendLayout();
                lstOptionList.AutoSize = false;
                lstOptionList.Padding = new Padding(0);
                lstOptionList.ResumeLayout();

                // Category must be set before RefreshOptions, which reads it. The design is passed
                // in because CurrentDesign goes through Parent, and Parent is not set yet during
                // construction.
                Category = parentCategory;
                RefreshOptions(design);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        public int TotalLabelWidth
        {
            get
            {
                // Holds the width last set by ResizeOptionLabels.
                return pnlOptionList.Width;
            }
        }

        public bool IsMultiSelect
        {
            set
            {
                SelectionMode selMode = value ? SelectionMode.MultiExtended : SelectionMode.One;
                if (lstOptionList.SelectionMode != selMode) { lstOptionList.SelectionMode = selMode; }
            }
        }

        public bool IsReadOnly
        {
            set
            {
                // Besides graying the text, the flag makes user selections revert in
                // SelectedIndexChanged and sends focus away from the list in GotFocus.
                _readOnly = value;
                if (_readOnly)
                {
                    lstOptionList.ForeColor = System.Drawing.SystemColors.GrayText;
                }
                else
                {
                    lstOptionList.ForeColor = System.Drawing.SystemColors.ControlText;
                }
            }
        }

        public void Shift(int PositionInPoints)
        {
            // Moves the panel left within the control. For example, Shift(24) places it at x =
            // -24, which hides the first two 12-wide columns.
            pnlOptionList.Left = -PositionInPoints;
        }

        public void ResizeOptionLabels()
        {
            // One ColumnWidth per option plus 2, which matches the designer's 56-wide list in a
            // 58-wide bordered panel. For example, 5 options give 5 × 12 + 2 = 62.
            pnlOptionList.Width = lstOptionList.Items.Count * lstOptionList.ColumnWidth + 2;
            lstOptionList.Width = pnlOptionList.Width;
        }
        
        public void SelectOption(ListBoxItem optionToSelect, bool selectOption)
        {
            // The design entry is matched by ID, and the loop stops at the first match whether or
            // not its flag changed.
            CurrentDesign.MassSelect = true;
            foreach (DesignOption opt in CurrentDesign.DesignOptions)
            {
                if (optionToSelect.Option.ID == opt.Option.ID)
                {
                    if (opt.Selected == true && selectOption == false)
                    {
                        opt.Selected = false;
                        break;
                    }
                    if (opt.Selected == false && selectOption == true)
                    {
                        opt.Selected = true;
                        break;
                    }
                    break;
                }
            }
            CurrentDesign.MassSelect = false;

            for (int i = 0; i < lstOptionList.Items.Count; i++)
            {
                // The casts to object force a reference comparison, so this needs the same Option
                // instance, unlike the ID match above.
                if ((object)((ListBoxItem)lstOptionList.Items[i]).Option == (object)optionToSelect.Option)
                {
                    // Without this flag, the change below would fire SelectedIndexChanged, which
                    // would rewrite the whole category from the list.
                    _suspendListRefresh = true;
                    if (selectOption)
                    {
                        if (!lstOptionList.SelectedIndices.Contains(i)) { lstOptionList.SelectedIndices.Add(i); }
                    }
                    else
                    {
                        if (lstOptionList.SelectedIndices.Contains(i)) { lstOptionList.SelectedIndices.Remove(i); }
                    }
                    _suspendListRefresh = false;
                    break;
                }
            }
        }

        public void RefreshOptions(BEoptDesign design)
        {
            lstOptionList.SuspendLayout();
            lstOptionList.Items.Clear();
            // Cells are numbered from 1 in the order AvailableOptionsForCategory returns them.
            int optionNumber = 1;
            foreach(Option opt in Category.AvailableOptionsForCategory(design, BEoptProject.ShowNonMeasureOptions))
            {
                ListBoxItem li = new ListBoxItem{OptionNumber = optionNumber, Option = opt};
                lstOptionList.Items.Add(li);
                optionNumber++;
            }
            ResizeOptionLabels();
            lstOptionList.ResumeLayout();
            // Items.Clear dropped all selections, so they are restored from the design.
            RefreshSelections(design);
        }

        /// <summary>
        /// A null design falls back to CurrentDesign, which needs a parent OptionTreeView. Items
        /// with no matching DesignOption, or whose DesignOption is not selected, stay unselected.
        /// </summary>
        public void RefreshSelections(BEoptDesign design = null)
        {
            _suspendListRefresh = true;
            lstOptionList.SelectedItems.Clear();
            int lstIndex = 0;
            foreach (ListBoxItem li in lstOptionList.Items)
            {
                foreach (DesignOption opt in (design ?? CurrentDesign).DesignOptions)
                {
                    if (opt.Option.ID == li.Option.ID)
                    {
                        if (opt.Selected)
                        {
                            lstOptionList.SelectedIndices.Add(lstIndex);
                        }
                        break;
                    }
                }
                lstIndex++;
            }
            _suspendListRefresh = false;
        }

        private void MouseDownHandler(System.Object sender, MouseEventArgs e)
        {
            // Pressing on the list makes this strip's category the tree's current node. If the
            // parent is not an OptionTreeView, the cast throws and the error is shown.
            UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

            try
            {
                OptionTreeView optionTree = (OptionTreeView) Parent;
                optionTree.SetCurrentNode(Category);
                optionTree.CurrentOptionStrip = this;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void LstOptionList_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                // Ignores changes made by SelectOption and RefreshSelections.
                if (_suspendListRefresh) { return; }
                // In read-only mode the user's click is undone by copying the design's state back
                // onto the list.
                if (_readOnly) { RefreshSelections(); return; }

                // Two passes: first clear every option in this category, then set those selected
                // in the list. The design then matches the list exactly for this category, and
                // options in other categories are left alone.
                CurrentDesign.MassSelect = true;
                foreach (DesignOption designOpt in CurrentDesign.DesignOptions)
                {
                    if (designOpt.Option.CategoryId == Category.ID)
                    {
                        designOpt.Selected = false;
                    }
                }
                foreach (DesignOption designOpt in CurrentDesign.DesignOptions)
                {
                    if (designOpt.Option.CategoryId == Category.ID)
                    {
                        foreach (ListBoxItem li in lstOptionList.SelectedItems)
                        {
                            if (li.Option.ID == designOpt.Option.ID)
                            {
                                designOpt.Selected = true;
                                break;
                            }
                        }
                    }
                }
                CurrentDesign.MassSelect = false;

                // After the write, the grid is refreshed and related categories are reset. If that
                // reset reports a change, the tree reloads its selections, and then the child
                // design is synchronized.
                OptionTreeView optionTree = Parent as OptionTreeView;
                if (ParentOptionControl != null)
                {
                    ParentOptionControl.RefreshGridSelections();
                    bool resetTreeView = ParentOptionControl.CurrentDesign.ResetRelatedCategoryProvideOptions(Category, false);
                    if (resetTreeView && optionTree != null) { optionTree.RefreshSelections(); }
                    CurrentDesign.SynchChildDesign(null);
                }
                if (optionTree != null) { optionTree.Focus(); }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void LstOptionList_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // IndexFromPoint returns -1 when the point is past the last cell, which the range
                // check skips. The tooltip is only set when the name differs, so moving within one
                // cell leaves it alone.
                int index = lstOptionList.IndexFromPoint(e.Location);
                if (index >= 0 && index < lstOptionList.Items.Count && t.GetToolTip(lstOptionList) != ((ListBoxItem)lstOptionList.Items[index]).Option.Name) { t.SetToolTip(lstOptionList, ((ListBoxItem)lstOptionList.Items[index]).Option.Name); }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void LstOptionList_GotFocus(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());

                // A read-only list hands focus to the panel, so the list does not keep keyboard
                // focus.
                if (_readOnly) { pnlOptionList.Focus(); }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private BEoptDesign CurrentDesign
        {
            get
            {
                return ParentOptionControl.CurrentDesign;
            }
        }

        private OptionControl ParentOptionControl
        {
            get
            {
                // Throws if Parent is not an OptionTreeView. Both CurrentDesign and the selection
                // handlers depend on this chain.
                OptionTreeView optionTree = (OptionTreeView) Parent;
                return optionTree.ParentOptionControl;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // The ToolTip is created in a field initializer rather than added to components, so it
            // is disposed here directly.
            t.Dispose();
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            lstOptionList = new ListBox();
            pnlOptionList = new Panel();
            pnlOptionList.SuspendLayout();
            SuspendLayout();
            // 
            // lstOptionList
            // 
            lstOptionList.BorderStyle = BorderStyle.None;
            lstOptionList.ColumnWidth = 12;
            lstOptionList.Font = Font;
            lstOptionList.FormattingEnabled = true;
            lstOptionList.IntegralHeight = false;
            lstOptionList.ItemHeight = 12;
            lstOptionList.Location = new System.Drawing.Point(0, 0);
            lstOptionList.Margin = new Padding(0);
            lstOptionList.MultiColumn = true;
            lstOptionList.Name = "lstOptionList";
            lstOptionList.SelectionMode = SelectionMode.MultiExtended;
            lstOptionList.Size = new System.Drawing.Size(56, 15);
            lstOptionList.TabIndex = 0;
            lstOptionList.TabStop = false;
            lstOptionList.SelectedIndexChanged += new EventHandler(LstOptionList_SelectedIndexChanged);
            lstOptionList.GotFocus += new EventHandler(LstOptionList_GotFocus);
            lstOptionList.MouseDown += new MouseEventHandler(MouseDownHandler);
            lstOptionList.MouseMove += new MouseEventHandler(LstOptionList_MouseMove);
            // 
            // pnlOptionList
            // 
            pnlOptionList.Anchor = AnchorStyles.None;
            pnlOptionList.BackColor = System.Drawing.SystemColors.Window;
            pnlOptionList.BorderStyle = BorderStyle.FixedSingle;
            pnlOptionList.Controls.Add(lstOptionList);
            pnlOptionList.ForeColor = System.Drawing.SystemColors.WindowText;
            pnlOptionList.Location = new System.Drawing.Point(0, 0);
            pnlOptionList.Margin = new Padding(0);
            pnlOptionList.Name = "pnlOptionList";
            pnlOptionList.Size = new System.Drawing.Size(58, 14);
            pnlOptionList.TabIndex = 1;
            // 
            // OptionList
            // 
            AutoScaleMode = AutoScaleMode.None;
            BackColor = System.Drawing.Color.FromArgb(239, 244, 252);
            Controls.Add(pnlOptionList);
            Margin = new Padding(0);
            Name = "OptionList";
            Size = new System.Drawing.Size(80, 16);
            pnlOptionList.ResumeLayout(false);
            ResumeLayout(false);
        }
    }

    public class ListBoxItem
    {
        public int OptionNumber { get; set; }
        public Option Option { get; set; }
        /// <summary>
        /// The ListBox displays this text in each cell.
        /// </summary>
        public override string ToString()
        {
            string s = OptionNumber.ToString();
            // Keeps the width at two characters. For example, 7 gives " 7", 42 gives "42", and 105
            // gives "05".
            if (OptionNumber >= 100) { s = OptionNumber.ToString().Substring(1); } //Only show the last 2 digits.
            return (s.Length == 1 ? " " : string.Empty) + s;
        }
    }
}
