/*
 * Shows one BEoptDesign as a tab page captioned with the design's name, and exposes that design
 * and its type to the tab control that hosts it.
 */
using System;
using System.Windows.Forms;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    public class DesignTabPage : TabPage
    {

        /// <summary>
        /// Hidden from the designer's property grid; the constructor sets it.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public BEoptDesign Design { get; set; }

        public DesignTabPage(BEoptDesign design)
        {
            InitializeComponent();
            try
            {
                this.Padding = new Padding(0, 0, 0, 0);
                this.Margin = new Padding(0, 0, 0, 0);

                // A null design makes the Name read throw; the error is shown and the page is left
                // with no caption.
                Design = design;
                this.Text = Design.Name;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }


        /// <summary>
        /// Reads straight through Design, so it throws once Design is null, as after
        /// DraggableTabControl's Disposed handler clears it.
        /// </summary>
        public BEoptDesign.DesignTypeEnum DesignType
        {
            get
            {
                return Design.DesignType;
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

        private System.ComponentModel.IContainer components;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
    }
}
