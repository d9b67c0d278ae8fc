/*
 * Tab control whose tabs the user reorders by dragging, and which paints its own tab headers. A
 * left-button press on a tab records that page and a drag box around the press point. Moving out
 * of the box starts DoDragDrop. Each DragOver event then hit-tests the cursor against the tab
 * headers and slides the dragged page into the hovered slot at once, so the order changes during
 * the drag rather than on drop. The per-index flags in preventTabPageToBeReordered pin pages both
 * as drag sources and as targets. No drag starts while RunMgr reports Running or while fewer than
 * two pages exist.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Windows.Forms.VisualStyles;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    public class DraggableTabControl : TabControl
    {
        /// <summary>
        /// True only while OnDragOver is moving pages and reselecting the dragged one; it is public
        /// so other code can check it during that window.
        /// </summary>
        public bool isReorderingTabs = false;

        /// <summary>
        /// Lock flags by tab index: true pins the page at that index, which then can neither be
        /// dragged nor be displaced by another tab. A null array, or an index past its end, counts
        /// as unlocked.
        /// </summary>
        public bool[] preventTabPageToBeReordered = null;

        /// <summary>
        /// DragSize-sized area centred on the last press point; a drag starts only once the cursor
        /// leaves it with the left button down. It stays Rectangle.Empty until the first press.
        /// </summary>
        private Rectangle rectDragBoxFromMouseDown;
        /// <summary>
        /// Page being dragged, set on mouse down; null means no drag is allowed or none is under
        /// way.
        /// </summary>
        private TabPage drag_tab;

        private System.ComponentModel.IContainer components;

        public DraggableTabControl()
            : base()
        {
            InitializeComponent();
            try
            {
                this.AllowDrop = true;
                HotTrack = false;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Exchanges two pages through the TabPages indexer; OnDragOver chains these adjacent swaps
        /// to move one page across several slots.
        /// </summary>
        private void SwapTabs(int index1, int index2)
        {
            //swap tabs
            TabPage tmp2 = TabPages[index1];
            TabPage tmp3 = TabPages[index2];
            TabPages[index2] = tmp2;
            TabPages[index1] = tmp3;
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            base.OnDragOver(e);

            try
            {
                // DragEventArgs carries screen coordinates, while tab rectangles are in client
                // coordinates.
                Point cp = new Point(e.X, e.Y);
                cp = PointToClient(cp);
                // Width-adjusted hit test; null when no tab drag is active or the cursor is
                // outside every adjusted header rectangle.
                TabPage tabPage = GetTabPageByTab(cp, drag_tab);

                // GetTabIndex returns -1 only for null, so the -1 check below just skips the lock
                // test when nothing was hit.
                int dragovertabindex = GetTabIndex(tabPage);
                if ((preventTabPageToBeReordered != null) && (dragovertabindex <= preventTabPageToBeReordered.Length - 1) && (dragovertabindex != -1) && (preventTabPageToBeReordered[dragovertabindex] == true))
                {
                    // A locked target is treated like empty space, so the dragged page never
                    // displaces it.
                    tabPage = null;
                }

                if (tabPage != null)
                {

                    if (drag_tab != null)
                    {
                        e.Effect = DragDropEffects.Move;

                        int index1 = FindIndex(drag_tab);
                        int index2 = FindIndex(tabPage);
                        // Hovering over the dragged tab itself needs no move.
                        if (index1 == index2)
                        {
                            return;
                        }

                        isReorderingTabs = true;
                        


                        SuspendLayout();
                        // Bubbles the dragged page to index2 with adjacent swaps, and only one
                        // loop runs, depending on direction. For example, index1 = 1 and index2 =
                        // 4 swaps (1,2), (2,3) and (3,4): the dragged page lands at 4, and the
                        // pages formerly at 2 to 4 shift left to 1 to 3.
                        for (int i = index1 + 1; i <= index2; i++)
                        {
                            SwapTabs(i - 1, i);
                        }
                        for (int i = index1 - 1; i >= index2; i--)
                        {
                            SwapTabs(i + 1, i);
                        }

                        // Keeps the dragged page selected in its new slot; the next DragOver
                        // recomputes index1 from there.
                        SelectedTab = TabPages[index2];
                        
                        ResumeLayout();

                        isReorderingTabs = false;

                        
                    }
                }
                else
                {
                    // No move happened. The effect is still Move over any tab header, but None
                    // over a tab that the adjusted test found locked, and None off the headers.
                    if (GetTabPageByTab(cp) != null)
                    {
                        e.Effect = DragDropEffects.Move;
                        if ((preventTabPageToBeReordered != null) && (dragovertabindex <= preventTabPageToBeReordered.Length - 1) && (dragovertabindex != -1) && (preventTabPageToBeReordered[dragovertabindex] == true))
                        {
                            e.Effect = DragDropEffects.None;
                        }
                    }
                    else
                    {
                        e.Effect = DragDropEffects.None;
                    }
                    
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Centres a DragSize rectangle on (x, y). With a 4 by 4 drag size and a press at (100,
        /// 20), the box covers x 98 to 101 and y 18 to 21.
        /// </summary>
        protected void CalcRectDragBox(int x, int y)
        {
            Size dragSize = SystemInformation.DragSize;
            rectDragBoxFromMouseDown = new Rectangle(new Point(x - (dragSize.Width / 2), y - (dragSize.Height / 2)), dragSize);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent(CommonMethods.ToBEoptString(e));
                base.OnMouseDown(e);

                // Reordering is off with one page or none, and while RunMgr.State is Running;
                // clearing drag_tab makes OnMouseMove ignore the gesture.
                if ((TabPages.Count <= 1) || (ObjLibCS.RunMgr.State == BEoptCommon.CommonEnums.RunMgrState.Running))
                {
                    drag_tab = null;
                    return;
                }

                Point cp = new Point(e.X, e.Y);
                // Plain hit test in client coordinates; null when the press is off every tab
                // header.
                drag_tab = GetTabPageByTab(cp);

                int tabindex = GetTabIndex(drag_tab);
                // A press on a locked tab cannot start a drag.
                if ((preventTabPageToBeReordered != null) && (tabindex <= preventTabPageToBeReordered.Length - 1) && (tabindex != -1) && (preventTabPageToBeReordered[tabindex] == true))
                {
                    drag_tab = null;
                }

                // Recorded even when drag_tab is null, because OnMouseMove checks drag_tab first.
                CalcRectDragBox(e.X, e.Y);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            try
            {
                if (drag_tab == null) { return; }

                // A drag starts only while the left button is down and the cursor has left the box
                // around the press point.
                if (((e.Button & MouseButtons.Left) == MouseButtons.Left) &&
                    (rectDragBoxFromMouseDown != Rectangle.Empty) &&
                !rectDragBoxFromMouseDown.Contains(e.X, e.Y))
                {
                    Invalidate();

                    // DoDragDrop blocks until the drop ends, and OnDragOver does the reordering
                    // meanwhile. Afterwards the box is re-centred on this point, so the next drag
                    // again needs a threshold move.
                    DoDragDrop(drag_tab, DragDropEffects.Move);
                    CalcRectDragBox(e.X, e.Y);

                    Invalidate();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Returns the first page whose header rectangle contains the client point, or null.
        /// </summary>
        private TabPage GetTabPageByTab(Point pt)
        {
            TabPage tab = null;

            for (int i = 0; i < TabPages.Count; i++)
            {
                if (GetTabRect(i).Contains(pt))
                {
                    tab = TabPages[i];
                    break;
                }
            }

            return tab;
        }

        /// <summary>
        /// Position of tab in TabPages: -1 for null, but 0 rather than -1 for a page not in the
        /// collection, unlike FindIndex.
        /// </summary>
        private int GetTabIndex(TabPage tab)
        {
            if (tab == null) { return -1; }
            int index = 0;

            for (int i = 0; i < TabPages.Count; i++)
            {
                if (TabPages[i] == tab)
                {
                    index = i;
                    break;
                }
            }

            return index;
        }

        /// <summary>
        /// Hit test used while dragging. A header wider than the dragged one is shifted right by
        /// the width difference if it lies to the dragged tab's right, and otherwise cut to the
        /// dragged tab's width, so that after a swap the cursor sits over the dragged tab and the
        /// pages do not swap back. Example: dragged tab at X 0 with width 50, neighbour at X 50
        /// with width 100. The neighbour's hit area becomes X 100 to 200, and a cursor at 120 swaps
        /// the two, leaving the dragged tab at 100 to 150 under the cursor.
        /// </summary>
        private TabPage GetTabPageByTab(Point pt, TabPage dragTab)
        {
            if (dragTab == null)
                return null;

            TabPage tab = null;

            int index = FindIndex(dragTab);
            if (index == -1)
                return null;

            Rectangle dragTabRect = GetTabRect(index);

            for (int i = 0; i < TabPages.Count; i++)
            {
                Rectangle rect = GetTabRect(i);

                if (dragTabRect.Width < rect.Width)
                {
                    if (dragTabRect.X < rect.X)
                        rect.X += rect.Width - dragTabRect.Width;
                    else
                        rect.Width -= rect.Width - dragTabRect.Width;
                }

                if (rect.Contains(pt))
                {
                    tab = TabPages[i];
                    break;
                }
            }

            return tab;
        }

        /// <summary>
        /// Index of page in TabPages, or -1 when it is absent.
        /// </summary>
        private int FindIndex(TabPage page)
        {
            for (int i = 0; i < TabPages.Count; i++)
            {
                if (TabPages[i] == page)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Owner-draw handler: a tab captioned "Existing" gets a light sky blue background and
        /// every other tab gets white, whether selected or not.
        /// </summary>
        private void DraggableTabControl_DrawItem(object sender, DrawItemEventArgs e)
        {
            SolidBrush selectedTextBrush = new SolidBrush(Color.Black);
            Brush brush;
            string tag = TabPages[e.Index].Text;
            if (e.Index == this.SelectedIndex)
            {
                if (tag == "Existing")
                {
                    brush = new SolidBrush(Color.LightSkyBlue);
                }
                else
                {
                    brush = new SolidBrush(Color.White);
                }
                
            }
            else if (tag == "Existing")
            {
                 brush = new SolidBrush(Color.LightSkyBlue);
            }
            else
            {
                brush = new SolidBrush(Color.White);
            }

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;

            e.Graphics.FillRectangle(brush, e.Bounds);
            Rectangle r = e.Bounds;
            // The caption moves 1 pixel right, and 2 pixels up when the state is exactly Selected,
            // otherwise 1 pixel down.
            int yOffset = e.State == DrawItemState.Selected ? -2 : 1;
            r.Offset(1, yOffset);
            TextRenderer.DrawText(e.Graphics, tag, Font, r, Color.Black);

            if (e.Index == this.SelectedIndex)
            {
                e.Graphics.DrawLine(new Pen(Color.Orange, 2), e.Bounds.X, e.Bounds.Y+3, e.Bounds.X + e.Bounds.Width, e.Bounds.Y+3);
            }

            sf.Dispose();
            brush.Dispose();
            selectedTextBrush.Dispose();
        }

        /// <summary>
        /// Runs after disposal: it turns off drop and sets Design to null on every DesignTabPage
        /// still in the collection, after which DesignType on those pages throws.
        /// </summary>
        private void DraggableTabControl_Disposed(object sender, EventArgs e)
        {
            this.AllowDrop = false;
            foreach (var tabPageObj in TabPages)
            {
                DesignTabPage dtp = tabPageObj as DesignTabPage;
                if (dtp != null)
                {
                    dtp.Design = null;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // DraggableTabControl
            // 
            this.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.DraggableTabControl_DrawItem);
            this.Disposed += new System.EventHandler(this.DraggableTabControl_Disposed);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
