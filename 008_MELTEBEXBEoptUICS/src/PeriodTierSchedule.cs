/*
 * Edits the tier table of one rate period, with six rows that each pair a maximum usage box with a
 * rate box. MapValues clears all twelve boxes and refills them from this period's entry in the
 * first item of CustomRateEditor.utilityRate. SaveValues validates the boxes and appends a new
 * tier list to that same energyratestructure. Both depend on SetPeriodNumberAndColor having set
 * the period number first. SaveValues appends rather than writing at the period's index, so the
 * order in which periods are saved decides their order in the structure.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.UICS
{
    public class PeriodTierSchedule : UserControl
    {
        /// <summary>
        /// 1-based; MapValues reads energyratestructure at _periodNumber - 1, so it must be 1 or
        /// more before MapValues runs.
        /// </summary>
        private int _periodNumber;
        private System.Drawing.Color _periodColor;
        private IContainer components;
        private Label lblMax;
        private TextBox txtRate6;
        private TextBox txtRate5;
        private TextBox txtMax5;
        private TextBox txtRate4;
        private TextBox txtMax4;
        private TextBox txtRate3;
        private TextBox txtMax3;
        private TextBox txtRate2;
        private TextBox txtMax2;
        private TextBox txtRate1;
        private TextBox txtMax1;
        private Label lblPeriod;
        private Label lblRate;
        private TextBox txtMax6;

        /// <summary>
        /// Tier constructor.
        /// </summary>
        public PeriodTierSchedule(System.Drawing.Font parentFont)
        {
            // Set before InitializeComponent, which copies this.Font into the labels and text
            // boxes.
            this.Font = parentFont;
            InitializeComponent();
        }

        /// <summary>
        /// The period colour shows only while the control is enabled, so SetPeriodNumberAndColor
        /// must run first or the label gets an unset colour.
        /// </summary>
        public void SetEnabled(bool e)
        {
            this.Enabled = e;
            if (e)
            {
                lblPeriod.BackColor = this._periodColor;
            }
            else
            {
                lblPeriod.BackColor = System.Drawing.Color.Transparent;
            }
        }

        public void SetPeriodNumberAndColor(int periodNumber, System.Drawing.Color periodColor)
        {
            this.lblPeriod.Text = "Period " + periodNumber.ToString();
            this._periodNumber = periodNumber;
            this._periodColor = periodColor;
        }

        /// <summary>
        /// Makes all twelve boxes read-only; Enabled is left unchanged, so SaveValues still
        /// validates.
        /// </summary>
        internal void SetReadOnly()
        {
            txtMax1.ReadOnly = true;
            txtMax2.ReadOnly = true;
            txtMax3.ReadOnly = true;
            txtMax4.ReadOnly = true;
            txtMax5.ReadOnly = true;
            txtMax6.ReadOnly = true;
            txtRate1.ReadOnly = true;
            txtRate2.ReadOnly = true;
            txtRate3.ReadOnly = true;
            txtRate4.ReadOnly = true;
            txtRate5.ReadOnly = true;
            txtRate6.ReadOnly = true;
        }

        public void MapValues()
        {
            this.txtMax1.Text = string.Empty;
            this.txtMax2.Text = string.Empty;
            this.txtMax3.Text = string.Empty;
            this.txtMax4.Text = string.Empty;
            this.txtMax5.Text = string.Empty;
            this.txtMax6.Text = string.Empty;
            this.txtRate1.Text = string.Empty;
            this.txtRate2.Text = string.Empty;
            this.txtRate3.Text = string.Empty;
            this.txtRate4.Text = string.Empty;
            this.txtRate5.Text = string.Empty;
            this.txtRate6.Text = string.Empty;

            // The boxes are cleared first, so a missing structure or a period beyond its count
            // leaves the grid blank instead of showing another period's values.
            if (CustomRateEditor.utilityRate.Rate.items[0].energyratestructure == null)
                return;
            if (this._periodNumber > CustomRateEditor.utilityRate.Rate.items[0].energyratestructure.Count)
                return;

            // i is the 1-based row; tiers past the sixth are counted but never shown.
            int i = 1;
            foreach (ObjLibCS.EnergyRateStructureTier tier in CustomRateEditor.utilityRate.Rate.items[0].energyratestructure[this._periodNumber - 1])
            {
                string max = tier.max.ToString();
                string rate = tier.rate.ToString();

                if (i == 1)
                {
                    this.txtMax1.Text = max;
                    this.txtRate1.Text = rate;
                }
                else if (i == 2)
                {
                    this.txtMax2.Text = max;
                    this.txtRate2.Text = rate;
                }
                else if (i == 3)
                {
                    this.txtMax3.Text = max;
                    this.txtRate3.Text = rate;
                }
                else if (i == 4)
                {
                    this.txtMax4.Text = max;
                    this.txtRate4.Text = rate;
                }
                else if (i == 5)
                {
                    this.txtMax5.Text = max;
                    this.txtRate5.Text = rate;
                }
                else if (i == 6)
                {
                    this.txtMax6.Text = max;
                    this.txtRate6.Text = rate;
                }

                i += 1;
            }
        }

        public bool SaveValues()
        {
            // Validation runs only while the control is enabled; a disabled control goes straight
            // to building tiers from whatever text it holds.
            if (this.Enabled)
            {
                // Any filled box must parse as a float; empty boxes pass here, and their placement
                // is checked below.
                List<TextBox> allTextBoxes = new List<TextBox>() { this.txtMax1, this.txtMax2, this.txtMax3, this.txtMax4, this.txtMax5, this.txtMax6, this.txtRate1, this.txtRate2, this.txtRate3, this.txtRate4, this.txtRate5, this.txtRate6 };
                foreach (TextBox t in allTextBoxes)
                {
                    if (!string.IsNullOrEmpty(t.Text))
                    {
                        float v;
                        if (!float.TryParse(t.Text, out v))
                        {
                            MessageBox.Show("Tier value must be a number.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                            t.Focus();
                            t.SelectAll();
                            return false;
                        }
                    }
                }
                if (string.IsNullOrEmpty(this.txtRate1.Text))
                {
                    MessageBox.Show("Period " + this._periodNumber.ToString() + " has no Rate value specified for Tier 1.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    this.txtRate1.Focus();
                    this.txtRate1.SelectAll();
                    return false;
                }
                // last_not_blank ends as the number of filled rate boxes: the 0-based index of the
                // first blank one, or 6 when none is blank. With rates in boxes 1-3 it becomes 3,
                // and a filled box after a blank one fails as non-contiguous.
                int last_not_blank = -1;
                int counter = 0;
                List<TextBox> rateTextBoxes = new List<TextBox>() { this.txtRate1, this.txtRate2, this.txtRate3, this.txtRate4, this.txtRate5, this.txtRate6 };
                foreach (TextBox t in rateTextBoxes)
                {
                    counter += 1;
                    if (string.IsNullOrEmpty(t.Text))
                    {
                        if (last_not_blank == -1)
                        {
                            last_not_blank = counter - 1;
                        }
                    }
                    if (!string.IsNullOrEmpty(t.Text))
                    {
                        if (last_not_blank != -1)
                        {
                            MessageBox.Show("Tier Rate values for period " + this._periodNumber.ToString() + " must be contiguous.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                            t.Focus();
                            t.SelectAll();
                            return false;
                        }
                    }
                }
                if (last_not_blank == -1)
                {
                    last_not_blank = 6;
                }

                // Tier Max Use
                TextBox maxWarningBoxLocation = this.txtMax1;
                // Counts filled Max boxes the same way, except that six filled boxes give 5
                // instead of 6, so six Max values pass alongside six rates.
                int last_not_blank2 = -1;
                counter = 0;
                // Starting at -1, the first Max must exceed -1, and each later one must be
                // strictly greater than the one before; equal values fail.
                float lastMax = -1;
                List<TextBox> maxTextBoxes = new List<TextBox>() { this.txtMax1, this.txtMax2, this.txtMax3, this.txtMax4, this.txtMax5, this.txtMax6 };
                foreach (TextBox t in maxTextBoxes)
                {
                    counter += 1;
                    if (string.IsNullOrEmpty(t.Text))
                    {
                        if (last_not_blank2 == -1)
                        {
                            last_not_blank2 = counter - 1;
                            if (last_not_blank2 >= 1)
                                maxWarningBoxLocation = maxTextBoxes[last_not_blank2 - 1];
                        }
                    }
                    if (!string.IsNullOrEmpty(t.Text))
                    {
                        if (last_not_blank2 != -1)
                        {
                            MessageBox.Show("Tier Max Use values for period " + this._periodNumber.ToString() + " must be contiguous.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                            t.Focus();
                            t.SelectAll();
                            return false;
                        }
                        if (!string.IsNullOrEmpty(t.Text))
                        {
                            float thisMax = float.Parse(t.Text);
                            if (thisMax <= lastMax)
                            {
                                MessageBox.Show("Tier Max Use values for period " + this._periodNumber.ToString() + " must be increasing.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                                t.Focus();
                                t.SelectAll();
                                return false;
                            }
                            lastMax = thisMax;
                        }
                    }
                }
                if (last_not_blank2 == -1)
                {
                    last_not_blank2 = 5;
                }

                // Max values must number exactly one fewer than rates: three rates need two Max
                // values (2 == 3 - 1), and a single rate needs none.
                if (last_not_blank2 != (last_not_blank - 1))
                {
                    MessageBox.Show("Period " + this._periodNumber.ToString() + " should have one less Max Use value than the number of Rate values.", "Validate Inputs", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    maxWarningBoxLocation.Focus();
                    maxWarningBoxLocation.SelectAll();
                    return false;
                }
            }

            //All checks passed
            IList<ObjLibCS.EnergyRateStructureTier> erst = new List<ObjLibCS.EnergyRateStructureTier>();
            if (!string.IsNullOrEmpty(this.txtRate1.Text))
            {
                ObjLibCS.EnergyRateStructureTier newT = new ObjLibCS.EnergyRateStructureTier();
                newT.rate = float.Parse(this.txtRate1.Text);
                if (!string.IsNullOrEmpty(this.txtMax1.Text))
                    newT.max = float.Parse(this.txtMax1.Text);
                erst.Add(newT);
            }
            if (!string.IsNullOrEmpty(this.txtRate2.Text))
            {
                ObjLibCS.EnergyRateStructureTier newT = new ObjLibCS.EnergyRateStructureTier();
                newT.rate = float.Parse(this.txtRate2.Text);
                if (!string.IsNullOrEmpty(this.txtMax2.Text))
                    newT.max = float.Parse(this.txtMax2.Text);
                erst.Add(newT);
            }
            if (!string.IsNullOrEmpty(this.txtRate3.Text))
            {
                ObjLibCS.EnergyRateStructureTier newT = new ObjLibCS.EnergyRateStructureTier();
                newT.rate = float.Parse(this.txtRate3.Text);
                if (!string.IsNullOrEmpty(this.txtMax3.Text))
                    newT.max = float.Parse(this.txtMax3.Text);
                erst.Add(newT);
            }
            if (!string.IsNullOrEmpty(this.txtRate4.Text))
            {
                ObjLibCS.EnergyRateStructureTier newT = new ObjLibCS.EnergyRateStructureTier();
                newT.rate = float.Parse(this.txtRate4.Text);
                if (!string.IsNullOrEmpty(this.txtMax4.Text))
                    newT.max = float.Parse(this.txtMax4.Text);
                erst.Add(newT);
            }
            if (!string.IsNullOrEmpty(this.txtRate5.Text))
            {
                ObjLibCS.EnergyRateStructureTier newT = new ObjLibCS.EnergyRateStructureTier();
                newT.rate = float.Parse(this.txtRate5.Text);
                if (!string.IsNullOrEmpty(this.txtMax5.Text))
                    newT.max = float.Parse(this.txtMax5.Text);
                erst.Add(newT);
            }
            if (!string.IsNullOrEmpty(this.txtRate6.Text))
            {
                ObjLibCS.EnergyRateStructureTier newT = new ObjLibCS.EnergyRateStructureTier();
                newT.rate = float.Parse(this.txtRate6.Text);
                if (!string.IsNullOrEmpty(this.txtMax6.Text))
                    newT.max = float.Parse(this.txtMax6.Text);
                erst.Add(newT);
            }
            // Appends, so calling SaveValues twice for the same period adds two entries.
            CustomRateEditor.utilityRate.Rate.items[0].energyratestructure.Add(erst);
            return true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out two columns, Max at x=2 and rate at x=29, in rows 22 pixels apart from y=54,
        /// with tab order going Max then rate along each row. txtMax6 starts disabled because six
        /// rates need only five Max values.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblMax = new Label();
            this.txtRate6 = new TextBox();
            this.txtRate5 = new TextBox();
            this.txtMax5 = new TextBox();
            this.txtRate4 = new TextBox();
            this.txtMax4 = new TextBox();
            this.txtRate3 = new TextBox();
            this.txtMax3 = new TextBox();
            this.txtRate2 = new TextBox();
            this.txtMax2 = new TextBox();
            this.txtRate1 = new TextBox();
            this.txtMax1 = new TextBox();
            this.lblPeriod = new Label();
            this.lblRate = new Label();
            this.txtMax6 = new TextBox();
            this.SuspendLayout();
            // 
            // lblMax
            // 
            this.lblMax.Font = this.Font;
            this.lblMax.Location = new System.Drawing.Point(1, 25);
            this.lblMax.Name = "lblMax";
            this.lblMax.Size = new System.Drawing.Size(34, 26);
            this.lblMax.TabIndex = 22;
            this.lblMax.Text = "Max kWh";
            this.lblMax.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // txtRate6
            // 
            this.txtRate6.BorderStyle = BorderStyle.FixedSingle;
            this.txtRate6.Font = this.Font;
            this.txtRate6.Location = new System.Drawing.Point(29, 164);
            this.txtRate6.Name = "txtRate6";
            this.txtRate6.Size = new System.Drawing.Size(38, 18);
            this.txtRate6.TabIndex = 12;
            // 
            // txtRate5
            // 
            this.txtRate5.BorderStyle = BorderStyle.FixedSingle;
            this.txtRate5.Font = this.Font;
            this.txtRate5.Location = new System.Drawing.Point(29, 142);
            this.txtRate5.Name = "txtRate5";
            this.txtRate5.Size = new System.Drawing.Size(38, 18);
            this.txtRate5.TabIndex = 10;
            // 
            // txtMax5
            // 
            this.txtMax5.BorderStyle = BorderStyle.FixedSingle;
            this.txtMax5.Font = this.Font;
            this.txtMax5.Location = new System.Drawing.Point(2, 142);
            this.txtMax5.Name = "txtMax5";
            this.txtMax5.Size = new System.Drawing.Size(25, 18);
            this.txtMax5.TabIndex = 9;
            // 
            // txtRate4
            // 
            this.txtRate4.BorderStyle = BorderStyle.FixedSingle;
            this.txtRate4.Font = this.Font;
            this.txtRate4.Location = new System.Drawing.Point(29, 120);
            this.txtRate4.Name = "txtRate4";
            this.txtRate4.Size = new System.Drawing.Size(38, 18);
            this.txtRate4.TabIndex = 8;
            // 
            // txtMax4
            // 
            this.txtMax4.BorderStyle = BorderStyle.FixedSingle;
            this.txtMax4.Font = this.Font;
            this.txtMax4.Location = new System.Drawing.Point(2, 120);
            this.txtMax4.Name = "txtMax4";
            this.txtMax4.Size = new System.Drawing.Size(25, 18);
            this.txtMax4.TabIndex = 7;
            // 
            // txtRate3
            // 
            this.txtRate3.BorderStyle = BorderStyle.FixedSingle;
            this.txtRate3.Font = this.Font;
            this.txtRate3.Location = new System.Drawing.Point(29, 98);
            this.txtRate3.Name = "txtRate3";
            this.txtRate3.Size = new System.Drawing.Size(38, 18);
            this.txtRate3.TabIndex = 6;
            // 
            // txtMax3
            // 
            this.txtMax3.BorderStyle = BorderStyle.FixedSingle;
            this.txtMax3.Font = this.Font;
            this.txtMax3.Location = new System.Drawing.Point(2, 98);
            this.txtMax3.Name = "txtMax3";
            this.txtMax3.Size = new System.Drawing.Size(25, 18);
            this.txtMax3.TabIndex = 5;
            // 
            // txtRate2
            // 
            this.txtRate2.BorderStyle = BorderStyle.FixedSingle;
            this.txtRate2.Font = this.Font;
            this.txtRate2.Location = new System.Drawing.Point(29, 76);
            this.txtRate2.Name = "txtRate2";
            this.txtRate2.Size = new System.Drawing.Size(38, 18);
            this.txtRate2.TabIndex = 4;
            // 
            // txtMax2
            // 
            this.txtMax2.BorderStyle = BorderStyle.FixedSingle;
            this.txtMax2.Font = this.Font;
            this.txtMax2.Location = new System.Drawing.Point(2, 76);
            this.txtMax2.Name = "txtMax2";
            this.txtMax2.Size = new System.Drawing.Size(25, 18);
            this.txtMax2.TabIndex = 3;
            // 
            // txtRate1
            // 
            this.txtRate1.BorderStyle = BorderStyle.FixedSingle;
            this.txtRate1.Font = this.Font;
            this.txtRate1.Location = new System.Drawing.Point(29, 54);
            this.txtRate1.Name = "txtRate1";
            this.txtRate1.Size = new System.Drawing.Size(38, 18);
            this.txtRate1.TabIndex = 2;
            // 
            // txtMax1
            // 
            this.txtMax1.BorderStyle = BorderStyle.FixedSingle;
            this.txtMax1.Font = this.Font;
            this.txtMax1.Location = new System.Drawing.Point(2, 54);
            this.txtMax1.Name = "txtMax1";
            this.txtMax1.Size = new System.Drawing.Size(25, 18);
            this.txtMax1.TabIndex = 1;
            // 
            // lblPeriod
            // 
            this.lblPeriod.Location = new System.Drawing.Point(-1, 0);
            this.lblPeriod.Name = "lblPeriod";
            this.lblPeriod.Size = new System.Drawing.Size(73, 21);
            this.lblPeriod.TabIndex = 23;
            this.lblPeriod.Text = "label1";
            this.lblPeriod.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblRate
            // 
            this.lblRate.Font = this.Font;
            this.lblRate.Location = new System.Drawing.Point(30, 25);
            this.lblRate.Name = "lblRate";
            this.lblRate.Size = new System.Drawing.Size(40, 26);
            this.lblRate.TabIndex = 21;
            this.lblRate.Text = "$/kWh";
            this.lblRate.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // txtMax6
            // 
            this.txtMax6.BorderStyle = BorderStyle.FixedSingle;
            this.txtMax6.Enabled = false;
            this.txtMax6.Font = this.Font;
            this.txtMax6.Location = new System.Drawing.Point(2, 164);
            this.txtMax6.Name = "txtMax6";
            this.txtMax6.Size = new System.Drawing.Size(25, 18);
            this.txtMax6.TabIndex = 11;
            // 
            // PeriodTierSchedule
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            this.Controls.Add(this.lblPeriod);
            this.Controls.Add(this.lblRate);
            this.Controls.Add(this.lblMax);
            this.Controls.Add(this.txtRate6);
            this.Controls.Add(this.txtRate5);
            this.Controls.Add(this.txtMax6);
            this.Controls.Add(this.txtMax5);
            this.Controls.Add(this.txtRate4);
            this.Controls.Add(this.txtMax4);
            this.Controls.Add(this.txtRate3);
            this.Controls.Add(this.txtMax3);
            this.Controls.Add(this.txtRate2);
            this.Controls.Add(this.txtMax2);
            this.Controls.Add(this.txtRate1);
            this.Controls.Add(this.txtMax1);
            this.Name = "PeriodTierSchedule";
            this.Size = new System.Drawing.Size(71, 188);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
