/*
 * Makes a drop-down act like a radio group: the child whose Text equals the clicked item's Text is
 * checked, and every other child is unchecked.
 */
using System;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public static class Menus
    {
        public static void FlipStates(ToolStripMenuItem parent, ToolStripMenuItem tsItem)
        {
            String selectedState = tsItem.Text;
            for (int i = 0; i < parent.DropDownItems.Count; i++)
            {
                // Each child must be a ToolStripMenuItem, because a separator or any other item
                // type makes this cast throw InvalidCastException.
                ToolStripMenuItem item = (ToolStripMenuItem)parent.DropDownItems[i];
                if (parent.DropDownItems[i].Text != selectedState)
                {
                    item.Checked = false;
                }
                else
                {
                    item.Checked = true;
                }
            }
        }
    }
}
