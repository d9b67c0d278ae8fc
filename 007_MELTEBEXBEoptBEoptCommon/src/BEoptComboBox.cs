/*
 * A ComboBox that can widen its drop-down list to fit its longest item's text, measured in the
 * control's font.
 */
using System.Drawing;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class BEoptComboBox : ComboBox
    {
        private System.ComponentModel.IContainer components = null;

        public BEoptComboBox()
        {
            this.InitializeComponent();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
        }

        /// <summary>
        /// Call this after the items change. The drop-down is never narrower than the control, and
        /// an empty list leaves it at the control's width.
        /// </summary>
        public void SetDropDownWidth()
        {
            int width = this.GetLongestItemWidth(this);
            if (width > this.Width)
            {
                this.DropDownWidth = width;
            }
            else
            {
                this.DropDownWidth = this.Width;
            }
        }

        private int GetLongestItemWidth(ComboBox combo)
        {
            int maxWidth = 0;
            // A 1x1 bitmap supplies a Graphics object for measuring text without painting on
            // screen.
            Bitmap b = new Bitmap(1, 1);
            Graphics g = Graphics.FromImage(b);
            foreach (object item in combo.Items)
            {
                // Five pixels of padding are added to the measured width, which is then truncated
                // to an int.
                int curWidth = (int)g.MeasureString(item.ToString(), combo.Font).Width + 5;
                if (curWidth > maxWidth) maxWidth = curWidth;
            }
            return maxWidth;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion
    }
}
