/*
 * Modal dialog that edits a BEoptCase's demand-response settings: whether the signals are on, how
 * many events there are, which signal drives them, and which days they may fall on. The
 * constructor builds an enum-to-label map for the day type and the signal type, fills each combo
 * box from it, and selects the case's stored value. When the stored value has no entry in the
 * list, it writes a default back into the case. The change handlers are attached only after this
 * loading is done, and each one writes straight into the case, so closing the dialog keeps every
 * edit. SetControlsState greys out controls according to the case's output and enabled flags.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;
using System.IO;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using System.Collections.Generic;

namespace MELTEBEX.BEopt.UICS
{
	public class SiteControlDemandResponse : System.Windows.Forms.Form
	{
        #region Variables

        /// <summary>
        /// Case being edited; every handler writes to it directly, with no copy kept for undo.
        /// </summary>
        private MELTEBEX.BEopt.ObjLibCS.BEoptCase _case;
        /// <summary>
        /// Display label for each day type; the combo box holds these strings, and the handlers map
        /// a selection back to its enum by comparing labels.
        /// </summary>
        private IDictionary<CommonEnums.DemandResponseDayType, string> DayTypeDict;
        /// <summary>
        /// Display label for each signal type; it holds two or four entries depending on the case.
        /// </summary>
        private IDictionary<CommonEnums.DemandResponseSignalType, string> SignalTypeDict;

        #endregion

        #region Initialization

        public SiteControlDemandResponse(BEoptCase aCase)
		{
			InitializeComponent();
			_case = aCase;

            DayTypeDict = new Dictionary<CommonEnums.DemandResponseDayType, string>();
            DayTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseDayType.Any, "All days");
            DayTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseDayType.Weekday, "Weekdays only");
            DayTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseDayType.Weekend, "Weekends only");

            SignalTypeDict = new Dictionary<CommonEnums.DemandResponseSignalType, string>();
            SignalTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseSignalType.AvgDailyTemp, "Daily avg temperature");
            SignalTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseSignalType.MaxDailyTemp, "Daily max temperature");
            // TDV signals are offered only for cases marked California-utility-test ready. If any
            // other case has a stored TDV signal type, that type finds no combo entry and is reset
            // to AvgDailyTemp below.
            if (_case.isCaliforniaUtilityTestReady)
            {
                SignalTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseSignalType.AvgDailyTDV, "Daily avg TDV");
                SignalTypeDict.Add(MELTEBEX.BEopt.BEoptCommon.CommonEnums.DemandResponseSignalType.MaxDailyTDV, "Daily max TDV");
            }

            // Items are added in enum declaration order, skipping values without a label, so an
            // item's index follows that order rather than the enum's numeric value.
            foreach (CommonEnums.DemandResponseDayType rt in Enum.GetValues(typeof(CommonEnums.DemandResponseDayType)))
            {
                if (DayTypeDict.ContainsKey(rt))
                {
                    this.cmbDayTypes.Items.Add(DayTypeDict[rt]);
                    if (aCase.DemandResponseDayType == rt)
                    {
                        // The item just added is the last one, so Count - 1 is its index.
                        this.cmbDayTypes.SelectedIndex = this.cmbDayTypes.Items.Count - 1;
                    }
                }
            }

            // A stored value with no listed entry leaves the selection at -1. Weekday is then
            // saved into the case and selected, so the form and the case agree.
            if (this.cmbDayTypes.SelectedIndex == -1)
            {
                aCase.DemandResponseDayType = CommonEnums.DemandResponseDayType.Weekday;
                this.cmbDayTypes.SelectedItem = DayTypeDict[aCase.DemandResponseDayType];
            }

            foreach (CommonEnums.DemandResponseSignalType rt in Enum.GetValues(typeof(CommonEnums.DemandResponseSignalType)))
            {
                if (SignalTypeDict.ContainsKey(rt))
                {
                    this.cmbSignalType.Items.Add(SignalTypeDict[rt]);
                    if (aCase.DemandResponseSignalType == rt)
                    {
                        this.cmbSignalType.SelectedIndex = this.cmbSignalType.Items.Count - 1;
                    }
                }
            }

            // The same fallback applies to the signal type, with AvgDailyTemp as the default.
            if (this.cmbSignalType.SelectedIndex == -1)
            {
                aCase.DemandResponseSignalType = CommonEnums.DemandResponseSignalType.AvgDailyTemp;
                this.cmbSignalType.SelectedItem = SignalTypeDict[aCase.DemandResponseSignalType];
            }

            this.chkEnableDR.Checked = aCase.DemandResponseEnabled;
            this.txtNumEvents.Text = aCase.DemandResponseNumEvents.ToString();

            // The handlers are attached only after all the selections and text above are set.
            // Attached earlier, the loading would fire them, and they would write values back into
            // the case while it is still being read.
            cmbDayTypes.SelectedIndexChanged += new System.EventHandler(this.cmbDayTypes_SelectedIndexChanged);
            cmbSignalType.SelectedIndexChanged += new System.EventHandler(this.cmbSignalType_SelectedIndexChanged);
            chkEnableDR.CheckedChanged += new System.EventHandler(this.chkEnableDR_CheckedChanged);
            txtNumEvents.TextChanged += new System.EventHandler(this.txtNumEvents_TextChanged);
            
            // Must run after the checkbox is loaded, because SetControlsState reads the case's
            // enabled flag.
            SetControlsState();
		}

        private void SetControlsState()
        {
            // A case that has output locks the whole dialog. Otherwise the detail controls follow
            // the enabled flag. For example, with no output and demand response off, only the
            // checkbox can be used.
            this.chkEnableDR.Enabled = !this._case.hasOutput;
            this.lblNumEvents.Enabled = !this._case.hasOutput && this._case.DemandResponseEnabled;
            this.txtNumEvents.Enabled = !this._case.hasOutput && this._case.DemandResponseEnabled;
            this.lblEventTypes.Enabled = !this._case.hasOutput && this._case.DemandResponseEnabled;
            this.cmbDayTypes.Enabled = !this._case.hasOutput && this._case.DemandResponseEnabled;
            this.lblSignalType.Enabled = !this._case.hasOutput && this._case.DemandResponseEnabled;
            this.cmbSignalType.Enabled = !this._case.hasOutput && this._case.DemandResponseEnabled;
        }

        #endregion

        #region Events

        private void txtNumEvents_TextChanged(System.Object sender, System.EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                int num;
                // Empty or non-numeric text returns without changing the case, so the last valid
                // number is kept.
                bool success = Int32.TryParse(this.txtNumEvents.Text, out num);
                if (!success) { return; }
                // The value is clamped to 1..365 before it is stored, but the text box is not
                // rewritten. Typing 400 stores 365 while the box still shows 400, and 0 stores 1.
                if (num > 365) { num = 365; }
                if (num < 1) { num = 1; }
                _case.DemandResponseNumEvents = num;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void chkEnableDR_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // The detail controls are re-enabled or greyed out at once to match the new flag.
                _case.DemandResponseEnabled = this.chkEnableDR.Checked;
                SetControlsState();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void cmbSignalType_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                foreach (CommonEnums.DemandResponseSignalType rt in Enum.GetValues(typeof(CommonEnums.DemandResponseSignalType)))
                {
                    // The selected label is matched back to its enum value. Labels are distinct,
                    // so at most one value matches and is stored.
                    if (SignalTypeDict.ContainsKey(rt) && SignalTypeDict[rt] == this.cmbSignalType.SelectedItem.ToString())
                    {
                        _case.DemandResponseSignalType = rt;
                    }
                }
            }
            catch (System.Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void cmbDayTypes_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                foreach (CommonEnums.DemandResponseDayType rt in Enum.GetValues(typeof(CommonEnums.DemandResponseDayType)))
                {
                    // Same label-to-enum lookup as for the signal type, over the day-type labels.
                    if (DayTypeDict[rt] == this.cmbDayTypes.SelectedItem.ToString())
                    {
                        _case.DemandResponseDayType = rt;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        // Help
        private void btnHelp_Click(System.Object sender, System.EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                // The help file is resolved relative to the application's startup folder and
                // opened at a fixed topic id.
                string helpFile = Path.Combine(ApplicationInfo.StartupPath, Settings.Default.HelpFile);
                Help.ShowHelp(this, helpFile, HelpNavigator.TopicId, "1225");
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        #endregion

        #region Designer

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
		{
			// Releases the designer's component container only on an explicit dispose, then lets
			// the base form release its controls.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox chkEnableDR;
        private System.Windows.Forms.Label lblNumEvents;
        private System.Windows.Forms.TextBox txtNumEvents;
        private System.Windows.Forms.Label lblSignalType;
        private System.Windows.Forms.ComboBox cmbSignalType;
        private System.Windows.Forms.Label lblEventTypes;
        private System.Windows.Forms.ComboBox cmbDayTypes;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        /// <summary>
        /// DialogResult OK closes the modal dialog. No other step applies the edits, which are
        /// already in the case.
        /// </summary>
        internal System.Windows.Forms.Button Close_Button;
        internal System.Windows.Forms.Button btnHelp;

        //NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SiteControlDemandResponse));
            this.chkEnableDR = new System.Windows.Forms.CheckBox();
            this.lblNumEvents = new System.Windows.Forms.Label();
            this.txtNumEvents = new System.Windows.Forms.TextBox();
            this.lblSignalType = new System.Windows.Forms.Label();
            this.cmbSignalType = new System.Windows.Forms.ComboBox();
            this.lblEventTypes = new System.Windows.Forms.Label();
            this.cmbDayTypes = new System.Windows.Forms.ComboBox();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.Close_Button = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkEnableDR
            // 
            this.chkEnableDR.AutoSize = true;
            this.chkEnableDR.Location = new System.Drawing.Point(12, 17);
            this.chkEnableDR.Name = "chkEnableDR";
            this.chkEnableDR.Size = new System.Drawing.Size(181, 17);
            this.chkEnableDR.TabIndex = 0;
            this.chkEnableDR.Text = "Enable demand response signals";
            this.chkEnableDR.UseVisualStyleBackColor = true;
            // 
            // lblNumEvents
            // 
            this.lblNumEvents.AutoSize = true;
            this.lblNumEvents.Location = new System.Drawing.Point(40, 49);
            this.lblNumEvents.Name = "lblNumEvents";
            this.lblNumEvents.Size = new System.Drawing.Size(91, 13);
            this.lblNumEvents.TabIndex = 1;
            this.lblNumEvents.Text = "Number of events";
            // 
            // txtNumEvents
            // 
            this.txtNumEvents.Location = new System.Drawing.Point(152, 46);
            this.txtNumEvents.Name = "txtNumEvents";
            this.txtNumEvents.Size = new System.Drawing.Size(35, 20);
            this.txtNumEvents.TabIndex = 2;
            // 
            // lblSignalType
            // 
            this.lblSignalType.AutoSize = true;
            this.lblSignalType.Location = new System.Drawing.Point(40, 75);
            this.lblSignalType.Name = "lblSignalType";
            this.lblSignalType.Size = new System.Drawing.Size(59, 13);
            this.lblSignalType.TabIndex = 3;
            this.lblSignalType.Text = "Signal type";
            // 
            // cmbSignalType
            // 
            this.cmbSignalType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSignalType.FormattingEnabled = true;
            this.cmbSignalType.Location = new System.Drawing.Point(152, 71);
            this.cmbSignalType.Name = "cmbSignalType";
            this.cmbSignalType.Size = new System.Drawing.Size(136, 21);
            this.cmbSignalType.TabIndex = 4;
            // 
            // lblEventTypes
            // 
            this.lblEventTypes.AutoSize = true;
            this.lblEventTypes.Location = new System.Drawing.Point(40, 101);
            this.lblEventTypes.Name = "lblEventTypes";
            this.lblEventTypes.Size = new System.Drawing.Size(106, 13);
            this.lblEventTypes.TabIndex = 5;
            this.lblEventTypes.Text = "Events can occur on";
            // 
            // cmbDayTypes
            // 
            this.cmbDayTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbDayTypes.FormattingEnabled = true;
            this.cmbDayTypes.Location = new System.Drawing.Point(152, 98);
            this.cmbDayTypes.Name = "cmbDayTypes";
            this.cmbDayTypes.Size = new System.Drawing.Size(136, 21);
            this.cmbDayTypes.TabIndex = 6;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 133F));
            this.TableLayoutPanel1.Controls.Add(this.Close_Button, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.btnHelp, 0, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(12, 140);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(298, 29);
            this.TableLayoutPanel1.TabIndex = 37;
            // 
            // Close_Button
            // 
            this.Close_Button.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.Close_Button.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Close_Button.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close_Button.Location = new System.Drawing.Point(231, 3);
            this.Close_Button.Name = "Close_Button";
            this.Close_Button.Size = new System.Drawing.Size(64, 23);
            this.Close_Button.TabIndex = 1;
            this.Close_Button.Text = "Close";
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.btnHelp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnHelp.Location = new System.Drawing.Point(3, 3);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(64, 23);
            this.btnHelp.TabIndex = 1;
            this.btnHelp.Text = "Help";
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // SiteControlDemandResponse
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(322, 181);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.cmbDayTypes);
            this.Controls.Add(this.lblEventTypes);
            this.Controls.Add(this.cmbSignalType);
            this.Controls.Add(this.lblSignalType);
            this.Controls.Add(this.txtNumEvents);
            this.Controls.Add(this.lblNumEvents);
            this.Controls.Add(this.chkEnableDR);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SiteControlDemandResponse";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Demand Response";
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
