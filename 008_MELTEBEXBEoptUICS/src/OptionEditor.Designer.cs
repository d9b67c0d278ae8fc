namespace MELTEBEX.BEopt.UICS
{
    partial class OptionEditor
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OptionEditor));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle10 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle11 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle12 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle13 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle14 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle15 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle16 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle17 = new System.Windows.Forms.DataGridViewCellStyle();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.pnlProperties = new System.Windows.Forms.Panel();
            this.dgvProperties = new System.Windows.Forms.DataGridView();
            this.PropName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.PropUnits = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Help = new System.Windows.Forms.DataGridViewImageColumn();
            this.PropValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.PropCompareValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chkIsNewProjectDefault = new System.Windows.Forms.CheckBox();
            this.chkSaveToLibrary = new System.Windows.Forms.CheckBox();
            this.lblProperties = new System.Windows.Forms.Label();
            this.lblOptionType = new System.Windows.Forms.Label();
            this.cbOptionType = new System.Windows.Forms.ComboBox();
            this.pnlEcoProps = new System.Windows.Forms.Panel();
            this.dgvOptEcoProps = new System.Windows.Forms.DataGridView();
            this.OptionEcoPropName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.OptionEcoPropUnits = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.OptionEcoPropHelp = new System.Windows.Forms.DataGridViewImageColumn();
            this.OptionEcoPropValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.OptionEcoPropCompareValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.lblOptEcoProps = new System.Windows.Forms.Label();
            this.lblMeasure = new System.Windows.Forms.Label();
            this.cbMeasure = new MELTEBEX.BEopt.BEoptCommon.BEoptComboBox();
            this.dgvMeasureEcoProps = new System.Windows.Forms.DataGridView();
            this.MeasureEcoPropName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MeasureEcoPropUnits = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MeasureEcoPropHelp = new System.Windows.Forms.DataGridViewImageColumn();
            this.MeasureEcoPropValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MeasureEcoPropCompareValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.lblComparisonOption = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnNavigate = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.txtBanner = new System.Windows.Forms.TextBox();
            this.pnlAll = new System.Windows.Forms.Panel();
            this.tmrResetFocus = new System.Windows.Forms.Timer(this.components);
            this.btnHelp = new System.Windows.Forms.Button();
            this.tmrRefreshEcoPropGrids = new System.Windows.Forms.Timer(this.components);
            this.dataGridViewImageColumn2 = new System.Windows.Forms.DataGridViewImageColumn();
            this.btnEditSchedule = new System.Windows.Forms.Button();
            this.tmrOptEcoPropResetFocus = new System.Windows.Forms.Timer(this.components);
            this.tmrMeasEcoPropResetFocus = new System.Windows.Forms.Timer(this.components);
            this.cbComparisonOption = new MELTEBEX.BEopt.BEoptCommon.BEoptComboBox();
            this.pnlProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvProperties)).BeginInit();
            this.pnlEcoProps.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvOptEcoProps)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMeasureEcoProps)).BeginInit();
            this.pnlAll.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(92, 38);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(267, 20);
            this.txtName.TabIndex = 0;
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.TxtName_Validating);
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(15, 41);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(72, 13);
            this.lblName.TabIndex = 101;
            this.lblName.Text = "Option Name:";
            // 
            // pnlProperties
            // 
            this.pnlProperties.Controls.Add(this.dgvProperties);
            this.pnlProperties.Controls.Add(this.chkIsNewProjectDefault);
            this.pnlProperties.Controls.Add(this.chkSaveToLibrary);
            this.pnlProperties.Controls.Add(this.lblProperties);
            this.pnlProperties.Controls.Add(this.lblOptionType);
            this.pnlProperties.Controls.Add(this.cbOptionType);
            this.pnlProperties.Location = new System.Drawing.Point(6, 3);
            this.pnlProperties.Name = "pnlProperties";
            this.pnlProperties.Size = new System.Drawing.Size(799, 395);
            this.pnlProperties.TabIndex = 3;
            // 
            // dgvProperties
            // 
            this.dgvProperties.AllowUserToAddRows = false;
            this.dgvProperties.AllowUserToDeleteRows = false;
            this.dgvProperties.AllowUserToResizeRows = false;
            this.dgvProperties.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvProperties.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvProperties.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvProperties.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvProperties.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.PropName,
            this.PropUnits,
            this.Help,
            this.PropValue,
            this.PropCompareValue});
            this.dgvProperties.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvProperties.Location = new System.Drawing.Point(81, 30);
            this.dgvProperties.MultiSelect = false;
            this.dgvProperties.Name = "dgvProperties";
            this.dgvProperties.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.dgvProperties.RowHeadersVisible = false;
            this.dgvProperties.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvProperties.ShowCellToolTips = false;
            this.dgvProperties.ShowEditingIcon = false;
            this.dgvProperties.Size = new System.Drawing.Size(714, 145);
            this.dgvProperties.TabIndex = 5;
            this.dgvProperties.Visible = false;
            this.dgvProperties.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.DgvProperties_CellBeginEdit);
            this.dgvProperties.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvProperties_CellEndEdit);
            this.dgvProperties.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvProperties_CellEnter);
            this.dgvProperties.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.DgvProperties_CellFormatting);
            this.dgvProperties.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvProperties_CellMouseEnter);
            this.dgvProperties.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvProperties_CellMouseLeave);
            this.dgvProperties.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.DgvProperties_DataError);
            this.dgvProperties.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.DgvProperties_EditingControlShowing);
            this.dgvProperties.Scroll += new System.Windows.Forms.ScrollEventHandler(this.DgvProperties_Scroll);
            // 
            // PropName
            // 
            this.PropName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.PropName.DefaultCellStyle = dataGridViewCellStyle1;
            this.PropName.HeaderText = "Name";
            this.PropName.MinimumWidth = 200;
            this.PropName.Name = "PropName";
            this.PropName.ReadOnly = true;
            this.PropName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // PropUnits
            // 
            this.PropUnits.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.PropUnits.DefaultCellStyle = dataGridViewCellStyle2;
            this.PropUnits.FillWeight = 50F;
            this.PropUnits.HeaderText = "Units";
            this.PropUnits.MinimumWidth = 100;
            this.PropUnits.Name = "PropUnits";
            this.PropUnits.ReadOnly = true;
            this.PropUnits.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // Help
            // 
            this.Help.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle3.NullValue = null;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.Help.DefaultCellStyle = dataGridViewCellStyle3;
            this.Help.FillWeight = 15F;
            this.Help.HeaderText = " ";
            this.Help.Image = ((System.Drawing.Image)(resources.GetObject("Help.Image")));
            this.Help.MinimumWidth = 25;
            this.Help.Name = "Help";
            this.Help.ReadOnly = true;
            this.Help.Width = 25;
            // 
            // PropValue
            // 
            this.PropValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.PropValue.DefaultCellStyle = dataGridViewCellStyle4;
            this.PropValue.FillWeight = 50F;
            this.PropValue.HeaderText = "Value";
            this.PropValue.MaxInputLength = 10000000;
            this.PropValue.MinimumWidth = 100;
            this.PropValue.Name = "PropValue";
            this.PropValue.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.PropValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // PropCompareValue
            // 
            this.PropCompareValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            dataGridViewCellStyle5.BackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.GrayText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.GrayText;
            this.PropCompareValue.DefaultCellStyle = dataGridViewCellStyle5;
            this.PropCompareValue.FillWeight = 50F;
            this.PropCompareValue.HeaderText = "Compare Value";
            this.PropCompareValue.MinimumWidth = 100;
            this.PropCompareValue.Name = "PropCompareValue";
            this.PropCompareValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.PropCompareValue.Visible = false;
            // 
            // chkIsNewProjectDefault
            // 
            this.chkIsNewProjectDefault.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkIsNewProjectDefault.AutoSize = true;
            this.chkIsNewProjectDefault.Location = new System.Drawing.Point(226, 375);
            this.chkIsNewProjectDefault.Name = "chkIsNewProjectDefault";
            this.chkIsNewProjectDefault.Size = new System.Drawing.Size(138, 17);
            this.chkIsNewProjectDefault.TabIndex = 15;
            this.chkIsNewProjectDefault.Text = "Include in New Projects";
            this.chkIsNewProjectDefault.UseVisualStyleBackColor = true;
            this.chkIsNewProjectDefault.CheckedChanged += new System.EventHandler(this.ChkIsNewProjectDefault_CheckedChanged);
            // 
            // chkSaveToLibrary
            // 
            this.chkSaveToLibrary.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkSaveToLibrary.AutoSize = true;
            this.chkSaveToLibrary.Location = new System.Drawing.Point(7, 375);
            this.chkSaveToLibrary.Name = "chkSaveToLibrary";
            this.chkSaveToLibrary.Size = new System.Drawing.Size(208, 17);
            this.chkSaveToLibrary.TabIndex = 14;
            this.chkSaveToLibrary.Text = "Temporary Option (not saved to library)";
            this.chkSaveToLibrary.UseVisualStyleBackColor = true;
            this.chkSaveToLibrary.CheckedChanged += new System.EventHandler(this.ChkSaveToLibrary_CheckedChanged);
            // 
            // lblProperties
            // 
            this.lblProperties.AutoSize = true;
            this.lblProperties.Location = new System.Drawing.Point(4, 34);
            this.lblProperties.Name = "lblProperties";
            this.lblProperties.Size = new System.Drawing.Size(57, 13);
            this.lblProperties.TabIndex = 111;
            this.lblProperties.Text = "Properties:";
            // 
            // lblOptionType
            // 
            this.lblOptionType.AutoSize = true;
            this.lblOptionType.Location = new System.Drawing.Point(4, 6);
            this.lblOptionType.Name = "lblOptionType";
            this.lblOptionType.Size = new System.Drawing.Size(68, 13);
            this.lblOptionType.TabIndex = 108;
            this.lblOptionType.Text = "Option Type:";
            // 
            // cbOptionType
            // 
            this.cbOptionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbOptionType.FormattingEnabled = true;
            this.cbOptionType.Location = new System.Drawing.Point(81, 3);
            this.cbOptionType.Name = "cbOptionType";
            this.cbOptionType.Size = new System.Drawing.Size(268, 21);
            this.cbOptionType.TabIndex = 4;
            this.cbOptionType.SelectedIndexChanged += new System.EventHandler(this.CbOptionType_SelectedIndexChanged);
            // 
            // pnlEcoProps
            // 
            this.pnlEcoProps.Controls.Add(this.dgvOptEcoProps);
            this.pnlEcoProps.Controls.Add(this.lblOptEcoProps);
            this.pnlEcoProps.Controls.Add(this.lblMeasure);
            this.pnlEcoProps.Controls.Add(this.cbMeasure);
            this.pnlEcoProps.Controls.Add(this.dgvMeasureEcoProps);
            this.pnlEcoProps.Location = new System.Drawing.Point(0, 0);
            this.pnlEcoProps.Name = "pnlEcoProps";
            this.pnlEcoProps.Size = new System.Drawing.Size(799, 395);
            this.pnlEcoProps.TabIndex = 4;
            this.pnlEcoProps.Visible = false;
            // 
            // dgvOptEcoProps
            // 
            this.dgvOptEcoProps.AllowUserToAddRows = false;
            this.dgvOptEcoProps.AllowUserToDeleteRows = false;
            this.dgvOptEcoProps.AllowUserToResizeRows = false;
            this.dgvOptEcoProps.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvOptEcoProps.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvOptEcoProps.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvOptEcoProps.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvOptEcoProps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.OptionEcoPropName,
            this.OptionEcoPropUnits,
            this.OptionEcoPropHelp,
            this.OptionEcoPropValue,
            this.OptionEcoPropCompareValue});
            this.dgvOptEcoProps.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvOptEcoProps.Location = new System.Drawing.Point(81, 6);
            this.dgvOptEcoProps.MultiSelect = false;
            this.dgvOptEcoProps.Name = "dgvOptEcoProps";
            this.dgvOptEcoProps.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.dgvOptEcoProps.RowHeadersVisible = false;
            this.dgvOptEcoProps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvOptEcoProps.ShowCellToolTips = false;
            this.dgvOptEcoProps.ShowEditingIcon = false;
            this.dgvOptEcoProps.Size = new System.Drawing.Size(714, 150);
            this.dgvOptEcoProps.TabIndex = 107;
            this.dgvOptEcoProps.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvOptEcoProps_CellEndEdit);
            this.dgvOptEcoProps.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvOptEcoProps_CellEnter);
            this.dgvOptEcoProps.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvOptEcoProps_CellMouseEnter);
            this.dgvOptEcoProps.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvOptEcoProps_CellMouseLeave);
            this.dgvOptEcoProps.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.DgvOptEcoProps_DataError);
            this.dgvOptEcoProps.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.DgvOptEcoProps_EditingControlShowing);
            // 
            // OptionEcoPropName
            // 
            this.OptionEcoPropName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.OptionEcoPropName.DefaultCellStyle = dataGridViewCellStyle6;
            this.OptionEcoPropName.HeaderText = "Name";
            this.OptionEcoPropName.MinimumWidth = 200;
            this.OptionEcoPropName.Name = "OptionEcoPropName";
            this.OptionEcoPropName.ReadOnly = true;
            this.OptionEcoPropName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // OptionEcoPropUnits
            // 
            this.OptionEcoPropUnits.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.OptionEcoPropUnits.DefaultCellStyle = dataGridViewCellStyle7;
            this.OptionEcoPropUnits.FillWeight = 50F;
            this.OptionEcoPropUnits.HeaderText = "Units";
            this.OptionEcoPropUnits.MinimumWidth = 100;
            this.OptionEcoPropUnits.Name = "OptionEcoPropUnits";
            this.OptionEcoPropUnits.ReadOnly = true;
            this.OptionEcoPropUnits.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // OptionEcoPropHelp
            // 
            this.OptionEcoPropHelp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle8.NullValue = null;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.OptionEcoPropHelp.DefaultCellStyle = dataGridViewCellStyle8;
            this.OptionEcoPropHelp.FillWeight = 15F;
            this.OptionEcoPropHelp.HeaderText = " ";
            this.OptionEcoPropHelp.Image = ((System.Drawing.Image)(resources.GetObject("OptionEcoPropHelp.Image")));
            this.OptionEcoPropHelp.MinimumWidth = 25;
            this.OptionEcoPropHelp.Name = "OptionEcoPropHelp";
            this.OptionEcoPropHelp.ReadOnly = true;
            this.OptionEcoPropHelp.Width = 25;
            // 
            // OptionEcoPropValue
            // 
            this.OptionEcoPropValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.OptionEcoPropValue.DefaultCellStyle = dataGridViewCellStyle9;
            this.OptionEcoPropValue.FillWeight = 50F;
            this.OptionEcoPropValue.HeaderText = "Value";
            this.OptionEcoPropValue.MaxInputLength = 10000000;
            this.OptionEcoPropValue.MinimumWidth = 100;
            this.OptionEcoPropValue.Name = "OptionEcoPropValue";
            this.OptionEcoPropValue.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.OptionEcoPropValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // OptionEcoPropCompareValue
            // 
            this.OptionEcoPropCompareValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            dataGridViewCellStyle10.BackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.GrayText;
            dataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.GrayText;
            this.OptionEcoPropCompareValue.DefaultCellStyle = dataGridViewCellStyle10;
            this.OptionEcoPropCompareValue.FillWeight = 50F;
            this.OptionEcoPropCompareValue.HeaderText = "Compare Value";
            this.OptionEcoPropCompareValue.MinimumWidth = 100;
            this.OptionEcoPropCompareValue.Name = "OptionEcoPropCompareValue";
            this.OptionEcoPropCompareValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.OptionEcoPropCompareValue.Visible = false;
            // 
            // lblOptEcoProps
            // 
            this.lblOptEcoProps.Location = new System.Drawing.Point(4, 10);
            this.lblOptEcoProps.Name = "lblOptEcoProps";
            this.lblOptEcoProps.Size = new System.Drawing.Size(76, 30);
            this.lblOptEcoProps.TabIndex = 111;
            this.lblOptEcoProps.Text = "Material Costs and Lifetimes:";
            // 
            // lblMeasure
            // 
            this.lblMeasure.Location = new System.Drawing.Point(4, 166);
            this.lblMeasure.Name = "lblMeasure";
            this.lblMeasure.Size = new System.Drawing.Size(70, 18);
            this.lblMeasure.TabIndex = 118;
            this.lblMeasure.Text = "Labor Costs:";
            // 
            // cbMeasure
            // 
            this.cbMeasure.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cbMeasure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbMeasure.FormattingEnabled = true;
            this.cbMeasure.Location = new System.Drawing.Point(81, 163);
            this.cbMeasure.MaxDropDownItems = 20;
            this.cbMeasure.Name = "cbMeasure";
            this.cbMeasure.Size = new System.Drawing.Size(331, 21);
            this.cbMeasure.TabIndex = 109;
            this.cbMeasure.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.CbMeasure_DrawItem);
            this.cbMeasure.SelectedIndexChanged += new System.EventHandler(this.CbMeasure_SelectedIndexChanged);
            // 
            // dgvMeasureEcoProps
            // 
            this.dgvMeasureEcoProps.AllowUserToAddRows = false;
            this.dgvMeasureEcoProps.AllowUserToDeleteRows = false;
            this.dgvMeasureEcoProps.AllowUserToResizeRows = false;
            this.dgvMeasureEcoProps.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.dgvMeasureEcoProps.BackgroundColor = System.Drawing.SystemColors.Control;
            this.dgvMeasureEcoProps.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvMeasureEcoProps.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMeasureEcoProps.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.MeasureEcoPropName,
            this.MeasureEcoPropUnits,
            this.MeasureEcoPropHelp,
            this.MeasureEcoPropValue,
            this.MeasureEcoPropCompareValue});
            dataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvMeasureEcoProps.DefaultCellStyle = dataGridViewCellStyle11;
            this.dgvMeasureEcoProps.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvMeasureEcoProps.Location = new System.Drawing.Point(81, 190);
            this.dgvMeasureEcoProps.MultiSelect = false;
            this.dgvMeasureEcoProps.Name = "dgvMeasureEcoProps";
            this.dgvMeasureEcoProps.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.dgvMeasureEcoProps.RowHeadersVisible = false;
            this.dgvMeasureEcoProps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvMeasureEcoProps.ShowCellToolTips = false;
            this.dgvMeasureEcoProps.ShowEditingIcon = false;
            this.dgvMeasureEcoProps.Size = new System.Drawing.Size(714, 202);
            this.dgvMeasureEcoProps.TabIndex = 13;
            this.dgvMeasureEcoProps.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvMeasureEcoProps_CellEndEdit);
            this.dgvMeasureEcoProps.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvMeasureEcoProps_CellEnter);
            this.dgvMeasureEcoProps.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvMeasureEcoProps_CellMouseEnter);
            this.dgvMeasureEcoProps.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.DgvMeasureEcoProps_CellMouseLeave);
            this.dgvMeasureEcoProps.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.DgvMeasureEcoProps_DataError);
            this.dgvMeasureEcoProps.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.DgvMeasureEcoProps_EditingControlShowing);
            // 
            // MeasureEcoPropName
            // 
            this.MeasureEcoPropName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Control;
            this.MeasureEcoPropName.DefaultCellStyle = dataGridViewCellStyle12;
            this.MeasureEcoPropName.HeaderText = "Name";
            this.MeasureEcoPropName.MinimumWidth = 200;
            this.MeasureEcoPropName.Name = "MeasureEcoPropName";
            this.MeasureEcoPropName.ReadOnly = true;
            this.MeasureEcoPropName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // MeasureEcoPropUnits
            // 
            this.MeasureEcoPropUnits.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Control;
            this.MeasureEcoPropUnits.DefaultCellStyle = dataGridViewCellStyle13;
            this.MeasureEcoPropUnits.FillWeight = 50F;
            this.MeasureEcoPropUnits.HeaderText = "Units";
            this.MeasureEcoPropUnits.MinimumWidth = 100;
            this.MeasureEcoPropUnits.Name = "MeasureEcoPropUnits";
            this.MeasureEcoPropUnits.ReadOnly = true;
            this.MeasureEcoPropUnits.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // MeasureEcoPropHelp
            // 
            this.MeasureEcoPropHelp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle14.NullValue = null;
            dataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.MeasureEcoPropHelp.DefaultCellStyle = dataGridViewCellStyle14;
            this.MeasureEcoPropHelp.FillWeight = 15F;
            this.MeasureEcoPropHelp.HeaderText = " ";
            this.MeasureEcoPropHelp.Image = ((System.Drawing.Image)(resources.GetObject("MeasureEcoPropHelp.Image")));
            this.MeasureEcoPropHelp.MinimumWidth = 25;
            this.MeasureEcoPropHelp.Name = "MeasureEcoPropHelp";
            this.MeasureEcoPropHelp.ReadOnly = true;
            this.MeasureEcoPropHelp.Width = 25;
            // 
            // MeasureEcoPropValue
            // 
            this.MeasureEcoPropValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.GrayText;
            dataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.GrayText;
            this.MeasureEcoPropValue.DefaultCellStyle = dataGridViewCellStyle15;
            this.MeasureEcoPropValue.FillWeight = 50F;
            this.MeasureEcoPropValue.HeaderText = "Value";
            this.MeasureEcoPropValue.MinimumWidth = 100;
            this.MeasureEcoPropValue.Name = "MeasureEcoPropValue";
            this.MeasureEcoPropValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // MeasureEcoPropCompareValue
            // 
            this.MeasureEcoPropCompareValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle16.BackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.GrayText;
            dataGridViewCellStyle16.SelectionBackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.GrayText;
            this.MeasureEcoPropCompareValue.DefaultCellStyle = dataGridViewCellStyle16;
            this.MeasureEcoPropCompareValue.FillWeight = 50F;
            this.MeasureEcoPropCompareValue.HeaderText = "Compare Value";
            this.MeasureEcoPropCompareValue.MinimumWidth = 100;
            this.MeasureEcoPropCompareValue.Name = "MeasureEcoPropCompareValue";
            this.MeasureEcoPropCompareValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.MeasureEcoPropCompareValue.Visible = false;
            // 
            // lblComparisonOption
            // 
            this.lblComparisonOption.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblComparisonOption.AutoSize = true;
            this.lblComparisonOption.Location = new System.Drawing.Point(708, 22);
            this.lblComparisonOption.Name = "lblComparisonOption";
            this.lblComparisonOption.Size = new System.Drawing.Size(99, 13);
            this.lblComparisonOption.TabIndex = 105;
            this.lblComparisonOption.Text = "Comparison Option:";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(607, 471);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(63, 29);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            this.btnCancel.MouseEnter += new System.EventHandler(this.BtnCancel_MouseEnter);
            this.btnCancel.MouseLeave += new System.EventHandler(this.BtnCancel_MouseLeave);
            // 
            // btnNavigate
            // 
            this.btnNavigate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNavigate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNavigate.Location = new System.Drawing.Point(676, 471);
            this.btnNavigate.Name = "btnNavigate";
            this.btnNavigate.Size = new System.Drawing.Size(64, 29);
            this.btnNavigate.TabIndex = 7;
            this.btnNavigate.Text = "Next";
            this.btnNavigate.UseVisualStyleBackColor = true;
            this.btnNavigate.Click += new System.EventHandler(this.BtnNavigate_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(746, 471);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(64, 29);
            this.btnOK.TabIndex = 8;
            this.btnOK.Text = "Finish";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Visible = false;
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // txtBanner
            // 
            this.txtBanner.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtBanner.BackColor = System.Drawing.SystemColors.Info;
            this.txtBanner.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.txtBanner.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtBanner.Location = new System.Drawing.Point(0, 0);
            this.txtBanner.Name = "txtBanner";
            this.txtBanner.ReadOnly = true;
            this.txtBanner.Size = new System.Drawing.Size(822, 20);
            this.txtBanner.TabIndex = 13;
            this.txtBanner.TabStop = false;
            this.txtBanner.Text = "This is a system option.  Some values can't be changed.";
            this.txtBanner.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtBanner.Visible = false;
            // 
            // pnlAll
            // 
            this.pnlAll.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlAll.Controls.Add(this.pnlEcoProps);
            this.pnlAll.Controls.Add(this.pnlProperties);
            this.pnlAll.Location = new System.Drawing.Point(6, 64);
            this.pnlAll.Name = "pnlAll";
            this.pnlAll.Size = new System.Drawing.Size(811, 401);
            this.pnlAll.TabIndex = 2;
            this.pnlAll.Resize += new System.EventHandler(this.PnlAll_Resize);
            // 
            // tmrResetFocus
            // 
            this.tmrResetFocus.Tick += new System.EventHandler(this.TmrResetFocus_Tick);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Location = new System.Drawing.Point(16, 471);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(63, 29);
            this.btnHelp.TabIndex = 6;
            this.btnHelp.Text = "Help";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.BtnHelp_Click);
            this.btnHelp.MouseEnter += new System.EventHandler(this.BtnCancel_MouseEnter);
            this.btnHelp.MouseLeave += new System.EventHandler(this.BtnCancel_MouseLeave);
            // 
            // tmrRefreshEcoPropGrids
            // 
            this.tmrRefreshEcoPropGrids.Tick += new System.EventHandler(this.TmrRefreshEcoPropGrids_Tick);
            // 
            // dataGridViewImageColumn2
            // 
            this.dataGridViewImageColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle17.NullValue = null;
            dataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            this.dataGridViewImageColumn2.DefaultCellStyle = dataGridViewCellStyle17;
            this.dataGridViewImageColumn2.FillWeight = 15F;
            this.dataGridViewImageColumn2.HeaderText = " ";
            this.dataGridViewImageColumn2.Image = global::MELTEBEX.BEopt.UICS.Properties.Resources.help_pro;
            this.dataGridViewImageColumn2.MinimumWidth = 25;
            this.dataGridViewImageColumn2.Name = "dataGridViewImageColumn2";
            this.dataGridViewImageColumn2.ReadOnly = true;
            // 
            // btnEditSchedule
            // 
            this.btnEditSchedule.Image = global::MELTEBEX.BEopt.UICS.Properties.Resources.schedule;
            this.btnEditSchedule.Location = new System.Drawing.Point(454, 27);
            this.btnEditSchedule.Name = "btnEditSchedule";
            this.btnEditSchedule.Size = new System.Drawing.Size(25, 25);
            this.btnEditSchedule.TabIndex = 106;
            this.btnEditSchedule.UseVisualStyleBackColor = true;
            this.btnEditSchedule.Visible = false;
            this.btnEditSchedule.Click += new System.EventHandler(this.BtnEditSchedule_Click);
            // 
            // tmrOptEcoPropResetFocus
            // 
            this.tmrOptEcoPropResetFocus.Tick += new System.EventHandler(this.TmrEcoPropResetFocus_Tick);
            // 
            // tmrMeasEcoPropResetFocus
            // 
            this.tmrMeasEcoPropResetFocus.Tick += new System.EventHandler(this.TmrMeasPropResetFocus_Tick);
            // 
            // cbComparisonOption
            // 
            this.cbComparisonOption.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cbComparisonOption.BackColor = System.Drawing.Color.Moccasin;
            this.cbComparisonOption.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cbComparisonOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbComparisonOption.ForeColor = System.Drawing.Color.White;
            this.cbComparisonOption.FormattingEnabled = true;
            this.cbComparisonOption.Location = new System.Drawing.Point(540, 37);
            this.cbComparisonOption.Name = "cbComparisonOption";
            this.cbComparisonOption.Size = new System.Drawing.Size(267, 21);
            this.cbComparisonOption.TabIndex = 1;
            this.cbComparisonOption.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.CbComparisonOption_DrawItem);
            this.cbComparisonOption.SelectedIndexChanged += new System.EventHandler(this.CbComparisonOption_SelectedIndexChanged);
            // 
            // OptionEditor
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(822, 512);
            this.Controls.Add(this.btnEditSchedule);
            this.Controls.Add(this.txtBanner);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.pnlAll);
            this.Controls.Add(this.btnNavigate);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.cbComparisonOption);
            this.Controls.Add(this.lblComparisonOption);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(830, 500);
            this.Name = "OptionEditor";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Option Editor";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OptionEditor_FormClosing);
            this.Load += new System.EventHandler(this.OptionEditor_Load);
            this.pnlProperties.ResumeLayout(false);
            this.pnlProperties.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvProperties)).EndInit();
            this.pnlEcoProps.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvOptEcoProps)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMeasureEcoProps)).EndInit();
            this.pnlAll.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.Panel pnlProperties;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnNavigate;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.DataGridView dgvProperties;
        private System.Windows.Forms.Label lblProperties;
        private System.Windows.Forms.Label lblOptionType;
        private System.Windows.Forms.ComboBox cbOptionType;
        private System.Windows.Forms.Label lblComparisonOption;
        private MELTEBEX.BEopt.BEoptCommon.BEoptComboBox cbComparisonOption;
        private System.Windows.Forms.CheckBox chkSaveToLibrary;
        private System.Windows.Forms.TextBox txtBanner;
        private System.Windows.Forms.Panel pnlAll;
        private System.Windows.Forms.Timer tmrResetFocus;
        private System.Windows.Forms.CheckBox chkIsNewProjectDefault;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.DataGridViewImageColumn dataGridViewImageColumn2;
        private System.Windows.Forms.Timer tmrRefreshEcoPropGrids;
        private System.Windows.Forms.Button btnEditSchedule;
        private System.Windows.Forms.Panel pnlEcoProps;
        private System.Windows.Forms.Label lblMeasure;
        private System.Windows.Forms.DataGridView dgvOptEcoProps;
        private MELTEBEX.BEopt.BEoptCommon.BEoptComboBox cbMeasure;
        private System.Windows.Forms.DataGridView dgvMeasureEcoProps;
        private System.Windows.Forms.Label lblOptEcoProps;
        private System.Windows.Forms.Timer tmrOptEcoPropResetFocus;
        private System.Windows.Forms.Timer tmrMeasEcoPropResetFocus;
        private System.Windows.Forms.DataGridViewTextBoxColumn PropName;
        private System.Windows.Forms.DataGridViewTextBoxColumn PropUnits;
        private System.Windows.Forms.DataGridViewImageColumn Help;
        private System.Windows.Forms.DataGridViewTextBoxColumn PropValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn PropCompareValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn OptionEcoPropName;
        private System.Windows.Forms.DataGridViewTextBoxColumn OptionEcoPropUnits;
        private System.Windows.Forms.DataGridViewImageColumn OptionEcoPropHelp;
        private System.Windows.Forms.DataGridViewTextBoxColumn OptionEcoPropValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn OptionEcoPropCompareValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn MeasureEcoPropName;
        private System.Windows.Forms.DataGridViewTextBoxColumn MeasureEcoPropUnits;
        private System.Windows.Forms.DataGridViewImageColumn MeasureEcoPropHelp;
        private System.Windows.Forms.DataGridViewTextBoxColumn MeasureEcoPropValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn MeasureEcoPropCompareValue;
    }
}
