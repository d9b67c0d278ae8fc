/*
 * Edits the first item of an OpenEI utility rate in a dialog: the constructor copies the rate's
 * name, utility, description, charges and both energy-charge schedules into controls, and the
 * rate-type combo picks which one of two prebuilt tab pages is shown. Save validates the text
 * boxes and then the shown tab page before writing values back into the shared static utilityRate,
 * so the caller reads the edited rate from there once the dialog returns OK. Sample, OpenEI and
 * in-use rates open read-only with a banner and no Save button. With autosave on, Load runs the
 * Save path at once.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.BEoptCommon;
using NLog;
using System.Linq;

namespace MELTEBEX.BEopt.UICS
{
    public partial class CustomRateEditor : Form
    {
        /// <summary>
        /// Names the new rate name is checked against; any match, ignoring case, blocks saving.
        /// </summary>
        private readonly IList<string> _currUtilRateNames;
        private readonly bool _autosave;
        /// <summary>
        /// Follows the combo selection and decides in SaveValues which schedule is validated and
        /// written.
        /// </summary>
        private bool _isTOUtiered;
        private readonly TabPage _tpTOUtiered;
        private readonly CustomRateTabControl _tcTOUtiered;
        private readonly TabPage _tpRealTimePricing;
        private readonly ScheduleWizardTabControl _tcRealTimePricing;
        /// <summary>
        /// Static, so every editor instance shares it; the constructor overwrites it and SaveValues
        /// writes the edits into it.
        /// </summary>
        public static OpenEIUtilityRate utilityRate;

        /// <summary>
        /// Values match the combo item order in the designer, so casting gives the SelectedIndex.
        /// </summary>
        private enum RateType
        {
            TOUtiered,
            RealTimePricing
        }

        public CustomRateEditor(OpenEIUtilityRate utilRate, IList<string> currUtilRateNames, Font parentFont, bool isSampleFile = false, bool isInCaseWithOutput = false, bool isOpenEIrate = false, bool AutoSave = false)
        {
            // Font is set before InitializeComponent, and the same font is passed to the tiered
            // tab control.
            Font = parentFont;
            InitializeComponent();
            utilityRate = utilRate;
            _currUtilRateNames = currUtilRateNames;
            _autosave = AutoSave;
            // Is inner tiered rate schedule present or outer real time pricing schedule present?
            _isTOUtiered = utilityRate.Rate.items[0].realtimepricing == null || utilityRate.Rate.items[0].realtimepricing.Count == 0;

            // Both pages are built before SelectedIndex is set below, because that triggers
            // CmbRateType_SelectedIndexChanged, which adds one of these pages to tabControl1.
            _tpTOUtiered = new TabPage("Energy Charges");
            _tcTOUtiered = new CustomRateTabControl(Font) {Dock = DockStyle.Fill};
            _tpTOUtiered.Controls.Add(_tcTOUtiered);
            _tpRealTimePricing = new TabPage("Energy Charges");
            // The -1 and empty string arguments are passed to ScheduleWizardTabControl as given.
            _tcRealTimePricing = new ScheduleWizardTabControl(-1, "", false) {Dock = DockStyle.Fill};
            _tpRealTimePricing.Controls.Add(_tcRealTimePricing);
            
            if (_isTOUtiered)
            {
                cmbRateType.SelectedIndex = (int) RateType.TOUtiered;
            }
            else
            {
                cmbRateType.SelectedIndex = (int)RateType.RealTimePricing;
            }

            // Both schedules are loaded whatever the rate type, so switching type in the combo
            // shows already-loaded values.
            MapValues();

            // Any one of the three flags makes the whole dialog read-only; the banner text then
            // favours OpenEI, then case with output, then sample.
            if (isSampleFile | isInCaseWithOutput | isOpenEIrate)
            {
                _tcTOUtiered.SetReadOnly();
                _tcRealTimePricing.SetReadOnly();
                txtRateName.ReadOnly = true;
                txtUtilityName.ReadOnly = true;
                txtMonthlyFixedCharge.ReadOnly = true;
                txtMonthlyMinCharge.ReadOnly = true;
                txtDescription.ReadOnly = true;
                txtBanner.Visible = true;
                if (isOpenEIrate) { 
                    txtBanner.Text = "This rate is provided by OpenEI.  Values can't be changed.";
                }
                else if (!isSampleFile)
                {
                    txtBanner.Text = "This rate is used in a case with output.  Values can't be changed.";
                }
                else
                {
                    txtBanner.Text = "This is a sample utility rate.  Values can't be changed.";
                }
                // With Save hidden, only Close, which returns Cancel, ends the dialog.
                btnOK.Visible = false;
                btnCancel.Text = "Close";
                lblRateType.Visible = false;
                cmbRateType.Visible = false;
            }
        }

        private void CmbRateType_SelectedIndexChanged(object sender, EventArgs e)
        {
            try {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            
                // tabControl1 holds at most the one energy-charge page, so removing index 0 clears
                // the previous choice before the new page is added.
                if (tabControl1.TabCount > 0) tabControl1.TabPages.RemoveAt(0);
                if (cmbRateType.SelectedIndex == (int) RateType.TOUtiered)
                {
                    _isTOUtiered = true;
                    tabControl1.TabPages.Add(_tpTOUtiered);
                }
                else if (cmbRateType.SelectedIndex == (int) RateType.RealTimePricing)
                {
                    _isTOUtiered = false;
                    tabControl1.TabPages.Add(_tpRealTimePricing);
                }
            }
            catch (Exception ex) {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            try {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            
                // A failed validation has already shown its own message, so the dialog just stays
                // open.
                if (!SaveValues()) return;
                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex) {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void MapValues()
        {
            txtRateName.Text = utilityRate.Rate.items[0].name;
            txtUtilityName.Text = utilityRate.Rate.items[0].utility;
            txtDescription.Text = utilityRate.Rate.items[0].description;
            txtMonthlyMinCharge.Text = utilityRate.Rate.items[0].mincharge.ToString();
            // Both charges are shown with float.ToString, and SaveValues parses them back with
            // float.Parse.
            txtMonthlyFixedCharge.Text = utilityRate.Rate.items[0].fixedchargefirstmeter.ToString();

            _tcTOUtiered.MapValues();
            string rtpValues = string.Empty;
            if (utilityRate.Rate.items[0].realtimepricing != null)
            {
                // The real-time prices become one comma-separated string, the form MapValues takes
                // for an annual schedule; with null the string stays empty.
                rtpValues = string.Join(",", utilityRate.Rate.items[0].realtimepricing);
            }
            _tcRealTimePricing.MapValues(ScheduleUnitsType.Generic, ScheduleWizardTabControl.TabType.Annual, rtpValues, false);
        }

        /// <summary>
        /// Returns false on the first failed check, after a message and focus on the offending box;
        /// checks run as charges, name uniqueness, empty name, illegal file-name characters, then
        /// the active tab page.
        /// </summary>
        private bool SaveValues()
        {
            // An empty charge box is saved as 0 rather than rejected.
            if (string.IsNullOrEmpty(txtMonthlyFixedCharge.Text)) txtMonthlyFixedCharge.Text = "0";
            float value;
            if (!float.TryParse(txtMonthlyFixedCharge.Text, out value))
            {
                MessageBox.Show("Monthly fixed charge must be a number.", "Validate Inputs", MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                txtMonthlyFixedCharge.Focus();
                txtMonthlyFixedCharge.SelectAll();
                return false;
            }

            if (string.IsNullOrEmpty(txtMonthlyMinCharge.Text)) txtMonthlyMinCharge.Text = "0";
            if (!float.TryParse(txtMonthlyMinCharge.Text, out value))
            {
                MessageBox.Show("Monthly minimum charge must be a number.", "Validate Inputs", MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                txtMonthlyMinCharge.Focus();
                txtMonthlyMinCharge.SelectAll();
                return false;
            }

            foreach (var currUtilRateName in _currUtilRateNames)
            {
                // Comparison is case-insensitive: a new name "Peak" is rejected when "peak" is in
                // the list.
                if (currUtilRateName.ToLower() == txtRateName.Text.ToLower())
                {
                    MessageBox.Show("The rate name is already used by another rate.", "Validate Inputs",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    txtRateName.Focus();
                    txtRateName.SelectAll();
                    return false;
                }
            }

            //Check rate name
            if (txtRateName.Text.Trim() == string.Empty)
            {
                MessageBox.Show("You must enter a rate name.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                txtRateName.Focus();
                txtRateName.SelectAll();
                return false;
            }
            
            // The name is tested against characters not allowed in file names.
            foreach (var c in System.IO.Path.GetInvalidFileNameChars())
            {
                // If an illegal character is in the proposed rate name, show an error
                if (txtRateName.Text.Contains(c.ToString()))
                {
                    var illegalCharList = string.Empty;
                    // Loop through all illegal characters
                    foreach (var d in System.IO.Path.GetInvalidFileNameChars())
                    {
                        // Build a string of the printable illegal characters
                        if (char.IsSymbol(d) || char.IsLetter(d) || char.IsPunctuation(d))
                        {
                            if (illegalCharList != string.Empty) illegalCharList += " ";
                            illegalCharList += d;
                        }
                    }
                    MessageBox.Show("Rate name may not inclue any of the following characters:" + Environment.NewLine + illegalCharList,
                        "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    txtRateName.Focus();
                    txtRateName.SelectAll();
                    return false;
                }
            }

            // These header fields are written to utilityRate before the tab page is validated, so
            // they are already stored when a tab check below returns false.
            utilityRate.Rate.items[0].name = txtRateName.Text;
            utilityRate.Rate.items[0].utility = txtUtilityName.Text;
            // The texts passed TryParse above, so these parses take the same strings.
            utilityRate.Rate.items[0].fixedchargefirstmeter = float.Parse(txtMonthlyFixedCharge.Text);
            utilityRate.Rate.items[0].mincharge = float.Parse(txtMonthlyMinCharge.Text);
            utilityRate.Rate.items[0].description = txtDescription.Text;

            if (_isTOUtiered)
            {
                if (!_tcTOUtiered.SaveValues()) return false;
                // Clearing the real-time prices keeps the rate tiered, because the constructor
                // treats a null or empty list as time-of-use/tiered.
                utilityRate.Rate.items[0].realtimepricing = null;
            }
            else
            {
                if (!_tcRealTimePricing.ValidateInputs(true, null))
                    return false;
                // The real-time schedule is stored only after ValidateInputs passes.
                utilityRate.Rate.items[0].realtimepricing = _tcRealTimePricing.GetScheduleValues();
            }

            return true;
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            try {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            
                DialogResult = DialogResult.Cancel;
                Close();
            }
            catch (Exception ex) {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void CustomRateEditor_Load(object sender, EventArgs e)
        {
            if (_autosave)
            {
                // Runs the same validation and save as a Save click; on success the dialog closes
                // with OK before the user acts, otherwise it stays open after the error message.
                BtnOK_Click(null, null);
            }
        }

        private void BtnHelp_Click(object sender, EventArgs e)
        {
            try {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            
                // Opens the help page at the utility rate wizard section.
                CommonMethods.GoToHelp("inputs.html#utility-rate-wizard");
            }
            catch (Exception ex) {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
