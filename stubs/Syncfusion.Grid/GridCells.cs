// Stand-in for the Syncfusion Windows Forms grid: cell models, renderers, cell buttons and the current cell.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Syncfusion.Windows.Forms;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModel
    {
        internal readonly GridControlBase Grid;
        internal GridModel(GridControlBase grid) { Grid = grid; }
        public GridModelOptions Options { get; } = new GridModelOptions();
    }

    public class GridModelOptions
    {
        public MouseButtons SelectCellsMouseButtonsMask { get; set; } = MouseButtons.Left | MouseButtons.Right;
    }

    public class GridProperties
    {
        public Color BackgroundColor { get; set; } = SystemColors.AppWorkspace;
    }

    public static class GridCursors
    {
        // Shown over the row-header column.
        public static Cursor SelectRowCursor { get; set; } = Cursors.Hand;
    }

    public static class GridUtil
    {
        public static Rectangle CenterInRect(Rectangle r, Size s) =>
            new Rectangle(r.Left + (r.Width - s.Width) / 2, r.Top + (r.Height - s.Height) / 2, s.Width, s.Height);
    }

    public class GridOriginalTextBoxControl : TextBox { }

    public class GridCellModelCollection
    {
        readonly Dictionary<string, GridCellModelBase> map = new Dictionary<string, GridCellModelBase>();
        /// <summary>
        /// Only three cell types are registered here. Syncfusion's grid also has many built-in
        /// types, such as "CheckBox" and "PushButton". A cell set to a type that is not registered
        /// gets a null model from the indexer, so RendererFor in the grid draws it as a static text
        /// cell.
        /// </summary>
        internal GridCellModelCollection(GridModel model)
        {
            map["Static"] = new GridCellModelBase(model);
            map["TextBox"] = new GridTextBoxCellModel(model);
            map["ComboBox"] = new GridComboBoxCellModel(model);
        }
        public void Add(string name, GridCellModelBase model) => map[name] = model;
        public GridCellModelBase this[string name] => map.TryGetValue(name, out var m) ? m : null;
    }

    // The model of a static cell: text and image, no editor.
    public class GridCellModelBase
    {
        internal readonly GridModel Model;
        protected internal GridCellModelBase(GridModel grid) { Model = grid; }

        public virtual GridCellRendererBase CreateRenderer(GridControlBase control) => new GridCellRendererBase(control, this);

        internal Size QueryPreferredClientSize(Graphics g, int row, int col, GridStyleInfo style, GridQueryBounds qb) =>
            OnQueryPrefferedClientSize(g, row, col, style, qb);

        // Text size (wrapped to the column for a height query) plus a square image as high as the font.
        protected virtual Size OnQueryPrefferedClientSize(Graphics g, int rowIndex, int colIndex, GridStyleInfo style, GridQueryBounds queryBounds)
        {
            var grid = Model.Grid;
            var font = style.Font?.Font ?? grid.Font;
            var m = style.TextMargins;
            int img = style.ImageList != null && style.ImageIndex >= 0 ? font.Height + 2 : 0;
            SizeF t = queryBounds == GridQueryBounds.Height && style.WrapText
                ? g.MeasureString(style.Text, font, Math.Max(1, grid.ColWidths[colIndex] - m.Left - m.Right - 4 - img))
                : g.MeasureString(style.Text, font);
            return new Size((int)Math.Ceiling(t.Width) + img, Math.Max((int)Math.Ceiling(t.Height), font.Height));
        }
    }

    public class GridTextBoxCellModel : GridCellModelBase
    {
        public GridTextBoxCellModel(GridModel grid) : base(grid) { }
        public override GridCellRendererBase CreateRenderer(GridControlBase control) => new GridTextBoxCellRenderer(control, this);
    }

    /// <summary>
    /// A combo-box cell here has no drop-down button. The list opens when the cell starts editing
    /// or when its text box is clicked, and a click on a list item closes it. In Syncfusion, a
    /// combo-box cell has a drop-down button at its right edge.
    /// </summary>
    public class GridComboBoxCellModel : GridTextBoxCellModel
    {
        public GridComboBoxCellModel(GridModel grid) : base(grid) { }
        // A double click on the editor steps to the next choice.
        public bool AllowDoubleClickChangeSelectedIndex { get; set; } = true;
    }

    public class GridCellRendererBase
    {
        internal readonly List<GridCellButton> Buttons = new List<GridCellButton>();
        internal readonly GridCellModelBase Model;
        protected internal GridCellRendererBase(GridControlBase grid, GridCellModelBase cellModel) { Grid = grid; Model = cellModel; }

        public GridControlBase Grid { get; }
        // The editing control, or null for a cell that is not edited.
        public Control Control { get; protected set; }
        public Rectangle GetCellBoundsCore(int rowIndex, int colIndex) => Grid.CellRect(rowIndex, colIndex);
        public virtual void OnPrepareViewStyleInfo(GridPrepareViewStyleInfoEventArgs e) { }
        protected void AddButton(GridCellButton button) => Buttons.Add(button);

        // Square buttons from the right edge; the text gets the rest.
        protected virtual Rectangle OnLayout(int rowIndex, int colIndex, GridStyleInfo style, Rectangle innerBounds, Rectangle[] buttonsBounds)
        {
            int x = innerBounds.Right;
            for (int i = buttonsBounds.Length - 1; i >= 0; i--)
                buttonsBounds[i] = new Rectangle(x -= innerBounds.Height, innerBounds.Top, innerBounds.Height, innerBounds.Height);
            return Rectangle.FromLTRB(innerBounds.Left, innerBounds.Top, x, innerBounds.Bottom);
        }

        // Lays out the buttons of a cell whose buttons show; returns the text area.
        internal Rectangle Layout(int r, int c, GridStyleInfo s, Rectangle bounds, out Rectangle[] bb)
        {
            var inner = Rectangle.Inflate(bounds, -1, -1);
            bb = new Rectangle[Buttons.Count];
            return Buttons.Count > 0 && Grid.ButtonsShown(r, s) ? OnLayout(r, c, s, inner, bb) : inner;
        }

        internal void Draw(Graphics g, Rectangle bounds, int r, int c, GridStyleInfo s)
        {
            using (var b = new SolidBrush(s.Interior?.Color ?? SystemColors.Window)) g.FillRectangle(b, bounds);
            var inner = Layout(r, c, s, bounds, out var bb);
            var m = s.TextMargins;
            var tr = Rectangle.FromLTRB(inner.Left + m.Left, inner.Top + m.Top, inner.Right - m.Right, inner.Bottom - m.Bottom);
            string text = s.Text;
            if (text.Length == 0 && (r == 0 && c > 0 && Grid.NumberedColHeaders || c == 0 && r > 0 && Grid.NumberedRowHeaders))
                text = (r == 0 ? c : r).ToString();
            if (s.ImageList != null && s.ImageIndex >= 0 && s.ImageIndex < s.ImageList.Images.Count)
            {
                // Stretched to the text height, centred when there is no text, else left of it.
                int side = Math.Max(0, Math.Min(tr.Height, tr.Width));
                int x = text.Length == 0 ? tr.Left + (tr.Width - side) / 2 : tr.Left;
                g.DrawImage(s.ImageList.Images[s.ImageIndex], new Rectangle(x, tr.Top + (tr.Height - side) / 2, side, side));
                if (text.Length > 0) tr = Rectangle.FromLTRB(tr.Left + side + 2, tr.Top, tr.Right, tr.Bottom);
            }
            var color = !Grid.Enabled && Grid.ShowDisabledGridAsGray ? SystemColors.GrayText : s.TextColor.IsEmpty ? Grid.ForeColor : s.TextColor;
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center })
            using (var br = new SolidBrush(color))
            {
                sf.Alignment = s.HorizontalAlignment == GridHorizontalAlignment.Right ? StringAlignment.Far
                    : s.HorizontalAlignment == GridHorizontalAlignment.Center ? StringAlignment.Center : StringAlignment.Near;
                if (!s.WrapText) sf.FormatFlags |= StringFormatFlags.NoWrap;
                g.DrawString(text, s.Font?.Font ?? Grid.Font, br, tr, sf);
            }
            for (int i = 0; i < bb.Length && Grid.ButtonsShown(r, s); i++)
            {
                Buttons[i].Bounds = bb[i];
                Buttons[i].Draw(g, r, c, Grid.CurrentCell.HasCurrentCellAt(r, c), s);
            }
            // Grid lines on the right and bottom, then any solid border the style sets.
            if (Grid.DefaultGridBorderStyle == GridBorderStyle.Solid) { Line(g, null, bounds, 'R'); Line(g, null, bounds, 'B'); }
            var bi = s.Borders;
            Line(g, bi.Left, bounds, 'L'); Line(g, bi.Top, bounds, 'T'); Line(g, bi.Right, bounds, 'R'); Line(g, bi.Bottom, bounds, 'B');
        }

        void Line(Graphics g, GridBorder border, Rectangle b, char side)
        {
            if (border != null && border.Style != GridBorderStyle.Solid) return;
            using (var p = new Pen(border == null || border.Color.IsEmpty ? Grid.GridLineColor : border.Color))
            {
                int l = b.Left, t = b.Top, r = b.Right - 1, bo = b.Bottom - 1;
                if (side == 'L') g.DrawLine(p, l, t, l, bo);
                else if (side == 'T') g.DrawLine(p, l, t, r, t);
                else if (side == 'R') g.DrawLine(p, r, t, r, bo);
                else g.DrawLine(p, l, bo, r, bo);
            }
        }
    }

    // Edits the cell in a text box laid over it; a combo-box cell also drops down its choice list.
    public class GridTextBoxCellRenderer : GridCellRendererBase
    {
        public GridTextBoxCellRenderer(GridControlBase grid, GridTextBoxCellModel cellModel) : base(grid, cellModel)
        {
            var ed = new GridOriginalTextBoxControl { Visible = false, BorderStyle = BorderStyle.None };
            Control = ed;
            grid.Controls.Add(ed);
            var cc = grid.CurrentCell;
            ed.TextChanged += (s, e) => cc.EditorTextChanged();
            ed.MouseDown += (s, e) => cc.ToggleDropDown();
            ed.DoubleClick += (s, e) => cc.NextChoice();
            ed.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) cc.Deactivate(false);
                else if (e.KeyCode == Keys.Escape) cc.Deactivate(true);
                grid.RaiseKey(e, true);
            };
            ed.KeyUp += (s, e) => grid.RaiseKey(e, false);
        }
    }

    public class GridCellButton
    {
        readonly GridCellRendererBase owner;
        public GridCellButton(GridCellRendererBase control) { owner = control; }

        public Rectangle Bounds { get; internal set; }
        public GridControlBase Grid => owner.Grid;
        public bool IsHovering(int rowIndex, int colIndex) => Grid.Hover == (this, rowIndex, colIndex);
        public bool IsMouseDown(int rowIndex, int colIndex) => Grid.Pushed == (this, rowIndex, colIndex);

        public virtual void Draw(Graphics g, int rowIndex, int colIndex, bool bActive, GridStyleInfo style) =>
            DrawButton(g, Bounds, IsMouseDown(rowIndex, colIndex) ? ButtonState.Pushed : ButtonState.Normal, style);

        protected void DrawButton(Graphics g, Rectangle rect, ButtonState state, GridStyleInfo style)
        {
            if (rect.Width > 0 && rect.Height > 0) ControlPaint.DrawButton(g, rect, state);
        }
    }

    public class GridCurrentCell
    {
        readonly GridControlBase grid;
        GridOriginalTextBoxControl editor;
        ListBox list;
        StringCollection choices;
        bool quiet, stepOnDoubleClick, active;
        string lastText;

        internal GridCurrentCell(GridControlBase g) { grid = g; }

        public int RowIndex { get; private set; } = -1;
        public int ColIndex { get; private set; } = -1;
        public bool IsEditing => editor != null;
        public bool IsDroppedDown => list != null && list.Visible;
        public GridCellRendererBase Renderer => RowIndex < 0 ? null : grid.GetCellRenderer(RowIndex, ColIndex);
        public bool HasCurrentCellAt(int rowIndex, int colIndex) => RowIndex == rowIndex && ColIndex == colIndex;

        // Moves the current cell, then activates it unless a CurrentCellActivating handler cancels.
        public bool MoveTo(int rowIndex, int colIndex, GridSetCurrentCellOptions options, bool setFocus)
        {
            if (HasCurrentCellAt(rowIndex, colIndex) && active) return true;
            Deactivate(false);
            RowIndex = rowIndex; ColIndex = colIndex;
            grid.Redraw();
            if (setFocus) grid.Focus();
            var e = new GridCurrentCellActivatingEventArgs(rowIndex, colIndex);
            grid.RaiseActivating(e);
            if (e.Cancel) return false;
            active = true;
            grid.RaiseActivated();
            if (active && !IsEditing) BeginEdit();
            return true;
        }

        public void BeginEdit()
        {
            var rend = Renderer;
            if (IsEditing || !(rend?.Control is GridOriginalTextBoxControl ed)) return;
            active = true;
            var s = grid.ViewStyle(RowIndex, ColIndex, out _);
            quiet = true; ed.Text = lastText = s.Text; quiet = false;
            choices = rend.Model is GridComboBoxCellModel ? s.ChoiceList : null;
            stepOnDoubleClick = (rend.Model as GridComboBoxCellModel)?.AllowDoubleClickChangeSelectedIndex == true;
            ed.Font = s.Font?.Font ?? grid.Font;
            ed.ReadOnly = choices != null && s.ExclusiveChoiceList;
            ed.BackColor = SystemColors.Window;
            ed.TextAlign = s.HorizontalAlignment == GridHorizontalAlignment.Right ? HorizontalAlignment.Right
                : s.HorizontalAlignment == GridHorizontalAlignment.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left;
            var r = Rectangle.Inflate(grid.CellRect(RowIndex, ColIndex), -2, -2);
            ed.Bounds = new Rectangle(r.X, r.Y + Math.Max(0, (r.Height - ed.Height) / 2), r.Width, r.Height);
            editor = ed;
            ed.Visible = true;
            ed.BringToFront();
            ed.Focus();
            if (choices != null) ShowDropDown();
        }

        // Writes the editor's text into the cell.
        public bool ConfirmChanges(bool closeDropDown)
        {
            if (!IsEditing) return false;
            grid[RowIndex, ColIndex].Text = editor.Text;
            if (closeDropDown) CloseDropDown(PopupCloseType.Deactivated);
            return true;
        }

        public bool EndEdit()
        {
            if (!ConfirmChanges(true)) return false;
            Stop();
            grid.RaiseEditingComplete();
            return true;
        }

        public void Deactivate(bool discardChanges)
        {
            if (IsEditing) { if (discardChanges) Stop(); else EndEdit(); }
            active = false;
            grid.Redraw();
        }

        public void Dispose() => Deactivate(true);

        public void CloseDropDown(PopupCloseType reason)
        {
            if (list != null) list.Visible = false;
        }

        void Stop()
        {
            CloseDropDown(PopupCloseType.Deactivated);
            var ed = editor;
            editor = null;
            if (ed.ContainsFocus) grid.Focus();
            ed.Visible = false;
        }

        void ShowDropDown()
        {
            if (list == null)
            {
                list = new ListBox { Visible = false, IntegralHeight = false };
                list.Click += (s, e) =>
                {
                    if (list.SelectedItem != null && IsEditing) editor.Text = (string)list.SelectedItem;
                    CloseDropDown(PopupCloseType.Deactivated);
                };
                grid.Controls.Add(list);
            }
            list.Items.Clear();
            foreach (string x in choices) list.Items.Add(x);
            list.SelectedItem = editor.Text;
            var cr = grid.CellRect(RowIndex, ColIndex);
            int h = Math.Max(1, Math.Min(list.Items.Count, 8)) * list.ItemHeight + 4;
            int y = cr.Bottom + h <= grid.ClientSize.Height || cr.Top < h ? cr.Bottom : cr.Top - h;
            list.Bounds = new Rectangle(cr.Left, y, Math.Max(cr.Width, 60), h);
            list.Visible = true;
            list.BringToFront();
        }

        internal void ToggleDropDown()
        {
            if (IsDroppedDown) CloseDropDown(PopupCloseType.Deactivated);
            else if (IsEditing && choices != null) ShowDropDown();
        }

        internal void NextChoice()
        {
            if (!IsEditing || choices == null || choices.Count == 0 || !stepOnDoubleClick) return;
            editor.Text = choices[(choices.IndexOf(editor.Text) + 1) % choices.Count];
        }

        // Each edit raises CurrentCellChanging (a cancel restores the text) and CurrentCellChanged.
        internal void EditorTextChanged()
        {
            if (quiet || !IsEditing) return;
            var e = new CancelEventArgs();
            grid.RaiseChanging(e);
            if (e.Cancel) { quiet = true; editor.Text = lastText; quiet = false; return; }
            lastText = editor.Text;
            grid.RaiseChanged();
        }
    }
}
