/*
 * Supplies a Syncfusion grid text-box cell type that shows a clickable "View" button with an icon
 * after its label. The model creates the renderer and keeps it, so its preferred size can add the
 * icon width. The renderer creates and registers one button, forces the cell style, and centres
 * the button in the cell. The button paints a frame that depends on its state, then the label,
 * then the icon.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using System.IO;

namespace MELTEBEX.BEopt.UICS
{
    public class EllipsisCellButton : GridCellButton
    {
        /// <summary>
        /// Side of the square icon area in pixels, used both to size the button in OnLayout and to
        /// centre the icon in Draw.
        /// </summary>
        public int iconsize = 22;
        public String ButtonText = "  View    ";

        public EllipsisCellButton(GridTextBoxCellRenderer control)
            : base(control)
        {
        }

        public override void Draw(Graphics g, int rowIndex, int colIndex, bool bActive, GridStyleInfo style)
        {
            base.Draw(g, rowIndex, colIndex, bActive, style);

            bool bHover = this.IsHovering(rowIndex, colIndex);
            bool bPushed = this.IsMouseDown(rowIndex, colIndex);
            bool bDisabled = !style.Clickable;

            // A disabled button draws flat and inactive, and an idle one draws flat; a pressed
            // button adds Pushed, so only a hovered, unpressed button stays raised.
            ButtonState buttonType = ButtonState.Normal;
            if (bDisabled)
                buttonType |= ButtonState.Flat | ButtonState.Inactive;
            else if (!bHover && !bPushed)
                buttonType |= ButtonState.Flat;
            if (bPushed)
                buttonType |= ButtonState.Pushed;

            DrawButton(g, this.Bounds, buttonType, style);

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Near;
            sf.LineAlignment = StringAlignment.Center;
            g.DrawString(ButtonText, this.Grid.Font, Brushes.Black, this.Bounds.X-3, this.Bounds.Y + this.Bounds.Height / 2, sf);
            // The image is read from Resources under the startup folder on every paint and
            // disposed afterwards; if the file is missing, Image.FromFile throws.
            using (Image img = Image.FromFile(Path.Combine(Application.StartupPath, "Resources", "schedule.png")))
            {
                int w1 = (int)g.MeasureString(ButtonText, this.Grid.Font).Width;
                // The icon starts just past the measured label and is centred in an iconsize box,
                // so a 16-pixel image sits (22-16)/2 = 3 pixels in, minus the same 3-pixel left
                // shift the label gets.
                g.DrawImage(img, this.Bounds.X + w1 + (iconsize - img.Width) / 2 - 3,
                    this.Bounds.Y + (iconsize - img.Height) / 2 - 1, img.Width, img.Height);
            }
        }
    }

    [Serializable]
    public class EllipsisCellModel : GridTextBoxCellModel
    {
        private EllipsisCellRenderer renderer;
        public EllipsisCellModel(GridModel grid)
            : base(grid)
        {
        }

        public override GridCellRendererBase CreateRenderer(GridControlBase control)
        {
            renderer = new EllipsisCellRenderer(control, this);
            return renderer;
        }

        protected override System.Drawing.Size OnQueryPrefferedClientSize(System.Drawing.Graphics g, int rowIndex, int colIndex, GridStyleInfo style,
            GridQueryBounds GridQueryBounds)
        {
            //If the cell renderer is not yet instantiated
            if (renderer == null || renderer.GetButtonControl == null)
                return default(Size);

            Size baseSize = base.OnQueryPrefferedClientSize(g, rowIndex, colIndex, style, GridQueryBounds);

            return new Size(baseSize.Width + renderer.GetButtonControl.iconsize, baseSize.Height);
        }
    }

    public class EllipsisCellRenderer : GridTextBoxCellRenderer
    {
        readonly EllipsisCellButton button;

        public EllipsisCellRenderer(GridControlBase grid, GridTextBoxCellModel cellModel)
            : base(grid, cellModel)
        {
            button = new EllipsisCellButton(this);
            this.AddButton(button);
        }

        public EllipsisCellButton GetButtonControl
        {
            get
            {
                return this.button;
            }
        }

        public override void OnPrepareViewStyleInfo(GridPrepareViewStyleInfoEventArgs e)
        {
            // These values overwrite the cell's style on every prepare, so no single cell can turn
            // off clickability or the current-row-only button.
            e.Style.ShowButtons = GridShowButtons.ShowCurrentRow;
            e.Style.Clickable = true;
            e.Style.TextAlign = GridTextAlign.Left;
            e.Style.VerticalAlignment = GridVerticalAlignment.Middle;
            e.Style.WrapText = false;
        }

        protected override Rectangle OnLayout(int rowIndex, int colIndex, GridStyleInfo style, Rectangle innerBounds, Rectangle[] buttonsBounds)
        {
            int width;
            using (Graphics g = this.Grid.CreateGraphics())
            {
                width = (int)g.MeasureString(button.ButtonText, this.Grid.Font).Width;
            }

            //Set button boundaries.
            Rectangle r = Rectangle.FromLTRB(innerBounds.Left + (innerBounds.Width - button.iconsize - width) / 2, innerBounds.Top,
                innerBounds.Left + (innerBounds.Width + button.iconsize + width) / 2, innerBounds.Bottom);
            // The button is iconsize plus the label width wide and iconsize tall, centred in the
            // cell: with a 100-pixel cell, iconsize 22 and a 40-pixel label, r spans 19 to 81.
            buttonsBounds[0] = GridUtil.CenterInRect(r, new Size(button.iconsize + width, button.iconsize));

            return innerBounds;
        }
    }

}
