/*
 * Paints the split container's background by filling only the invalidated clip rectangle with the
 * system control colour, creating the brush on first paint and reusing it afterwards.
 */
using System.Windows.Forms;
using System.Drawing;

namespace MELTEBEX.BEopt.UICS
{
    public class L8SplitContainer : SplitContainer
    {
        private SolidBrush _sb;

        [System.Diagnostics.DebuggerStepThrough]
        protected override void OnPaint(PaintEventArgs e)
        {
            if (_sb == null)
            {
                _sb = new SolidBrush(SystemColors.Control);
            }
            e.Graphics.FillRectangle(_sb, e.ClipRectangle);
        }
    }
}
