/*
 * Changes how two mouse messages reach the standard tree view. A left double-click on a node's
 * checkbox image is swallowed, and a right click first makes the node under the pointer the
 * selected node.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// TreeView with improved event response properties for checkbox lists.  
    /// </summary>
    public class CheckboxTreeView : TreeView
    {
        private const int WM_LBUTTONDBLCLK = 0x0203;
        private const int WM_RBUTTONDOWN = 0x0204;

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_LBUTTONDBLCLK)
            {
                // The Point(int) constructor takes X from the low 16 bits of LParam and Y from the
                // high 16 bits, giving the client coordinates of the click.
                TreeViewHitTestInfo info = this.HitTest(new Point(m.LParam.ToInt32()));
                if (info != null)
                {
                    
                    if (info.Location == TreeViewHitTestLocations.StateImage)
                    {
                        m.Result = IntPtr.Zero;
                        return;
                    }
                }
            }
            else if (m.Msg == WM_RBUTTONDOWN)
            {
                TreeViewHitTestInfo info = this.HitTest(new Point(m.LParam.ToInt32()));
                if (info != null)
                {
                    this.SelectedNode = info.Node;
                }
            }
            base.WndProc(ref m);
        }
    }
}
