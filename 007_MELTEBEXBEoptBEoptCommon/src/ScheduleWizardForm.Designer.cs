namespace MELTEBEX.BEopt.BEoptCommon
{
    partial class ScheduleWizardForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScheduleWizardForm));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.lblInstructions = new System.Windows.Forms.Label();
            this.txtBanner = new System.Windows.Forms.TextBox();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.lblScheduleType = new System.Windows.Forms.Label();
            this.cmbScheduleType = new System.Windows.Forms.ComboBox();
            this.lblComparison = new System.Windows.Forms.Label();
            this.cmbComparison = new BEoptComboBox();
            this.cmbOptionComparison = new BEoptComboBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(653, 489);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 13;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(734, 489);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 12;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.Location = new System.Drawing.Point(12, 489);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(75, 23);
            this.btnHelp.TabIndex = 13;
            this.btnHelp.Text = "Help";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.BtnHelp_Click);
            // 
            // lblInstructions
            // 
            this.lblInstructions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblInstructions.Location = new System.Drawing.Point(9, 27);
            this.lblInstructions.Name = "lblInstructions";
            this.lblInstructions.Size = new System.Drawing.Size(800, 28);
            this.lblInstructions.TabIndex = 16;
            this.lblInstructions.Text = "Instructions";
            // 
            // txtBanner
            // 
            this.txtBanner.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBanner.BackColor = System.Drawing.SystemColors.Info;
            this.txtBanner.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtBanner.Font = new System.Drawing.Font(this.Font.FontFamily, this.Font.Size, System.Drawing.FontStyle.Bold);
            this.txtBanner.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtBanner.Location = new System.Drawing.Point(1, 0);
            this.txtBanner.Name = "txtBanner";
            this.txtBanner.ReadOnly = true;
            this.txtBanner.Size = new System.Drawing.Size(821, 20);
            this.txtBanner.TabIndex = 18;
            this.txtBanner.TabStop = false;
            this.txtBanner.Text = "This is a system option.  Some values can't be changed.";
            this.txtBanner.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtBanner.Visible = false;
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Location = new System.Drawing.Point(12, 95);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(797, 388);
            this.tabControl1.TabIndex = 19;
            // 
            // lblScheduleType
            // 
            this.lblScheduleType.AutoSize = true;
            this.lblScheduleType.Location = new System.Drawing.Point(9, 70);
            this.lblScheduleType.Name = "lblScheduleType";
            this.lblScheduleType.Size = new System.Drawing.Size(82, 13);
            this.lblScheduleType.TabIndex = 20;
            this.lblScheduleType.Text = "Schedule Type:";
            // 
            // cmbScheduleType
            // 
            this.cmbScheduleType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbScheduleType.FormattingEnabled = true;
            this.cmbScheduleType.Location = new System.Drawing.Point(97, 67);
            this.cmbScheduleType.Name = "cmbScheduleType";
            this.cmbScheduleType.Size = new System.Drawing.Size(168, 21);
            this.cmbScheduleType.TabIndex = 21;
            // 
            // lblComparison
            // 
            this.lblComparison.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblComparison.AutoSize = true;
            this.lblComparison.Location = new System.Drawing.Point(383, 70);
            this.lblComparison.Name = "lblComparison";
            this.lblComparison.Size = new System.Drawing.Size(52, 13);
            this.lblComparison.TabIndex = 22;
            this.lblComparison.Text = "Compare:";
            this.lblComparison.Visible = false;
            // 
            // cmbComparison
            // 
            this.cmbComparison.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbComparison.BackColor = System.Drawing.Color.Moccasin;
            this.cmbComparison.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cmbComparison.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbComparison.FormattingEnabled = true;
            this.cmbComparison.Location = new System.Drawing.Point(628, 67);
            this.cmbComparison.Name = "cmbComparison";
            this.cmbComparison.Size = new System.Drawing.Size(181, 21);
            this.cmbComparison.TabIndex = 23;
            this.cmbComparison.Visible = false;
            this.cmbComparison.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.CmbComparison_DrawItem);
            // 
            // cmbOptionComparison
            // 
            this.cmbOptionComparison.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbOptionComparison.BackColor = System.Drawing.Color.Moccasin;
            this.cmbOptionComparison.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cmbOptionComparison.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbOptionComparison.FormattingEnabled = true;
            this.cmbOptionComparison.Location = new System.Drawing.Point(441, 67);
            this.cmbOptionComparison.Name = "cmbOptionComparison";
            this.cmbOptionComparison.Size = new System.Drawing.Size(181, 21);
            this.cmbOptionComparison.TabIndex = 23;
            this.cmbOptionComparison.Visible = false;
            this.cmbOptionComparison.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.CmbOptionComparison_DrawItem);
            // 
            // ScheduleWizardForm
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(821, 524);
            this.Controls.Add(this.cmbOptionComparison);
            this.Controls.Add(this.cmbComparison);
            this.Controls.Add(this.lblComparison);
            this.Controls.Add(this.cmbScheduleType);
            this.Controls.Add(this.lblScheduleType);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.txtBanner);
            this.Controls.Add(this.lblInstructions);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "ScheduleWizardForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Schedule Wizard";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.Label lblInstructions;
        private System.Windows.Forms.TextBox txtBanner;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.Label lblScheduleType;
        private System.Windows.Forms.ComboBox cmbScheduleType;
        private System.Windows.Forms.Label lblComparison;
        private BEoptComboBox cmbComparison;
        private BEoptComboBox cmbOptionComparison;
    }
}
