using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    partial class ScheduleWizardTabControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            this.panel1 = new System.Windows.Forms.Panel();
            this.cmsGraph = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.yAxisDisplayToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.enteredValuesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sumTo1ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.averageTo10ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.peakIs10ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.DynamicText = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Value = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cmsGrid = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pasteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.CompareValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cmsGraph.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.cmsGrid.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.BackColor = System.Drawing.Color.Transparent;
            this.panel1.ContextMenuStrip = this.cmsGraph;
            this.panel1.Location = new System.Drawing.Point(3, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(413, 297);
            this.panel1.TabIndex = 17;
            this.panel1.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel1_Paint);
            // 
            // cmsGraph
            // 
            this.cmsGraph.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.yAxisDisplayToolStripMenuItem});
            this.cmsGraph.Name = "cmsPopup";
            this.cmsGraph.Size = new System.Drawing.Size(108, 26);
            this.cmsGraph.Opening += new System.ComponentModel.CancelEventHandler(this.CmsPopup_Opening);
            // 
            // yAxisDisplayToolStripMenuItem
            // 
            this.yAxisDisplayToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.enteredValuesToolStripMenuItem,
            this.sumTo1ToolStripMenuItem,
            this.averageTo10ToolStripMenuItem,
            this.peakIs10ToolStripMenuItem});
            this.yAxisDisplayToolStripMenuItem.Name = "yAxisDisplayToolStripMenuItem";
            this.yAxisDisplayToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.yAxisDisplayToolStripMenuItem.Text = "Y-Axis";
            // 
            // enteredValuesToolStripMenuItem
            // 
            this.enteredValuesToolStripMenuItem.Checked = true;
            this.enteredValuesToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.enteredValuesToolStripMenuItem.CheckOnClick = true;
            this.enteredValuesToolStripMenuItem.Name = "enteredValuesToolStripMenuItem";
            this.enteredValuesToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.enteredValuesToolStripMenuItem.Text = "Entered Values";
            this.enteredValuesToolStripMenuItem.Click += new System.EventHandler(this.EnteredValuesToolStripMenuItem_Click);
            // 
            // sumTo1ToolStripMenuItem
            // 
            this.sumTo1ToolStripMenuItem.CheckOnClick = true;
            this.sumTo1ToolStripMenuItem.Name = "sumTo1ToolStripMenuItem";
            this.sumTo1ToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.sumTo1ToolStripMenuItem.Text = "Sum to 1.0";
            this.sumTo1ToolStripMenuItem.Click += new System.EventHandler(this.SumTo1ToolStripMenuItem_Click);
            // 
            // averageTo10ToolStripMenuItem
            // 
            this.averageTo10ToolStripMenuItem.CheckOnClick = true;
            this.averageTo10ToolStripMenuItem.Name = "averageTo10ToolStripMenuItem";
            this.averageTo10ToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.averageTo10ToolStripMenuItem.Text = "Average to 1.0";
            this.averageTo10ToolStripMenuItem.Click += new System.EventHandler(this.AverageTo10ToolStripMenuItem_Click);
            // 
            // peakIs10ToolStripMenuItem
            // 
            this.peakIs10ToolStripMenuItem.CheckOnClick = true;
            this.peakIs10ToolStripMenuItem.Name = "peakIs10ToolStripMenuItem";
            this.peakIs10ToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.peakIs10ToolStripMenuItem.Text = "Peak is 1.0";
            this.peakIs10ToolStripMenuItem.Click += new System.EventHandler(this.PeakIs10ToolStripMenuItem_Click);
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToResizeColumns = false;
            this.dataGridView1.AllowUserToResizeRows = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.BackgroundColor = System.Drawing.Color.White;
            this.dataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dataGridView1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.DynamicText,
            this.Value,
            this.CompareValue});
            this.dataGridView1.Location = new System.Drawing.Point(422, 3);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dataGridView1.ShowEditingIcon = false;
            this.dataGridView1.Size = new System.Drawing.Size(221, 297);
            this.dataGridView1.TabIndex = 16;
            this.dataGridView1.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridView1_CellValueChanged);
            this.dataGridView1.KeyUp += new System.Windows.Forms.KeyEventHandler(this.Form1_KeyUp);
            // 
            // DynamicText
            // 
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black;
            this.DynamicText.DefaultCellStyle = dataGridViewCellStyle1;
            this.DynamicText.HeaderText = "DynamicText";
            this.DynamicText.Name = "DynamicText";
            this.DynamicText.ReadOnly = true;
            this.DynamicText.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.DynamicText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // Value
            // 
            this.Value.ContextMenuStrip = this.cmsGrid;
            this.Value.HeaderText = "Value";
            this.Value.Name = "Value";
            this.Value.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.Value.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // cmsGrid
            // 
            this.cmsGrid.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.copyToolStripMenuItem,
            this.pasteToolStripMenuItem});
            this.cmsGrid.Name = "cmsGrid";
            this.cmsGrid.Size = new System.Drawing.Size(103, 48);
            this.cmsGrid.Opening += new System.ComponentModel.CancelEventHandler(this.CmsGrid_Opening);
            // 
            // copyToolStripMenuItem
            // 
            this.copyToolStripMenuItem.Image = Resources.copy;
            this.copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            this.copyToolStripMenuItem.Size = new System.Drawing.Size(102, 22);
            this.copyToolStripMenuItem.Text = "Copy";
            this.copyToolStripMenuItem.Click += new System.EventHandler(this.CopyToolStripMenuItem_Click);
            // 
            // pasteToolStripMenuItem
            // 
            this.pasteToolStripMenuItem.Image = Resources.paste;
            this.pasteToolStripMenuItem.Name = "pasteToolStripMenuItem";
            this.pasteToolStripMenuItem.Size = new System.Drawing.Size(102, 22);
            this.pasteToolStripMenuItem.Text = "Paste";
            this.pasteToolStripMenuItem.Click += new System.EventHandler(this.PasteToolStripMenuItem_Click);
            // 
            // CompareValue
            // 
            this.CompareValue.ContextMenuStrip = this.cmsGrid;
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.Moccasin;
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.GrayText;
            this.CompareValue.DefaultCellStyle = dataGridViewCellStyle2;
            this.CompareValue.HeaderText = "CompareValue";
            this.CompareValue.Name = "CompareValue";
            this.CompareValue.ReadOnly = true;
            this.CompareValue.Visible = false;
            // 
            // ScheduleWizardTabControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.dataGridView1);
            this.Name = "ScheduleWizardTabControl";
            this.Size = new System.Drawing.Size(658, 305);
            this.Load += new System.EventHandler(this.ScheduleWizardTab_Load);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.Form1_KeyUp);
            this.Resize += new System.EventHandler(this.ScheduleWizardTab_Resize);
            this.cmsGraph.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.cmsGrid.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.DataGridViewTextBoxColumn DynamicText;
        private System.Windows.Forms.DataGridViewTextBoxColumn Value;
        private System.Windows.Forms.ContextMenuStrip cmsGraph;
        private System.Windows.Forms.ToolStripMenuItem yAxisDisplayToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem enteredValuesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem sumTo1ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem averageTo10ToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip cmsGrid;
        private System.Windows.Forms.ToolStripMenuItem copyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pasteToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn CompareValue;
        private System.Windows.Forms.ToolStripMenuItem peakIs10ToolStripMenuItem;
    }
}
