namespace MELTEBEX.BEopt.BEoptCommon
{
    partial class OptionEcoPropMigrationForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OptionEcoPropMigrationForm));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            this.cmsEcoPropRow = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.deleteRowToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnHelp = new System.Windows.Forms.Button();
            this.dataGridViewImageColumn2 = new System.Windows.Forms.DataGridViewImageColumn();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.btnNavigate = new System.Windows.Forms.Button();
            this.tbEcoProps = new System.Windows.Forms.TabControl();
            this.tpOptionProps = new System.Windows.Forms.TabPage();
            this.dgvOptEcoProps = new System.Windows.Forms.DataGridView();
            this.Dataset = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tpMeasureProps = new System.Windows.Forms.TabPage();
            this.cbMeasure = new System.Windows.Forms.ComboBox();
            this.dgvMeasureEcoProps = new System.Windows.Forms.DataGridView();
            this.LaborDataset = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.lblMeasureEcoProps = new System.Windows.Forms.Label();
            this.cmsEcoPropRow.SuspendLayout();
            this.tbEcoProps.SuspendLayout();
            this.tpOptionProps.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOptEcoProps)).BeginInit();
            this.tpMeasureProps.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMeasureEcoProps)).BeginInit();
            this.SuspendLayout();
            // 
            // cmsEcoPropRow
            // 
            this.cmsEcoPropRow.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.deleteRowToolStripMenuItem});
            this.cmsEcoPropRow.Name = "cmsEcoPropRow";
            this.cmsEcoPropRow.Size = new System.Drawing.Size(152, 28);
            this.cmsEcoPropRow.Opening += new System.ComponentModel.CancelEventHandler(this.cmsEcoPropRow_Opening);
            // 
            // deleteRowToolStripMenuItem
            // 
            this.deleteRowToolStripMenuItem.Name = "deleteRowToolStripMenuItem";
            this.deleteRowToolStripMenuItem.Size = new System.Drawing.Size(151, 24);
            this.deleteRowToolStripMenuItem.Text = "Clear Costs";
            this.deleteRowToolStripMenuItem.Click += new System.EventHandler(this.deleteRowToolStripMenuItem_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Location = new System.Drawing.Point(16, 580);
            this.btnHelp.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(84, 36);
            this.btnHelp.TabIndex = 1;
            this.btnHelp.Text = "Help";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // dataGridViewImageColumn2
            // 
            this.dataGridViewImageColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.NullValue = resources.GetObject("dataGridViewCellStyle1.NullValue");
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.dataGridViewImageColumn2.DefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridViewImageColumn2.FillWeight = 15F;
            this.dataGridViewImageColumn2.HeaderText = " ";
            this.dataGridViewImageColumn2.Image = global::MELTEBEX.BEopt.BEoptCommon.Properties.Resources.help_pro;
            this.dataGridViewImageColumn2.MinimumWidth = 25;
            this.dataGridViewImageColumn2.Name = "dataGridViewImageColumn2";
            this.dataGridViewImageColumn2.ReadOnly = true;
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtName.Location = new System.Drawing.Point(135, 15);
            this.txtName.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.txtName.Name = "txtName";
            this.txtName.ReadOnly = true;
            this.txtName.Size = new System.Drawing.Size(477, 15);
            this.txtName.TabIndex = 121;
            this.txtName.TabStop = false;
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(17, 18);
            this.lblName.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(95, 17);
            this.lblName.TabIndex = 123;
            this.lblName.Text = "Option Name:";
            // 
            // btnNavigate
            // 
            this.btnNavigate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNavigate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNavigate.Location = new System.Drawing.Point(911, 580);
            this.btnNavigate.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.btnNavigate.Name = "btnNavigate";
            this.btnNavigate.Size = new System.Drawing.Size(173, 36);
            this.btnNavigate.TabIndex = 2;
            this.btnNavigate.Text = "Next Option >>";
            this.btnNavigate.UseVisualStyleBackColor = true;
            this.btnNavigate.Click += new System.EventHandler(this.btnNavigate_Click);
            // 
            // tbEcoProps
            // 
            this.tbEcoProps.Controls.Add(this.tpOptionProps);
            this.tbEcoProps.Controls.Add(this.tpMeasureProps);
            this.tbEcoProps.Location = new System.Drawing.Point(12, 53);
            this.tbEcoProps.Margin = new System.Windows.Forms.Padding(0);
            this.tbEcoProps.Name = "tbEcoProps";
            this.tbEcoProps.Padding = new System.Drawing.Point(0, 0);
            this.tbEcoProps.SelectedIndex = 0;
            this.tbEcoProps.Size = new System.Drawing.Size(1072, 523);
            this.tbEcoProps.TabIndex = 119;
            // 
            // tpOptionProps
            // 
            this.tpOptionProps.BackColor = System.Drawing.SystemColors.Control;
            this.tpOptionProps.Controls.Add(this.dgvOptEcoProps);
            this.tpOptionProps.Location = new System.Drawing.Point(4, 25);
            this.tpOptionProps.Margin = new System.Windows.Forms.Padding(0);
            this.tpOptionProps.Name = "tpOptionProps";
            this.tpOptionProps.Size = new System.Drawing.Size(1064, 494);
            this.tpOptionProps.TabIndex = 0;
            this.tpOptionProps.Text = "Material Costs";
            // 
            // dgvOptEcoProps
            // 
            this.dgvOptEcoProps.AllowUserToResizeRows = false;
            this.dgvOptEcoProps.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvOptEcoProps.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvOptEcoProps.BorderStyle = System.Windows.Forms.BorderStyle.None;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvOptEcoProps.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dgvOptEcoProps.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvOptEcoProps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Dataset});
            this.dgvOptEcoProps.ContextMenuStrip = this.cmsEcoPropRow;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvOptEcoProps.DefaultCellStyle = dataGridViewCellStyle3;
            this.dgvOptEcoProps.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvOptEcoProps.Location = new System.Drawing.Point(0, 0);
            this.dgvOptEcoProps.Margin = new System.Windows.Forms.Padding(0);
            this.dgvOptEcoProps.MultiSelect = false;
            this.dgvOptEcoProps.Name = "dgvOptEcoProps";
            this.dgvOptEcoProps.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvOptEcoProps.RowHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvOptEcoProps.RowHeadersVisible = false;
            dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.dgvOptEcoProps.RowsDefaultCellStyle = dataGridViewCellStyle5;
            this.dgvOptEcoProps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvOptEcoProps.ShowEditingIcon = false;
            this.dgvOptEcoProps.Size = new System.Drawing.Size(1061, 491);
            this.dgvOptEcoProps.TabIndex = 13;
            // 
            // Dataset
            // 
            this.Dataset.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.Dataset.Frozen = true;
            this.Dataset.HeaderText = "Cost Source";
            this.Dataset.MaxDropDownItems = 20;
            this.Dataset.MinimumWidth = 200;
            this.Dataset.Name = "Dataset";
            this.Dataset.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.Dataset.Width = 200;
            // 
            // tpMeasureProps
            // 
            this.tpMeasureProps.BackColor = System.Drawing.SystemColors.Control;
            this.tpMeasureProps.Controls.Add(this.cbMeasure);
            this.tpMeasureProps.Controls.Add(this.dgvMeasureEcoProps);
            this.tpMeasureProps.Controls.Add(this.lblMeasureEcoProps);
            this.tpMeasureProps.Location = new System.Drawing.Point(4, 25);
            this.tpMeasureProps.Margin = new System.Windows.Forms.Padding(0);
            this.tpMeasureProps.Name = "tpMeasureProps";
            this.tpMeasureProps.Size = new System.Drawing.Size(1064, 494);
            this.tpMeasureProps.TabIndex = 1;
            this.tpMeasureProps.Text = "Labor Costs";
            // 
            // cbMeasure
            // 
            this.cbMeasure.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cbMeasure.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cbMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbMeasure.FormattingEnabled = true;
            this.cbMeasure.Location = new System.Drawing.Point(120, 4);
            this.cbMeasure.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.cbMeasure.MaxDropDownItems = 20;
            this.cbMeasure.Name = "cbMeasure";
            this.cbMeasure.Size = new System.Drawing.Size(936, 23);
            this.cbMeasure.TabIndex = 14;
            // 
            // dgvMeasureEcoProps
            // 
            this.dgvMeasureEcoProps.AllowUserToResizeRows = false;
            this.dgvMeasureEcoProps.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvMeasureEcoProps.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvMeasureEcoProps.BorderStyle = System.Windows.Forms.BorderStyle.None;
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvMeasureEcoProps.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgvMeasureEcoProps.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMeasureEcoProps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.LaborDataset});
            this.dgvMeasureEcoProps.ContextMenuStrip = this.cmsEcoPropRow;
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvMeasureEcoProps.DefaultCellStyle = dataGridViewCellStyle7;
            this.dgvMeasureEcoProps.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvMeasureEcoProps.Location = new System.Drawing.Point(0, 33);
            this.dgvMeasureEcoProps.Margin = new System.Windows.Forms.Padding(0);
            this.dgvMeasureEcoProps.MultiSelect = false;
            this.dgvMeasureEcoProps.Name = "dgvMeasureEcoProps";
            this.dgvMeasureEcoProps.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvMeasureEcoProps.RowHeadersDefaultCellStyle = dataGridViewCellStyle8;
            this.dgvMeasureEcoProps.RowHeadersVisible = false;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.dgvMeasureEcoProps.RowsDefaultCellStyle = dataGridViewCellStyle9;
            this.dgvMeasureEcoProps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvMeasureEcoProps.ShowEditingIcon = false;
            this.dgvMeasureEcoProps.Size = new System.Drawing.Size(1061, 460);
            this.dgvMeasureEcoProps.TabIndex = 15;
            // 
            // LaborDataset
            // 
            this.LaborDataset.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.LaborDataset.Frozen = true;
            this.LaborDataset.HeaderText = "Cost Source";
            this.LaborDataset.MaxDropDownItems = 20;
            this.LaborDataset.MinimumWidth = 200;
            this.LaborDataset.Name = "LaborDataset";
            this.LaborDataset.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.LaborDataset.Width = 200;
            // 
            // lblMeasureEcoProps
            // 
            this.lblMeasureEcoProps.Location = new System.Drawing.Point(8, 11);
            this.lblMeasureEcoProps.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblMeasureEcoProps.Name = "lblMeasureEcoProps";
            this.lblMeasureEcoProps.Size = new System.Drawing.Size(108, 22);
            this.lblMeasureEcoProps.TabIndex = 117;
            this.lblMeasureEcoProps.Text = "Labor Costs for:";
            // 
            // OptionEcoPropMigrationForm
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(1099, 630);
            this.ControlBox = false;
            this.Controls.Add(this.tbEcoProps);
            this.Controls.Add(this.btnNavigate);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.btnHelp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1099, 604);
            this.Name = "OptionEcoPropMigrationForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "BEopt Migration Wizard";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OptionEcoPropMigrationForm_FormClosing);
            this.Load += new System.EventHandler(this.OptionEcoPropMigrationForm_Load);
            this.cmsEcoPropRow.ResumeLayout(false);
            this.tbEcoProps.ResumeLayout(false);
            this.tpOptionProps.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvOptEcoProps)).EndInit();
            this.tpMeasureProps.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMeasureEcoProps)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ContextMenuStrip cmsEcoPropRow;
        private System.Windows.Forms.ToolStripMenuItem deleteRowToolStripMenuItem;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.DataGridViewImageColumn dataGridViewImageColumn2;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.Button btnNavigate;
        private System.Windows.Forms.TabControl tbEcoProps;
        private System.Windows.Forms.TabPage tpOptionProps;
        private System.Windows.Forms.DataGridView dgvOptEcoProps;
        private System.Windows.Forms.DataGridViewComboBoxColumn Dataset;
        private System.Windows.Forms.TabPage tpMeasureProps;
        private System.Windows.Forms.ComboBox cbMeasure;
        private System.Windows.Forms.DataGridView dgvMeasureEcoProps;
        private System.Windows.Forms.DataGridViewComboBoxColumn LaborDataset;
        private System.Windows.Forms.Label lblMeasureEcoProps;
    }
}
