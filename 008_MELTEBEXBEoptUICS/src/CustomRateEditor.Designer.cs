namespace MELTEBEX.BEopt.UICS
{
    partial class CustomRateEditor
    {
        private System.ComponentModel.IContainer components = null;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CustomRateEditor));
            this.lblRateName = new System.Windows.Forms.Label();
            this.txtRateName = new System.Windows.Forms.TextBox();
            this.lblUtilityName = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.txtMonthlyFixedCharge = new System.Windows.Forms.TextBox();
            this.lblMonthlyFixedChargeUnits = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.lblDescription = new System.Windows.Forms.Label();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.txtUtilityName = new System.Windows.Forms.TextBox();
            this.txtBanner = new System.Windows.Forms.TextBox();
            this.lblRateType = new System.Windows.Forms.Label();
            this.cmbRateType = new System.Windows.Forms.ComboBox();
            this.lblMonthlyFixedCharge = new System.Windows.Forms.Label();
            this.txtMonthlyMinCharge = new System.Windows.Forms.TextBox();
            this.lblMonthlyMinChargeUnits = new System.Windows.Forms.Label();
            this.lblMonthlyMinCharge = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblRateName
            // 
            this.lblRateName.AutoSize = true;
            this.lblRateName.Location = new System.Drawing.Point(12, 34);
            this.lblRateName.Name = "lblRateName";
            this.lblRateName.Size = new System.Drawing.Size(61, 13);
            this.lblRateName.TabIndex = 5;
            this.lblRateName.Text = "Rate Name";
            // 
            // txtRateName
            // 
            this.txtRateName.Location = new System.Drawing.Point(104, 31);
            this.txtRateName.Name = "txtRateName";
            this.txtRateName.Size = new System.Drawing.Size(322, 20);
            this.txtRateName.TabIndex = 6;
            // 
            // lblUtilityName
            // 
            this.lblUtilityName.AutoSize = true;
            this.lblUtilityName.Location = new System.Drawing.Point(12, 60);
            this.lblUtilityName.Name = "lblUtilityName";
            this.lblUtilityName.Size = new System.Drawing.Size(63, 13);
            this.lblUtilityName.TabIndex = 7;
            this.lblUtilityName.Text = "Utility Name";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(910, 682);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 10;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(829, 682);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 11;
            this.btnOK.Text = "Save";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.Location = new System.Drawing.Point(12, 682);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(75, 23);
            this.btnHelp.TabIndex = 11;
            this.btnHelp.Text = "Help";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.BtnHelp_Click);
            // 
            // txtMonthlyFixedCharge
            // 
            this.txtMonthlyFixedCharge.Location = new System.Drawing.Point(104, 83);
            this.txtMonthlyFixedCharge.Name = "txtMonthlyFixedCharge";
            this.txtMonthlyFixedCharge.Size = new System.Drawing.Size(33, 20);
            this.txtMonthlyFixedCharge.TabIndex = 8;
            // 
            // lblMonthlyFixedChargeUnits
            // 
            this.lblMonthlyFixedChargeUnits.AutoSize = true;
            this.lblMonthlyFixedChargeUnits.Location = new System.Drawing.Point(143, 86);
            this.lblMonthlyFixedChargeUnits.Name = "lblMonthlyFixedChargeUnits";
            this.lblMonthlyFixedChargeUnits.Size = new System.Drawing.Size(47, 13);
            this.lblMonthlyFixedChargeUnits.TabIndex = 14;
            this.lblMonthlyFixedChargeUnits.Text = "$/month";
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.tabControl1.Location = new System.Drawing.Point(12, 162);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(973, 509);
            this.tabControl1.TabIndex = 15;
            // 
            // lblDescription
            // 
            this.lblDescription.AutoSize = true;
            this.lblDescription.Location = new System.Drawing.Point(479, 34);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new System.Drawing.Size(60, 13);
            this.lblDescription.TabIndex = 16;
            this.lblDescription.Text = "Description";
            // 
            // txtDescription
            // 
            this.txtDescription.Location = new System.Drawing.Point(545, 31);
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtDescription.Size = new System.Drawing.Size(433, 98);
            this.txtDescription.TabIndex = 9;
            // 
            // txtUtilityName
            // 
            this.txtUtilityName.Location = new System.Drawing.Point(104, 57);
            this.txtUtilityName.Name = "txtUtilityName";
            this.txtUtilityName.Size = new System.Drawing.Size(322, 20);
            this.txtUtilityName.TabIndex = 7;
            // 
            // txtBanner
            // 
            this.txtBanner.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBanner.BackColor = System.Drawing.SystemColors.Info;
            this.txtBanner.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.txtBanner.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtBanner.Location = new System.Drawing.Point(0, 0);
            this.txtBanner.Name = "txtBanner";
            this.txtBanner.ReadOnly = true;
            this.txtBanner.Size = new System.Drawing.Size(998, 20);
            this.txtBanner.TabIndex = 17;
            this.txtBanner.TabStop = false;
            this.txtBanner.Text = "This is a system option.  Some values can't be changed.";
            this.txtBanner.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtBanner.Visible = false;
            // 
            // lblRateType
            // 
            this.lblRateType.AutoSize = true;
            this.lblRateType.Location = new System.Drawing.Point(12, 138);
            this.lblRateType.Name = "lblRateType";
            this.lblRateType.Size = new System.Drawing.Size(57, 13);
            this.lblRateType.TabIndex = 18;
            this.lblRateType.Text = "Rate Type";
            // 
            // cmbRateType
            // 
            this.cmbRateType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbRateType.FormattingEnabled = true;
            this.cmbRateType.Items.AddRange(new object[] {
            "Time-of-Use and/or Tiered",
            "Real-Time Pricing (8760)"});
            this.cmbRateType.Location = new System.Drawing.Point(104, 135);
            this.cmbRateType.Name = "cmbRateType";
            this.cmbRateType.Size = new System.Drawing.Size(156, 21);
            this.cmbRateType.TabIndex = 19;
            this.cmbRateType.SelectedIndexChanged += new System.EventHandler(this.CmbRateType_SelectedIndexChanged);
            // 
            // lblMonthlyFixedCharge
            // 
            this.lblMonthlyFixedCharge.AutoSize = true;
            this.lblMonthlyFixedCharge.Location = new System.Drawing.Point(12, 86);
            this.lblMonthlyFixedCharge.Name = "lblMonthlyFixedCharge";
            this.lblMonthlyFixedCharge.Size = new System.Drawing.Size(69, 13);
            this.lblMonthlyFixedCharge.TabIndex = 7;
            this.lblMonthlyFixedCharge.Text = "Fixed Charge";
            // 
            // txtMonthlyMinCharge
            // 
            this.txtMonthlyMinCharge.Location = new System.Drawing.Point(104, 109);
            this.txtMonthlyMinCharge.Name = "txtMonthlyMinCharge";
            this.txtMonthlyMinCharge.Size = new System.Drawing.Size(33, 20);
            this.txtMonthlyMinCharge.TabIndex = 8;
            // 
            // lblMonthlyMinChargeUnits
            // 
            this.lblMonthlyMinChargeUnits.AutoSize = true;
            this.lblMonthlyMinChargeUnits.Location = new System.Drawing.Point(143, 112);
            this.lblMonthlyMinChargeUnits.Name = "lblMonthlyMinChargeUnits";
            this.lblMonthlyMinChargeUnits.Size = new System.Drawing.Size(47, 13);
            this.lblMonthlyMinChargeUnits.TabIndex = 14;
            this.lblMonthlyMinChargeUnits.Text = "$/month";
            // 
            // lblMonthlyMinCharge
            // 
            this.lblMonthlyMinCharge.AutoSize = true;
            this.lblMonthlyMinCharge.Location = new System.Drawing.Point(12, 112);
            this.lblMonthlyMinCharge.Name = "lblMonthlyMinCharge";
            this.lblMonthlyMinCharge.Size = new System.Drawing.Size(85, 13);
            this.lblMonthlyMinCharge.TabIndex = 7;
            this.lblMonthlyMinCharge.Text = "Minimum Charge";
            // 
            // CustomRateEditor
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(997, 716);
            this.Controls.Add(this.cmbRateType);
            this.Controls.Add(this.lblRateType);
            this.Controls.Add(this.txtBanner);
            this.Controls.Add(this.txtUtilityName);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.lblMonthlyMinChargeUnits);
            this.Controls.Add(this.lblMonthlyFixedChargeUnits);
            this.Controls.Add(this.txtMonthlyMinCharge);
            this.Controls.Add(this.txtMonthlyFixedCharge);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblMonthlyMinCharge);
            this.Controls.Add(this.lblMonthlyFixedCharge);
            this.Controls.Add(this.lblUtilityName);
            this.Controls.Add(this.txtRateName);
            this.Controls.Add(this.lblRateName);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1013, 755);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1013, 755);
            this.Name = "CustomRateEditor";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Utility Rate Wizard";
            this.Load += new System.EventHandler(this.CustomRateEditor_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblRateName;
        private System.Windows.Forms.TextBox txtRateName;
        private System.Windows.Forms.Label lblUtilityName;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.TextBox txtMonthlyFixedCharge;
        private System.Windows.Forms.Label lblMonthlyFixedChargeUnits;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.Label lblDescription;
        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.TextBox txtUtilityName;
        private System.Windows.Forms.TextBox txtBanner;
        private System.Windows.Forms.Label lblRateType;
        private System.Windows.Forms.ComboBox cmbRateType;
        private System.Windows.Forms.Label lblMonthlyFixedCharge;
        private System.Windows.Forms.TextBox txtMonthlyMinCharge;
        private System.Windows.Forms.Label lblMonthlyMinChargeUnits;
        private System.Windows.Forms.Label lblMonthlyMinCharge;
    }
}
