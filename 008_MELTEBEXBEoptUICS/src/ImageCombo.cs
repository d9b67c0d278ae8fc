/*
 * A combo box that paints its own items, drawing an optional image from a shared ImageList before
 * each item's text.
 */
using System.Drawing;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.UICS
{
    /// <summary>
    /// A drop-down list whose items may show an image from ImageList before their text; an item
    /// with ImageIndex -1 shows none.
    /// </summary>
    public class ImageCombo : ComboBox
    {
        public ImageList ImageList { get; set; }

        public ImageCombo()
        {
            // Owner drawing makes the control call OnDrawItem for each item, at a fixed item
            // height.
            DrawMode = DrawMode.OwnerDrawFixed;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            // Index is -1 when there is no item to draw, so only the background and the focus
            // rectangle are painted.
            if (e.Index >= 0)
            {
                ImageComboItem item = Items[e.Index] as ImageComboItem;
                int textLeft = e.Bounds.Left;
                if (ImageList != null)
                {
                    if (item != null && item.ImageIndex >= 0 && item.ImageIndex < ImageList.Images.Count)
                        ImageList.Draw(e.Graphics, e.Bounds.Left, e.Bounds.Top, item.ImageIndex);
                    // The text moves right by the image width whenever an ImageList is set, even
                    // for items without an image, so all texts line up.
                    textLeft += ImageList.ImageSize.Width;
                }
                using (Brush b = new SolidBrush(e.ForeColor))
                    e.Graphics.DrawString(Items[e.Index].ToString(), e.Font, b, textLeft, e.Bounds.Top);
            }
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }
    }

    public class ImageComboItem
    {
        public string Text { get; set; }
        public int ImageIndex { get; set; } = -1;

        public ImageComboItem(string text)
        {
            Text = text;
        }

        public override string ToString()
        {
            return Text;
        }
    }
}
