/*
 * Shows and edits a case's axis-scaling settings in a modal dialog. The constructor stores the
 * case and the graph's current axis bounds, then MapData fills the controls, preferring each bound
 * stored on the case and falling back to the graph's bound. The checkbox handlers enable or
 * disable each axis's bound fields. Only the OK handler writes back to the case, so Cancel or
 * closing the dialog leaves it untouched.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    public partial class XYScalePopup : Form
    {
        /// <summary>
        /// Shared with the caller and changed in place by OK_Button_Click.
        /// </summary>
        private readonly BEoptCase _case;
        /// <summary>
        /// The graph's current bounds, used only as display defaults when the case has no stored
        /// bound.
        /// </summary>
        private readonly double _graphXmin;
        private readonly double _graphXmax;
        private readonly double _graphYmin;
        private readonly double _graphYmax;

        public XYScalePopup(BEoptCase aCase, double GraphXmin, double GraphXmax, double GraphYmin, double GraphYmax, Font parentFont)
        {
            // Takes the caller's font so the dialog's text matches the parent window.
            Font = parentFont;

            // This call is required by designer.
            this.InitializeComponent();

            // Add any initialization.
            this._case = aCase;
            this._graphXmin = GraphXmin;
            this._graphXmax = GraphXmax;
            this._graphYmin = GraphYmin;
            this._graphYmax = GraphYmax;
            this.MapData();
        }

        private void MapData()
        {
            // Setting Checked to true raises CheckedChanged, which disables the X fields; when it
            // stays false the handler does not run and the fields keep their default enabled
            // state.
            this.chkAutoscaleXaxis.Checked = this._case.XaxisAutoscale;
            // Example: with XaxisMax null and a graph max of 100 the field shows "100", which OK
            // then stores on the case even if the user never edits it.
            if (!this._case.XaxisMax.HasValue)
            {
                this.txtXmax.Text = this._graphXmax.ToString();
            }
            else
            {
                this.txtXmax.Text = this._case.XaxisMax.ToString();
            }
            if (!this._case.XaxisMin.HasValue)
            {
                this.txtXmin.Text = this._graphXmin.ToString();
            }
            else
            {
                this.txtXmin.Text = this._case.XaxisMin.ToString();
            }
            this.chkAutoscaleYaxis.Checked = this._case.YaxisAutoscale;
            if (!this._case.YaxisMax.HasValue)
            {
                this.txtYmax.Text = this._graphYmax.ToString();
            }
            else
            {
                this.txtYmax.Text = this._case.YaxisMax.ToString();
            }
            if (!this._case.YaxisMin.HasValue)
            {
                this.txtYmin.Text = this._graphYmin.ToString();
            }
            else
            {
                this.txtYmin.Text = this._case.YaxisMin.ToString();
            }
        }

        private void ChkAutoscaleXaxis_CheckedChanged(object sender, EventArgs e)
        {
            this.txtXmax.Enabled = !this.chkAutoscaleXaxis.Checked;
            this.txtXmin.Enabled = !this.chkAutoscaleXaxis.Checked;
            this.lblXmax.Enabled = !this.chkAutoscaleXaxis.Checked;
            this.lblXmin.Enabled = !this.chkAutoscaleXaxis.Checked;
        }

        private void ChkAutoscaleYaxis_CheckedChanged(object sender, EventArgs e)
        {
            this.txtYmax.Enabled = !this.chkAutoscaleYaxis.Checked;
            this.txtYmin.Enabled = !this.chkAutoscaleYaxis.Checked;
            this.lblYmax.Enabled = !this.chkAutoscaleYaxis.Checked;
            this.lblYmin.Enabled = !this.chkAutoscaleYaxis.Checked;
        }

        private void OK_Button_Click(object sender, EventArgs e)
        {
            // Flags and bounds are written separately, so bounds are still parsed and stored while
            // autoscale is checked.
            this._case.XaxisAutoscale = this.chkAutoscaleXaxis.Checked;
            double currentValue;
            // Text that fails to parse, including empty text, leaves the case's previous value in
            // place, which may still be null.
            if (double.TryParse(this.txtXmax.Text, out currentValue))
            {
                this._case.XaxisMax = currentValue;
            }
            if (double.TryParse(this.txtXmin.Text, out currentValue))
            {
                this._case.XaxisMin = currentValue;
            }
            this._case.YaxisAutoscale = this.chkAutoscaleYaxis.Checked;
            if (double.TryParse(this.txtYmax.Text, out currentValue))
            {
                this._case.YaxisMax = currentValue;
            }
            if (double.TryParse(this.txtYmin.Text, out currentValue))
            {
                this._case.YaxisMin = currentValue;
            }
        }
    }
}
