namespace MELTEBEX.BEopt.UICS
{
    partial class SiteControlIncentive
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SiteControlIncentive));
            this.pnlRecurringIncentive = new System.Windows.Forms.Panel();
            this.label17 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.txtIncentiveNomEscalation = new System.Windows.Forms.TextBox();
            this.label19 = new System.Windows.Forms.Label();
            this.txtIncentiveTerm = new System.Windows.Forms.TextBox();
            this.label20 = new System.Windows.Forms.Label();
            this.chkIncentiveType = new System.Windows.Forms.CheckBox();
            this.btnRemoveTier = new System.Windows.Forms.Button();
            this.btnAddTier = new System.Windows.Forms.Button();
            this.dgvIncentiveTiers = new System.Windows.Forms.DataGridView();
            this.ColumnTaxCreditTierNumberPerformance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnTaxCreditMinSavingsPerformance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnTaxCreditValueAtMinPerformance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnTaxCreditToNextTierPerformance = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.txtSimpleInput = new System.Windows.Forms.TextBox();
            this.lblSimpleInputUnits = new System.Windows.Forms.Label();
            this.chkDefineTiers = new System.Windows.Forms.CheckBox();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.pnlGraph = new System.Windows.Forms.Panel();
            this.lblGraphYaxis = new MELTEBEX.BEopt.BEoptCommon.VerticalLabel();
            this.lblGraphMaxXVal = new System.Windows.Forms.Label();
            this.lblGraphMinXVal = new System.Windows.Forms.Label();
            this.lblGraphMinYVal = new System.Windows.Forms.Label();
            this.lblGraphMaxYVal = new System.Windows.Forms.Label();
            this.pbGraph = new System.Windows.Forms.PictureBox();
            this.lblGraphXaxis = new System.Windows.Forms.Label();
            this.tmrResetFocus = new System.Windows.Forms.Timer(this.components);
            this.pnlRecurringIncentive.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvIncentiveTiers)).BeginInit();
            this.pnlGraph.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbGraph)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlRecurringIncentive
            // 
            this.pnlRecurringIncentive.Controls.Add(this.label17);
            this.pnlRecurringIncentive.Controls.Add(this.label18);
            this.pnlRecurringIncentive.Controls.Add(this.txtIncentiveNomEscalation);
            this.pnlRecurringIncentive.Controls.Add(this.label19);
            this.pnlRecurringIncentive.Controls.Add(this.txtIncentiveTerm);
            this.pnlRecurringIncentive.Controls.Add(this.label20);
            this.pnlRecurringIncentive.Location = new System.Drawing.Point(22, 107);
            this.pnlRecurringIncentive.Name = "pnlRecurringIncentive";
            this.pnlRecurringIncentive.Size = new System.Drawing.Size(224, 46);
            this.pnlRecurringIncentive.TabIndex = 256;
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new System.Drawing.Point(0, 26);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(122, 15);
            this.label17.TabIndex = 237;
            this.label17.Text = "Escalation (Nominal)";
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(178, 26);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(44, 15);
            this.label18.TabIndex = 239;
            this.label18.Text = "%/year";
            // 
            // txtIncentiveNomEscalation
            // 
            this.txtIncentiveNomEscalation.Location = new System.Drawing.Point(109, 23);
            this.txtIncentiveNomEscalation.Name = "txtIncentiveNomEscalation";
            this.txtIncentiveNomEscalation.Size = new System.Drawing.Size(63, 20);
            this.txtIncentiveNomEscalation.TabIndex = 235;
            this.txtIncentiveNomEscalation.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Location = new System.Drawing.Point(178, 3);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(36, 15);
            this.label19.TabIndex = 238;
            this.label19.Text = "years";
            // 
            // txtIncentiveTerm
            // 
            this.txtIncentiveTerm.Location = new System.Drawing.Point(109, 0);
            this.txtIncentiveTerm.Name = "txtIncentiveTerm";
            this.txtIncentiveTerm.Size = new System.Drawing.Size(63, 20);
            this.txtIncentiveTerm.TabIndex = 234;
            this.txtIncentiveTerm.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(0, 3);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(87, 15);
            this.label20.TabIndex = 236;
            this.label20.Text = "Incentive Term";
            // 
            // chkIncentiveType
            // 
            this.chkIncentiveType.AutoSize = true;
            this.chkIncentiveType.Location = new System.Drawing.Point(3, 3);
            this.chkIncentiveType.Name = "chkIncentiveType";
            this.chkIncentiveType.Size = new System.Drawing.Size(106, 19);
            this.chkIncentiveType.TabIndex = 255;
            this.chkIncentiveType.Text = "Incentive Type";
            this.chkIncentiveType.UseVisualStyleBackColor = true;
            this.chkIncentiveType.CheckedChanged += new System.EventHandler(this.ChkIncentiveType_CheckedChanged);
            // 
            // btnRemoveTier
            // 
            this.btnRemoveTier.Location = new System.Drawing.Point(448, 45);
            this.btnRemoveTier.Name = "btnRemoveTier";
            this.btnRemoveTier.Size = new System.Drawing.Size(20, 20);
            this.btnRemoveTier.TabIndex = 254;
            this.btnRemoveTier.Text = "-";
            this.btnRemoveTier.UseVisualStyleBackColor = true;
            this.btnRemoveTier.Click += new System.EventHandler(this.BtnRemoveTier_Click);
            // 
            // btnAddTier
            // 
            this.btnAddTier.Location = new System.Drawing.Point(448, 26);
            this.btnAddTier.Name = "btnAddTier";
            this.btnAddTier.Size = new System.Drawing.Size(20, 20);
            this.btnAddTier.TabIndex = 253;
            this.btnAddTier.Text = "+";
            this.btnAddTier.UseVisualStyleBackColor = true;
            this.btnAddTier.Click += new System.EventHandler(this.BtnAddTier_Click);
            // 
            // dgvIncentiveTiers
            // 
            this.dgvIncentiveTiers.AllowUserToAddRows = false;
            this.dgvIncentiveTiers.AllowUserToDeleteRows = false;
            this.dgvIncentiveTiers.AllowUserToResizeColumns = false;
            this.dgvIncentiveTiers.AllowUserToResizeRows = false;
            this.dgvIncentiveTiers.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders;
            this.dgvIncentiveTiers.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            this.dgvIncentiveTiers.BorderStyle = System.Windows.Forms.BorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvIncentiveTiers.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvIncentiveTiers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvIncentiveTiers.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnTaxCreditTierNumberPerformance,
            this.ColumnTaxCreditMinSavingsPerformance,
            this.ColumnTaxCreditValueAtMinPerformance,
            this.ColumnTaxCreditToNextTierPerformance});
            this.dgvIncentiveTiers.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvIncentiveTiers.EnableHeadersVisualStyles = false;
            this.dgvIncentiveTiers.Location = new System.Drawing.Point(22, 26);
            this.dgvIncentiveTiers.MultiSelect = false;
            this.dgvIncentiveTiers.Name = "dgvIncentiveTiers";
            this.dgvIncentiveTiers.RowHeadersVisible = false;
            this.dgvIncentiveTiers.RowHeadersWidth = 51;
            this.dgvIncentiveTiers.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dgvIncentiveTiers.Size = new System.Drawing.Size(420, 75);
            this.dgvIncentiveTiers.TabIndex = 252;
            this.dgvIncentiveTiers.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvIncentiveTiers_CellEndEdit);
            this.dgvIncentiveTiers.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvIncentiveTiers_CellEnter);
            this.dgvIncentiveTiers.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.DgvIncentiveTiers_EditingControlShowing);
            this.dgvIncentiveTiers.Leave += new System.EventHandler(this.DgvIncentiveTiers_Leave);
            // 
            // ColumnTaxCreditTierNumberPerformance
            // 
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.White;
            dataGridViewCellStyle2.ForeColor = System.Drawing.Color.LightGray;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.White;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.LightGray;
            this.ColumnTaxCreditTierNumberPerformance.DefaultCellStyle = dataGridViewCellStyle2;
            this.ColumnTaxCreditTierNumberPerformance.HeaderText = "#";
            this.ColumnTaxCreditTierNumberPerformance.MinimumWidth = 6;
            this.ColumnTaxCreditTierNumberPerformance.Name = "ColumnTaxCreditTierNumberPerformance";
            this.ColumnTaxCreditTierNumberPerformance.ReadOnly = true;
            this.ColumnTaxCreditTierNumberPerformance.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.ColumnTaxCreditTierNumberPerformance.Width = 25;
            // 
            // ColumnTaxCreditMinSavingsPerformance
            // 
            this.ColumnTaxCreditMinSavingsPerformance.HeaderText = "Min Savings";
            this.ColumnTaxCreditMinSavingsPerformance.MinimumWidth = 6;
            this.ColumnTaxCreditMinSavingsPerformance.Name = "ColumnTaxCreditMinSavingsPerformance";
            this.ColumnTaxCreditMinSavingsPerformance.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.ColumnTaxCreditMinSavingsPerformance.Width = 125;
            // 
            // ColumnTaxCreditValueAtMinPerformance
            // 
            this.ColumnTaxCreditValueAtMinPerformance.HeaderText = "Value at Min";
            this.ColumnTaxCreditValueAtMinPerformance.MinimumWidth = 6;
            this.ColumnTaxCreditValueAtMinPerformance.Name = "ColumnTaxCreditValueAtMinPerformance";
            this.ColumnTaxCreditValueAtMinPerformance.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.ColumnTaxCreditValueAtMinPerformance.Width = 125;
            // 
            // ColumnTaxCreditToNextTierPerformance
            // 
            this.ColumnTaxCreditToNextTierPerformance.HeaderText = "To Next Tier";
            this.ColumnTaxCreditToNextTierPerformance.MinimumWidth = 6;
            this.ColumnTaxCreditToNextTierPerformance.Name = "ColumnTaxCreditToNextTierPerformance";
            this.ColumnTaxCreditToNextTierPerformance.Width = 125;
            // 
            // txtSimpleInput
            // 
            this.txtSimpleInput.Location = new System.Drawing.Point(242, 1);
            this.txtSimpleInput.Name = "txtSimpleInput";
            this.txtSimpleInput.Size = new System.Drawing.Size(63, 20);
            this.txtSimpleInput.TabIndex = 259;
            this.txtSimpleInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // lblSimpleInputUnits
            // 
            this.lblSimpleInputUnits.AutoSize = true;
            this.lblSimpleInputUnits.Location = new System.Drawing.Point(311, 4);
            this.lblSimpleInputUnits.Name = "lblSimpleInputUnits";
            this.lblSimpleInputUnits.Size = new System.Drawing.Size(33, 15);
            this.lblSimpleInputUnits.TabIndex = 260;
            this.lblSimpleInputUnits.Text = "units";
            // 
            // chkDefineTiers
            // 
            this.chkDefineTiers.Appearance = System.Windows.Forms.Appearance.Button;
            this.chkDefineTiers.AutoSize = true;
            this.chkDefineTiers.Image = global::MELTEBEX.BEopt.UICS.Properties.Resources.tiers2;
            this.chkDefineTiers.Location = new System.Drawing.Point(591, -1);
            this.chkDefineTiers.Name = "chkDefineTiers";
            this.chkDefineTiers.Size = new System.Drawing.Size(95, 25);
            this.chkDefineTiers.TabIndex = 261;
            this.chkDefineTiers.Text = "Define Tiers";
            this.chkDefineTiers.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.chkDefineTiers.UseVisualStyleBackColor = true;
            this.chkDefineTiers.CheckedChanged += new System.EventHandler(this.ChkDefineTiers_CheckedChanged);
            // 
            // pnlGraph
            // 
            this.pnlGraph.Controls.Add(this.lblGraphYaxis);
            this.pnlGraph.Controls.Add(this.lblGraphMaxXVal);
            this.pnlGraph.Controls.Add(this.lblGraphMinXVal);
            this.pnlGraph.Controls.Add(this.lblGraphMinYVal);
            this.pnlGraph.Controls.Add(this.lblGraphMaxYVal);
            this.pnlGraph.Controls.Add(this.pbGraph);
            this.pnlGraph.Controls.Add(this.lblGraphXaxis);
            this.pnlGraph.Location = new System.Drawing.Point(477, 21);
            this.pnlGraph.Name = "pnlGraph";
            this.pnlGraph.Size = new System.Drawing.Size(201, 88);
            this.pnlGraph.TabIndex = 262;
            // 
            // lblGraphYaxis
            // 
            this.lblGraphYaxis.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lblGraphYaxis.BackgroundImage")));
            this.lblGraphYaxis.Location = new System.Drawing.Point(2, 14);
            this.lblGraphYaxis.Name = "lblGraphYaxis";
            this.lblGraphYaxis.Size = new System.Drawing.Size(10, 45);
            this.lblGraphYaxis.TabIndex = 263;
            // 
            // lblGraphMaxXVal
            // 
            this.lblGraphMaxXVal.BackColor = System.Drawing.Color.Transparent;
            this.lblGraphMaxXVal.Font = this.Font;
            this.lblGraphMaxXVal.Location = new System.Drawing.Point(176, 66);
            this.lblGraphMaxXVal.Name = "lblGraphMaxXVal";
            this.lblGraphMaxXVal.Size = new System.Drawing.Size(27, 10);
            this.lblGraphMaxXVal.TabIndex = 266;
            this.lblGraphMaxXVal.Text = "100";
            this.lblGraphMaxXVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblGraphMinXVal
            // 
            this.lblGraphMinXVal.BackColor = System.Drawing.Color.Transparent;
            this.lblGraphMinXVal.Font = this.Font;
            this.lblGraphMinXVal.Location = new System.Drawing.Point(14, 66);
            this.lblGraphMinXVal.Name = "lblGraphMinXVal";
            this.lblGraphMinXVal.Size = new System.Drawing.Size(25, 10);
            this.lblGraphMinXVal.TabIndex = 268;
            this.lblGraphMinXVal.Text = "0";
            this.lblGraphMinXVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblGraphMinYVal
            // 
            this.lblGraphMinYVal.BackColor = System.Drawing.Color.Transparent;
            this.lblGraphMinYVal.Font = this.Font;
            this.lblGraphMinYVal.Location = new System.Drawing.Point(3, 55);
            this.lblGraphMinYVal.Name = "lblGraphMinYVal";
            this.lblGraphMinYVal.Size = new System.Drawing.Size(25, 10);
            this.lblGraphMinYVal.TabIndex = 269;
            this.lblGraphMinYVal.Text = "0";
            this.lblGraphMinYVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblGraphMaxYVal
            // 
            this.lblGraphMaxYVal.Font = this.Font;
            this.lblGraphMaxYVal.Location = new System.Drawing.Point(3, 2);
            this.lblGraphMaxYVal.Name = "lblGraphMaxYVal";
            this.lblGraphMaxYVal.Size = new System.Drawing.Size(25, 10);
            this.lblGraphMaxYVal.TabIndex = 267;
            this.lblGraphMaxYVal.Text = "0";
            this.lblGraphMaxYVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // pbGraph
            // 
            this.pbGraph.Location = new System.Drawing.Point(32, 5);
            this.pbGraph.Name = "pbGraph";
            this.pbGraph.Size = new System.Drawing.Size(166, 57);
            this.pbGraph.TabIndex = 265;
            this.pbGraph.TabStop = false;
            this.pbGraph.Paint += new System.Windows.Forms.PaintEventHandler(this.PbGraph_Paint);
            // 
            // lblGraphXaxis
            // 
            this.lblGraphXaxis.Font = this.Font;
            this.lblGraphXaxis.Location = new System.Drawing.Point(43, 65);
            this.lblGraphXaxis.Name = "lblGraphXaxis";
            this.lblGraphXaxis.Size = new System.Drawing.Size(138, 14);
            this.lblGraphXaxis.TabIndex = 264;
            this.lblGraphXaxis.Text = "Electricity Savings (%)";
            this.lblGraphXaxis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tmrResetFocus
            // 
            this.tmrResetFocus.Tick += new System.EventHandler(this.TmrResetFocus_Tick);
            // 
            // SiteControlIncentive
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Controls.Add(this.pnlGraph);
            this.Controls.Add(this.chkDefineTiers);
            this.Controls.Add(this.lblSimpleInputUnits);
            this.Controls.Add(this.txtSimpleInput);
            this.Controls.Add(this.pnlRecurringIncentive);
            this.Controls.Add(this.chkIncentiveType);
            this.Controls.Add(this.btnRemoveTier);
            this.Controls.Add(this.btnAddTier);
            this.Controls.Add(this.dgvIncentiveTiers);
            this.Name = "SiteControlIncentive";
            this.Size = new System.Drawing.Size(681, 190);
            this.Load += new System.EventHandler(this.SiteControlIncentive_Load);
            this.pnlRecurringIncentive.ResumeLayout(false);
            this.pnlRecurringIncentive.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvIncentiveTiers)).EndInit();
            this.pnlGraph.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbGraph)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Panel pnlRecurringIncentive;
        internal System.Windows.Forms.Label label17;
        internal System.Windows.Forms.Label label18;
        internal System.Windows.Forms.TextBox txtIncentiveNomEscalation;
        internal System.Windows.Forms.Label label19;
        internal System.Windows.Forms.TextBox txtIncentiveTerm;
        internal System.Windows.Forms.Label label20;
        private System.Windows.Forms.CheckBox chkIncentiveType;
        private System.Windows.Forms.Button btnRemoveTier;
        private System.Windows.Forms.Button btnAddTier;
        private System.Windows.Forms.DataGridView dgvIncentiveTiers;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnTaxCreditTierNumberPerformance;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnTaxCreditMinSavingsPerformance;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnTaxCreditValueAtMinPerformance;
        private System.Windows.Forms.DataGridViewComboBoxColumn ColumnTaxCreditToNextTierPerformance;
        private System.Windows.Forms.TextBox txtSimpleInput;
        private System.Windows.Forms.Label lblSimpleInputUnits;
        private System.Windows.Forms.CheckBox chkDefineTiers;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Panel pnlGraph;
        private System.Windows.Forms.Label lblGraphMaxXVal;
        private System.Windows.Forms.Label lblGraphMinXVal;
        private System.Windows.Forms.Label lblGraphMinYVal;
        private System.Windows.Forms.Label lblGraphMaxYVal;
        private System.Windows.Forms.PictureBox pbGraph;
        private System.Windows.Forms.Label lblGraphXaxis;
        private System.Windows.Forms.Timer tmrResetFocus;
        private MELTEBEX.BEopt.BEoptCommon.VerticalLabel lblGraphYaxis;
    }
}
