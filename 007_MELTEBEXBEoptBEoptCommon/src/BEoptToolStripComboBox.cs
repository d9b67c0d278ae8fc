/*
 * Keeps a tool strip combo box's drop-down list wide enough to show its longest item. Each
 * item-changing method here edits Items and then calls SetDropDownWidth. That method measures
 * every item's text in the control's font and sets DropDownWidth to the larger of that width and
 * the control's own width. Changes made directly through Items skip this resize, so
 * SetDropDownWidth can be called afterwards to bring the width up to date.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class BEoptToolStripComboBox : ToolStripComboBox

    {
        private System.ComponentModel.IContainer components = null;

        public BEoptToolStripComboBox()
            : base()
        {
            InitializeComponent();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

        }

        public int AddItem(object NewItem)
        {
            int ReturnOrdinal = Items.Add(NewItem);
            SetDropDownWidth();
            return ReturnOrdinal;
        }
        public void AddRangeOfItems(object[] NewItems)
        {
            Items.AddRange(NewItems);
            SetDropDownWidth();
        }

        public void ClearItems()
        {
            Items.Clear();
            SetDropDownWidth();
        }

        public void InsertItem(int Ordinal, object NewItem)
        {
            Items.Insert(Ordinal, NewItem);
            SetDropDownWidth();
        }

        public void RemoveItem(object ItemToRemove)
        {
            Items.Remove(ItemToRemove);
            SetDropDownWidth();
        }

        public void RemoveItemAt(int Ordinal)
        {
            Items.RemoveAt(Ordinal);
            SetDropDownWidth();
        }

        /// <summary>
        /// Example: items measuring 180 and 95 pixels on a 120-pixel-wide box give a DropDownWidth
        /// of 180. If every item is narrower than 120, or the list is empty, the width is 120.
        /// </summary>
        public void SetDropDownWidth()
        {
            int MaximumLength = GetLongestItemWidth(this.ComboBox);
            if (MaximumLength > this.Width)
            {
                this.DropDownWidth = MaximumLength;
            }
            else
            {
                this.DropDownWidth = this.Width;
            }
        }

        private int GetLongestItemWidth(ComboBox combo)
        {
            int MaximumLength = 0;
            // A 1x1 bitmap supplies a Graphics object for measuring text without drawing to the
            // screen. Each measured width is truncated to whole pixels.
            Graphics graphics = Graphics.FromImage(new Bitmap(1,1));

            foreach (object item in combo.Items)
            {
                int ItemLength = (int)graphics.MeasureString(item.ToString(), combo.Font).Width;

                if (ItemLength > MaximumLength)
                {
                    MaximumLength = ItemLength;
                }
            }

            return MaximumLength;
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        #endregion
    }
}
