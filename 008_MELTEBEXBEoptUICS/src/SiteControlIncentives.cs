/*
 * Builds a dialog that edits the tax credits and rebates held by an Economics object, either for
 * PV or for whole-building efficiency, as chosen by the isPV flag. Each tab has a combo of entity
 * and fuel-type pairs. Picking a pair stores it in the entity and fuel-type fields, rebuilds the
 * tab's flow panel with one SiteControlIncentive per matching incentive, and loads that pair's
 * IncentiveLimit into the max-amount, max-percent and apply-to-reference controls. Edits to those
 * controls are written straight back to the IncentiveLimit for the current pair. Checking an
 * incentive refreshes the check images on the combo items and tabs, and flow-panel resizes
 * recompute the dialog size.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;
using System.Drawing.Drawing2D;

namespace MELTEBEX.BEopt.UICS
{
    public partial class SiteControlIncentives : Form
    {
        /// <summary>
        /// Pixel spacing used throughout the size arithmetic in ResizeFormBasedOnControl.
        /// </summary>
        private const int _padding = 10;
        private readonly Economics _economics;
        /// <summary>
        /// The rebate pair currently selected in the combo. The combo handler sets it, and the map,
        /// Leave and CheckedChanged handlers read it to find the IncentiveLimit to show or edit.
        /// </summary>
        private CommonEnums.EnumIncentiveEntity rebate_entity;
        /// <summary>
        /// The tax-credit counterpart of rebate_entity, set only by
        /// IcmbTaxCreditFuelAndEntity_SelectedIndexChanged.
        /// </summary>
        private CommonEnums.EnumIncentiveEntity taxcredit_entity;
        /// <summary>
        /// Null when the selected combo item has no fuel part. UpdateGroupBoxControls then matches
        /// only incentives whose FuelType is also null.
        /// </summary>
        private FuelType rebate_fueltype;
        private FuelType taxcredit_fueltype;
        private readonly bool _isPV;
        private readonly BEoptCase _case;
        /// <summary>
        /// Readonly, so only the constructor can set it. It stays false while the combos and panels
        /// are first built, so flow-panel Resize events raised during that build do nothing.
        /// </summary>
        private readonly bool IsFormLoaded = false;

        public SiteControlIncentives(BEoptCase aCase, Economics economics, bool isPV, Font parentFont)
        {
            // Set before InitializeComponent so the designer-created controls take this font. It
            // is also passed to each SiteControlIncentive later.
            this.Font = parentFont;
            this.InitializeComponent();
            try
            {
                this._economics = economics;
                this._isPV = isPV;
                this._case = aCase;

                if (!isPV)
                {
                    this.Text = "Whole-Building Efficiency Incentives";
                    this.lblInstructions.Text = "Tax credits and rebates can be defined below for whole-building efficiency packages.";
                }
                else
                {
                    this.Text = "PV Incentives";
                    this.lblInstructions.Text = "Tax credits and rebates can be defined below for photovoltaics.";
                }

                // Setting the combo selection inside InitCombobox raises SelectedIndexChanged. The
                // handler fills the entity and fuel-type fields for each tab before the calls
                // below use them.
                this.InitCombobox(this.icmbTaxCreditFuelAndEntity, this.TaxCredits);
                this.InitCombobox(this.icmbRebateFuelAndEntity, this.Rebates);

                // Builds each tab's incentive list and limit fields for the pair now held in the
                // selection fields.
                this.UpdateGroupBoxControls(this.flpRebates, this.Rebates, this.pnlMaxRebate, this.rebate_entity, this.rebate_fueltype, false);
                this.UpdateGroupBoxControls(this.flpTaxCredits, this.TaxCredits, this.pnlMaxTaxCredit, this.taxcredit_entity, this.taxcredit_fueltype, true);

                // Resize handling is switched on only now. The single explicit ResizeForm call
                // then sizes the form from both finished panels.
                this.IsFormLoaded = true;

                this.ResizeForm();

                // Once the case has output, the tier group boxes are disabled. Each
                // SiteControlIncentive also receives HasOutput when it is built.
                if (aCase.HasOutput)
                {
                    this.gbTaxCredits.Enabled = false;
                    this.gbRebates.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Shows the tax-credit IncentiveLimit for the selected entity and fuel type in the two
        /// text boxes and the check box. A null limit value shows as an empty box.
        /// </summary>
        private void MapTaxCreditData()
        {
            System.Globalization.NumberFormatInfo format = new System.Globalization.NumberFormatInfo();
            // Clones the current culture's number format so the changes below stay local to this
            // method. With these settings, "N" rounds to whole numbers, so 2000.4 shows as "2,000"
            // in an en-US culture. "P" multiplies by 100 with one decimal, so a stored 0.25 shows
            // as "25.0".
            format = (System.Globalization.NumberFormatInfo)System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone();
            format.PercentSymbol = string.Empty;
            format.PercentDecimalDigits = 1;
            format.NumberDecimalDigits = 0;

            // The second argument is true in every tax-credit path and false in every rebate path.
            IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.taxcredit_entity, true, this._isPV, this.taxcredit_fueltype);

            if (incentiveLimit.MaxAmount == null)
                this.txtTaxCreditMaxAmount.Text = "";
            else
                this.txtTaxCreditMaxAmount.Text = incentiveLimit.MaxAmount.Value.ToString("N", format).Trim();

            if (incentiveLimit.MaxPercent == null)
                this.txtTaxCreditMaxPercent.Text = "";
            else
                this.txtTaxCreditMaxPercent.Text = incentiveLimit.MaxPercent.Value.ToString("P", format).Trim();

            // The handler is detached while Checked is set, so loading the stored value is not
            // logged or written back as if the user had clicked.
            this.chkTaxCreditApplyToRef.CheckedChanged -= this.ChkTaxCreditApplyToRef_CheckedChanged;
            this.chkTaxCreditApplyToRef.Checked = incentiveLimit.ApplyToRef;
            this.chkTaxCreditApplyToRef.CheckedChanged += this.ChkTaxCreditApplyToRef_CheckedChanged;
        }
        /// <summary>
        /// Rebate twin of MapTaxCreditData. It uses the same formatting, but reads the rebate
        /// selection fields and passes false as the second argument of GetIncentiveLimit.
        /// </summary>
        private void MapRebateData()
        {
            System.Globalization.NumberFormatInfo format = new System.Globalization.NumberFormatInfo();
            format = (System.Globalization.NumberFormatInfo)System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone();
            format.PercentSymbol = string.Empty;
            format.PercentDecimalDigits = 1;
            format.NumberDecimalDigits = 0;

            IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.rebate_entity, false, this._isPV, this.rebate_fueltype);

            if (incentiveLimit.MaxAmount == null)
                this.txtRebateMaxAmount.Text = "";
            else
                this.txtRebateMaxAmount.Text = incentiveLimit.MaxAmount.Value.ToString("N", format).Trim();

            if (incentiveLimit.MaxPercent == null)
                this.txtRebateMaxPercent.Text = "";
            else
                this.txtRebateMaxPercent.Text = incentiveLimit.MaxPercent.Value.ToString("P", format).Trim();

            this.chkRebateApplyToRef.CheckedChanged -= this.ChkRebateApplyToRef_CheckedChanged;
            this.chkRebateApplyToRef.Checked = incentiveLimit.ApplyToRef;
            this.chkRebateApplyToRef.CheckedChanged += this.ChkRebateApplyToRef_CheckedChanged;
        }
        /// <summary>
        /// Returns the PV list or the efficiency list of the same Economics object, depending on
        /// _isPV. Edits through it change that object directly.
        /// </summary>
        private IList<Incentive> TaxCredits
        {
            get
            {
                if (this._isPV)
                    return this._economics.PvTaxCredits;
                else
                    return this._economics.EfficiencyTaxCredits;
            }
        }
        private IList<Incentive> Rebates
        {
            get
            {
                if (this._isPV)
                    return this._economics.PvRebates;
                else
                    return this._economics.EfficiencyRebates;
            }
        }
        /// <summary>
        /// Fills one combo with the entity and fuel-type pairs found in the incentives. Items with
        /// at least one enabled incentive get check image 0. The first such item is selected, or
        /// item 0 when there is none.
        /// </summary>
        private void InitCombobox(ImageCombo cmbFuelAndEntity, IList<Incentive> incentives)
        {
            cmbFuelAndEntity.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbFuelAndEntity.ImageList = imageList1;

            // Distinct entity strings and non-null fuel-type names, each kept in order of first
            // appearance.
            IList<string> entities = new List<string>();
            IList<string> fuelTypes = new List<string>();
            foreach (Incentive i in incentives)
            {
                if (!entities.Contains(i.Entity.ToString()))
                    entities.Add(i.Entity.ToString());
                if (i.FuelType != null)
                {
                    if (!fuelTypes.Contains(i.FuelType.Name))
                        fuelTypes.Add(i.FuelType.Name);
                }
            }

            ImageComboItem selectedcomboitem = null;
            cmbFuelAndEntity.Items.Clear();
            // Every entity is paired with every fuel type, even pairs with no incentive. For
            // example, entities A and B with fuels X and Y give four items: "A, X", "A, Y", "B,
            // X", "B, Y".
            foreach (string ent in entities)
            {
                foreach (string fuelType in fuelTypes)
                {
                    // The item text comes from ComboString. IncentiveCheckedChangedEventHandler
                    // later finds items by comparing this text, so both places must build it the
                    // same way.
                    ImageComboItem comboitem = new ImageComboItem(this.ComboString(ent, fuelType));
                    cmbFuelAndEntity.Items.Add(comboitem);
                    foreach (Incentive i in incentives)
                    {
                        if (i.Entity.ToString() == ent && i.FuelType != null)
                        {
                            if (i.FuelType.Name == fuelType)
                            {
                                if (i.Enabled)
                                {
                                    comboitem.ImageIndex = 0;
                                    if (selectedcomboitem == null)
                                        selectedcomboitem = comboitem;
                                }
                            }
                        }
                    }
                }
                // When no incentive has a fuel type, each entity gets one item named by the entity
                // alone. If fuel types do exist, incentives with a null fuel type get no item of
                // their own.
                if (fuelTypes.Count == 0)
                {
                    ImageComboItem comboitem = new ImageComboItem(this.ComboString(ent));
                    cmbFuelAndEntity.Items.Add(comboitem);
                    foreach (Incentive i in incentives)
                    {
                        if (i.Entity.ToString() == ent && i.FuelType == null)
                        {
                            if (i.Enabled)
                            {
                                comboitem.ImageIndex = 0;
                                if (selectedcomboitem == null)
                                    selectedcomboitem = comboitem;
                            }
                        }
                    }
                }
            }

            // Items were cleared above, so the selected index starts at -1. Either assignment
            // therefore changes it and raises SelectedIndexChanged, which sets the selection
            // fields and rebuilds the panel.
            if (selectedcomboitem == null)
                cmbFuelAndEntity.SelectedIndex = 0;
            else
                cmbFuelAndEntity.SelectedItem = selectedcomboitem;

        }
        /// <summary>
        /// Rebuilds one tab's flow panel for the given pair and then reloads that tab's limit
        /// fields. The panel is hidden and its layout suspended so the rebuild does not flicker or
        /// resize in steps.
        /// </summary>
        private void UpdateGroupBoxControls(FlowLayoutPanel flp, IList<Incentive> incentives, Panel pnlMax, CommonEnums.EnumIncentiveEntity entity, FuelType fuelType, bool is_tax_credit)
        {
            flp.Visible = false;
            flp.SuspendLayout();
            flp.Controls.Clear();

            foreach (Incentive i in incentives)
            {
                // The casts to object force a reference comparison of the fuel types, so any ==
                // overload on FuelType is bypassed. A null fuel type matches only incentives whose
                // fuel type is also null.
                if (i.Entity == entity && (object)i.FuelType == (object)fuelType)
                {
                    SiteControlIncentive sci = new SiteControlIncentive(i, this._case.HasOutput, this.Font);
                    sci.BorderStyle = BorderStyle.None;
                    sci.BackColor = Color.Transparent;
                    sci.IncentiveCheckedChanged += IncentiveCheckedChangedEventHandler;
                    // Called once at creation so the combo and tab check images match each
                    // incentive's current Enabled state.
                    IncentiveCheckedChangedEventHandler(sci, i);
                    flp.Controls.Add(sci);
                    // Width is capped near one child's width and height is left unlimited.
                    // Together with the flow break below, this stacks each incentive on its own
                    // row.
                    flp.MaximumSize = new Size(sci.Width + flp.Margin.Left + flp.Margin.Right + (flp.Left * 2), 0);
                    flp.SetFlowBreak(sci, true);
                }
            }

            // Adding pnlMax here moves it into the flow panel. The Clear above removed it, so this
            // puts it below the incentive rows every time.
            flp.Controls.Add(pnlMax);
            flp.ResumeLayout();
            flp.Visible = true;

            if (is_tax_credit)
                this.MapTaxCreditData();
            else
                this.MapRebateData();
        }

        /// <summary>
        /// Joins entity and fuel type with ", ", or returns the entity alone when the fuel type is
        /// null or empty. For example, ("A", "X") gives "A, X".
        /// </summary>
        private string ComboString(string entity, string fuelType = "")
        {
            if (!String.IsNullOrEmpty(fuelType))
                return entity + ", " + fuelType;
            else
                return entity;
        }
        /// <summary>
        /// Raised whenever an incentive's enabled state may have changed. It recomputes the check
        /// image of every item in the matching combo and the image of the matching tab page.
        /// </summary>
        private void IncentiveCheckedChangedEventHandler(object sender, Incentive incentive)
        {
            try
            {
                String log_message = "sender: " + sender.ToBEoptString();
                if (incentive != null)
                    log_message += ", incentive.Case.Name: " + (incentive.Case == null ? "NULL" : incentive.Case.Name).ToBEoptString() +
                            ", incentive.fuelType.Name: " + (incentive.FuelType == null ? "NULL" : incentive.FuelType.Name).ToBEoptString() +
                            ", incentive.Entity: " + incentive.Entity.ToBEoptString() +
                            ", incentive.Escalation: " + incentive.Escalation.ToBEoptString() +
                            ", incentive.isPV: " + incentive.IsPV.ToBEoptString() +
                            ", incentive.isTaxCredit: " + incentive.IsTaxCredit.ToBEoptString() +
                            ", incentive.NumDecimalDigits: " + incentive.NumDecimalDigits.ToBEoptString() +
                            ", incentive.Term: " + incentive.Term.ToBEoptString() +
                            ", incentive.Tiers: " + incentive.Tiers.ToBEoptString() +
                            ", incentive.TiersMinType: " + incentive.TiersMinType.ToBEoptString() +
                            ", incentive.TypeName: " + incentive.TypeName.ToBEoptString() +
                            ", incentive.UseTiers: " + incentive.UseTiers.ToBEoptString() +
                            ", incentive.Value: " + incentive.Value.ToBEoptString() +
                            ", incentive.ValueUnits: " + incentive.ValueUnits.ToBEoptString();
                UIEventLogger.LogUIEvent(log_message);

                ImageCombo combo;
                IList<Incentive> incentives;
                TabPage page;
                // IsTaxCredit on the incentive decides which combo, list and tab are refreshed.
                if (incentive.IsTaxCredit)
                {
                    combo = this.icmbTaxCreditFuelAndEntity;
                    incentives = this.TaxCredits;
                    page = this.tpTaxCredits;
                }
                else
                {
                    combo = this.icmbRebateFuelAndEntity;
                    incentives = this.Rebates;
                    page = this.tpRebates;
                }

                bool enabled = false;
                // Each item is cleared first and then checked again if any enabled incentive
                // produces the same ComboString text. A pair with several incentives is checked if
                // any one of them is enabled.
                foreach (ImageComboItem i in combo.Items)
                {
                    i.ImageIndex = -1;
                    foreach (Incentive incent in incentives)
                    {
                        if (i.Text == this.ComboString(incent.Entity.ToString(), incent.FuelType != null ? incent.FuelType.Name : ""))
                        {
                            if (incent.Enabled)
                            {
                                i.ImageIndex = 0;
                                enabled = true;
                            }
                        }
                    }
                }
                // Refresh redraws the owner-drawn combo so the new image indexes show.
                combo.Refresh();

                // The tab shows the check image when at least one pair in its combo has an enabled
                // incentive.
                if (enabled)
                    page.ImageIndex = 0;
                else
                    page.ImageIndex = -1;


            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Measures both tabs and sets the tab control and form heights to the larger of their
        /// needs. The widths come from whichever tab is measured last, which is the tax-credit tab.
        /// </summary>
        internal void ResizeForm()
        {
            if (!this.IsFormLoaded)
                return;

            int tbType_Height = 0;
            int form_Height = 0;
            this.ResizeFormBasedOnControl(this.gbRebates, this.flpRebates, this.pnlMaxRebate, ref tbType_Height, ref form_Height, this.panel2);
            this.ResizeFormBasedOnControl(this.gbTaxCredits, this.flpTaxCredits, this.pnlMaxTaxCredit, ref tbType_Height, ref form_Height, this.panel1);
            this.tbType.Height = tbType_Height;
            this.Height = form_Height;
        }
        /// <summary>
        /// Sizes one tab's group box, limit panel and divider line from the width of the flow
        /// panel's first child. It raises the running tab and form heights only where this tab
        /// needs more. For example, a 300-pixel child with flp.Left 6 gives a group width of 312
        /// and a tab width of 312 + 38 + 10 = 360.
        /// </summary>
        private void ResizeFormBasedOnControl(GroupBox groupbox, FlowLayoutPanel flp, Panel pnlMax, ref int tbType_Height, ref int form_Height, Panel line)
        {
            if (!this.IsFormLoaded)
                return;

            // After UpdateGroupBoxControls the flow panel holds at least pnlMax. With no
            // incentives, Controls[0] is that panel.
            if (flp.Controls.Count == 0)
                return;

            groupbox.Width = flp.Controls[0].Width + (2 * flp.Left);
            this.tbType.Width = groupbox.Width + (2 * groupbox.Left) + _padding;
            pnlMax.Width = groupbox.Width - groupbox.Left;
            line.Width = (groupbox.Width * 2) - line.Left;

            this.Width = this.tbType.Width + (2 * this.tbType.Left) + _padding;

            // With the designer positions, group Top 16 and flow panel Top 22, a 100-pixel flow
            // panel gives a group height of 122 and a tab height of 16 + 122 + 40 = 178.
            groupbox.Height = flp.Height + flp.Top;
            if (groupbox.Top + groupbox.Height + (_padding * 4) > tbType_Height)
                tbType_Height = groupbox.Top + groupbox.Height + (_padding * 4);
            // The form height adds room for twice the instruction label, the Close button and five
            // paddings. With the designer sizes (label 35, button 23) and a tab height of 178,
            // this gives 178 + 70 + 23 + 50 = 321.
            if (tbType_Height + (2 * this.lblInstructions.Height) + this.Close_Button.Height + (_padding * 5) > form_Height)
                form_Height = tbType_Height + (2 * this.lblInstructions.Height) + this.Close_Button.Height + (_padding * 5);
        }
        /// <summary>
        /// The flow panels auto-size, so adding or changing incentive controls raises Resize here
        /// and the whole dialog is resized.
        /// </summary>
        private void FlpRebates_Resize(object sender, EventArgs e)
        {
            try
            {
                if (!this.IsFormLoaded)
                    return;

                this.ResizeForm();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        private void FlpTaxCredits_Resize(object sender, EventArgs e)
        {
            try
            {
                if (!this.IsFormLoaded)
                    return;

                this.ResizeForm();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Finds the entity and fuel type by substring search of the selected item's text. When
        /// several names occur in the text, the last one in list order is kept. When none occurs,
        /// the previous value stays.
        /// </summary>
        private void IcmbTaxCreditFuelAndEntity_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                foreach (Incentive i in this.TaxCredits)
                {
                    if (this.icmbTaxCreditFuelAndEntity.Text.Contains(i.Entity.ToString()))
                    {
                        this.taxcredit_entity = i.Entity;
                    }

                    if (i.FuelType != null)
                    {
                        if (this.icmbTaxCreditFuelAndEntity.Text.Contains(i.FuelType.Name))
                        {
                            this.taxcredit_fueltype = i.FuelType;
                        }
                    }
                }

                // Rebuilds the tax-credit tab for the new pair, which also reloads its limit
                // fields.
                this.UpdateGroupBoxControls(this.flpTaxCredits, this.TaxCredits, this.pnlMaxTaxCredit, this.taxcredit_entity, this.taxcredit_fueltype, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Rebate twin of the tax-credit handler. It sets rebate_entity and rebate_fueltype from
        /// the item text and rebuilds the rebate tab.
        /// </summary>
        private void IcmbRebateFuelAndEntity_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                foreach (Incentive i in this.Rebates)
                {
                    if (this.icmbRebateFuelAndEntity.Text.Contains(i.Entity.ToString()))
                    {
                        this.rebate_entity = i.Entity;
                    }

                    if (i.FuelType != null)
                    {
                        if (this.icmbRebateFuelAndEntity.Text.Contains(i.FuelType.Name))
                        {
                            this.rebate_fueltype = i.FuelType;
                        }
                    }
                }

                this.UpdateGroupBoxControls(this.flpRebates, this.Rebates, this.pnlMaxRebate, this.rebate_entity, this.rebate_fueltype, false);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Writes the typed max amount into the current pair's tax-credit limit. A blank or
        /// whitespace entry becomes null, and the box is then re-rendered empty.
        /// </summary>
        private void TxtTaxCreditMaxAmount_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.taxcredit_entity, true, this._isPV, this.taxcredit_fueltype);
                if (this.txtTaxCreditMaxAmount.Text.Trim().Length == 0)
                {
                    incentiveLimit.MaxAmount = null;
                    this.MapTaxCreditData();
                }
                else
                {
                    // Leave is detached while the validator runs, so a Leave raised during
                    // validation does not re-enter this handler. It is attached again afterwards.
                    this.txtTaxCreditMaxAmount.Leave -= this.TxtTaxCreditMaxAmount_Leave;
                    Tuple<bool, float?> result = CommonMethods.ValidateTextInputFloatOptional(this.txtTaxCreditMaxAmount, "Max amount", false, false);
                    // The validator's value is stored whatever its first item says. The box is
                    // reformatted from the stored value only when that first item is true.
                    incentiveLimit.MaxAmount = result.Item2;
                    if (result.Item1)
                    {
                        this.MapTaxCreditData();
                    }
                    this.txtTaxCreditMaxAmount.Leave += this.TxtTaxCreditMaxAmount_Leave;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Same flow as the max-amount handler, but for the tax-credit max percent. The current
        /// stored percent is passed to the validator along with the text box.
        /// </summary>
        private void TxtTaxCreditMaxPercent_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.taxcredit_entity, true, this._isPV, this.taxcredit_fueltype);
                if (this.txtTaxCreditMaxPercent.Text.Trim().Length == 0)
                {
                    incentiveLimit.MaxPercent = null;
                    this.MapTaxCreditData();
                }
                else
                {
                    this.txtTaxCreditMaxPercent.Leave -= this.TxtTaxCreditMaxPercent_Leave;
                    Tuple<bool, float?> result = CommonMethods.ValidatePercentInput(incentiveLimit.MaxPercent, this.txtTaxCreditMaxPercent, "Max percent", false, false, false);
                    incentiveLimit.MaxPercent = result.Item2;
                    if (result.Item1)
                    {
                        this.MapTaxCreditData();
                    }
                    this.txtTaxCreditMaxPercent.Leave += this.TxtTaxCreditMaxPercent_Leave;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Rebate version of the max-amount handler. It edits the limit found from rebate_entity
        /// and rebate_fueltype.
        /// </summary>
        private void TxtRebateMaxAmount_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.rebate_entity, false, this._isPV, this.rebate_fueltype);
                if (this.txtRebateMaxAmount.Text.Trim().Length == 0)
                {
                    incentiveLimit.MaxAmount = null;
                    this.MapRebateData();
                }
                else
                {
                    this.txtRebateMaxAmount.Leave -= this.TxtRebateMaxAmount_Leave;
                    Tuple<bool, float?> result = CommonMethods.ValidateTextInputFloatOptional(this.txtRebateMaxAmount, "Max amount", false, false);
                    incentiveLimit.MaxAmount = result.Item2;
                    if (result.Item1)
                    {
                        this.MapRebateData();
                    }
                    this.txtRebateMaxAmount.Leave += this.TxtRebateMaxAmount_Leave;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Rebate version of the max-percent handler. An empty box clears MaxPercent to null.
        /// </summary>
        private void TxtRebateMaxPercent_Leave(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.rebate_entity, false, this._isPV, this.rebate_fueltype);
                if (this.txtRebateMaxPercent.Text.Trim().Length == 0)
                {
                    incentiveLimit.MaxPercent = null;
                    this.MapRebateData();
                }
                else
                {
                    this.txtRebateMaxPercent.Leave -= this.TxtRebateMaxPercent_Leave;
                    Tuple<bool, float?> result = CommonMethods.ValidatePercentInput(incentiveLimit.MaxPercent, this.txtRebateMaxPercent, "Max percent", false, false, false);
                    incentiveLimit.MaxPercent = result.Item2;
                    if (result.Item1)
                    {
                        this.MapRebateData();
                    }
                    this.txtRebateMaxPercent.Leave += this.TxtRebateMaxPercent_Leave;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        private void BtnHelp_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                // Opens the help page at the site-input anchor.
                CommonMethods.GoToHelp("inputs.html#site-input-screen");
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Copies the check box state into the current pair's tax-credit limit. MapTaxCreditData
        /// detaches this handler while it loads the stored value.
        /// </summary>
        private void ChkTaxCreditApplyToRef_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.taxcredit_entity, true, this._isPV, this.taxcredit_fueltype);
                incentiveLimit.ApplyToRef = this.chkTaxCreditApplyToRef.Checked;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
        /// <summary>
        /// Copies the check box state into the current pair's rebate limit. MapRebateData detaches
        /// this handler while it loads the stored value.
        /// </summary>
        private void ChkRebateApplyToRef_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                IncentiveLimit incentiveLimit = this._economics.GetIncentiveLimit(this.rebate_entity, false, this._isPV, this.rebate_fueltype);
                incentiveLimit.ApplyToRef = this.chkRebateApplyToRef.Checked;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
