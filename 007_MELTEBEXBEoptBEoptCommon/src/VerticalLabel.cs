/*
 * Label control that shows its text rotated to read bottom to top. It paints the text into a
 * bitmap and uses that as the background image. Setting Font, setting Text or resizing redraws the
 * bitmap through GenerateTexture, which does nothing until a font is set and the control has a
 * positive size.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public partial class VerticalLabel : UserControl
    {
        private string _text;
        private Font _font;
        private System.ComponentModel.IContainer components;

        public VerticalLabel()
        {
            InitializeComponent();
        }

        private void VerticalLabel_SizeChanged(object sender, EventArgs e)
        {
            GenerateTexture();
        }

        private void GenerateTexture()
        {
            if (_font == null || this.Width <= 0 || this.Height <= 0) return;

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Center;
            sf.Trimming = StringTrimming.EllipsisCharacter;

            // Width and height are swapped so the text is laid out along the control's long side.
            // A 23x150 control gets a 150x23 bitmap, and the 270-degree turn makes it 23x150 again
            // with the text reading upward.
            Bitmap b = new Bitmap(this.Height, this.Width);
            Graphics g = Graphics.FromImage(b);
            g.Clear(Color.Transparent);

            SolidBrush brush = new SolidBrush(this.ForeColor);
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit;
            
            g.DrawString(_text, _font, brush, new Rectangle(0, 0, b.Width, b.Height), sf);            
            brush.Dispose();

            b.RotateFlip(RotateFlipType.Rotate270FlipNone);

            this.BackgroundImage = b;
        }

        public override Font Font
        {
            set 
            {
                _font = value;                
                GenerateTexture();
            }
        }

        public override string Text
        {
            set 
            {
                _text = value;                
                GenerateTexture();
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

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // VerticalLabel
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Name = "VerticalLabel";
            this.Size = new System.Drawing.Size(150, 23);
            this.SizeChanged += new System.EventHandler(this.VerticalLabel_SizeChanged);
            this.ResumeLayout(false);
        }
    }
}
