namespace MELTEBEX.BEopt.UICS
{
    partial class BEoptEfficiencyCostsChartControl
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
            components = new System.ComponentModel.Container();
            btnMaximize = new System.Windows.Forms.Button();
            btnMenu = new System.Windows.Forms.Button();
            graphTypeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            presentToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            initialCostToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            graphDisplayToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            incrementalCostsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            showDifferencesOnlyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            copyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            exportDataToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(components);
            copyImageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            btnCollapse = new System.Windows.Forms.Button();
            btnExpand = new System.Windows.Forms.Button();
            _bEoptYAxis1 = new BEoptYAxis();
            _bEoptEfficiencyCostsGridControl1 = new BEoptEfficiencyCostsGridControl();
            _scenarioFooterLegend1 = new ScenarioFooterLegend();
            _scenarioFooter1 = new ScenarioFooter();
            _scenarioHeader1 = new ScenarioHeader();
            copyDataToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            contextMenuStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // btnMaximize
            // 
            btnMaximize.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            btnMaximize.Image = MELTEBEX.BEopt.UICS.Properties.Resources.Maximize;
            btnMaximize.Location = new System.Drawing.Point(1008, 0);
            btnMaximize.Name = "btnMaximize";
            btnMaximize.Size = new System.Drawing.Size(22, 20);
            btnMaximize.TabIndex = 6;
            btnMaximize.UseVisualStyleBackColor = true;
            btnMaximize.Click += BtnMaximize_Click;
            // 
            // btnMenu
            // 
            btnMenu.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            btnMenu.Image = MELTEBEX.BEopt.UICS.Properties.Resources.Menu;
            btnMenu.Location = new System.Drawing.Point(987, 0);
            btnMenu.Name = "btnMenu";
            btnMenu.Size = new System.Drawing.Size(22, 20);
            btnMenu.TabIndex = 7;
            btnMenu.UseVisualStyleBackColor = true;
            btnMenu.Click += BtnMenu_Click;
            // 
            // graphTypeToolStripMenuItem
            // 
            graphTypeToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { presentToolStripMenuItem, initialCostToolStripMenuItem });
            graphTypeToolStripMenuItem.Name = "graphTypeToolStripMenuItem";
            graphTypeToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            graphTypeToolStripMenuItem.Text = "Graph &Type";
            // 
            // presentToolStripMenuItem
            // 
            presentToolStripMenuItem.Checked = true;
            presentToolStripMenuItem.CheckOnClick = true;
            presentToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            presentToolStripMenuItem.Name = "presentToolStripMenuItem";
            presentToolStripMenuItem.Size = new System.Drawing.Size(162, 22);
            presentToolStripMenuItem.Text = "Present Value ($)";
            presentToolStripMenuItem.Click += PresentToolStripMenuItem_Click;
            // 
            // initialCostToolStripMenuItem
            // 
            initialCostToolStripMenuItem.CheckOnClick = true;
            initialCostToolStripMenuItem.Name = "initialCostToolStripMenuItem";
            initialCostToolStripMenuItem.Size = new System.Drawing.Size(162, 22);
            initialCostToolStripMenuItem.Text = "Initial Cost ($)";
            initialCostToolStripMenuItem.Click += InitialCostToolStripMenuItem_Click;
            // 
            // graphDisplayToolStripMenuItem
            // 
            graphDisplayToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { incrementalCostsToolStripMenuItem, showDifferencesOnlyToolStripMenuItem });
            graphDisplayToolStripMenuItem.Name = "graphDisplayToolStripMenuItem";
            graphDisplayToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            graphDisplayToolStripMenuItem.Text = "Graph &Display";
            // 
            // incrementalCostsToolStripMenuItem
            // 
            incrementalCostsToolStripMenuItem.CheckOnClick = true;
            incrementalCostsToolStripMenuItem.Name = "incrementalCostsToolStripMenuItem";
            incrementalCostsToolStripMenuItem.Size = new System.Drawing.Size(201, 22);
            incrementalCostsToolStripMenuItem.Text = "Show Incremental Costs";
            incrementalCostsToolStripMenuItem.Click += IncrementalCostsToolStripMenuItem_Click;
            // 
            // showDifferencesOnlyToolStripMenuItem
            // 
            showDifferencesOnlyToolStripMenuItem.CheckOnClick = true;
            showDifferencesOnlyToolStripMenuItem.Name = "showDifferencesOnlyToolStripMenuItem";
            showDifferencesOnlyToolStripMenuItem.Size = new System.Drawing.Size(201, 22);
            showDifferencesOnlyToolStripMenuItem.Text = "Show Differences Only";
            showDifferencesOnlyToolStripMenuItem.Click += ShowDifferencesOnlyToolStripMenuItem_Click;
            // 
            // toolStripSeparator1
            // 
            toolStripSeparator1.Name = "toolStripSeparator1";
            toolStripSeparator1.Size = new System.Drawing.Size(149, 6);
            // 
            // copyToolStripMenuItem
            // 
            copyToolStripMenuItem.Name = "copyToolStripMenuItem";
            copyToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            copyToolStripMenuItem.Text = "Export &Image";
            copyToolStripMenuItem.Click += CopyToolStripMenuItem_Click;
            // 
            // exportDataToolStripMenuItem
            // 
            exportDataToolStripMenuItem.Name = "exportDataToolStripMenuItem";
            exportDataToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            exportDataToolStripMenuItem.Text = "&Export Data";
            exportDataToolStripMenuItem.Click += ExportDataToolStripMenuItem_Click;
            // 
            // contextMenuStrip1
            // 
            contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { graphTypeToolStripMenuItem, graphDisplayToolStripMenuItem, toolStripSeparator1, copyImageToolStripMenuItem, copyToolStripMenuItem, copyDataToolStripMenuItem, exportDataToolStripMenuItem, helpToolStripMenuItem });
            contextMenuStrip1.Name = "contextMenuStrip1";
            contextMenuStrip1.Size = new System.Drawing.Size(153, 186);
            contextMenuStrip1.Opening += ContextMenuStrip1_Opening;
            // 
            // copyImageToolStripMenuItem
            // 
            copyImageToolStripMenuItem.Name = "copyImageToolStripMenuItem";
            copyImageToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            copyImageToolStripMenuItem.Text = "&Copy Image";
            copyImageToolStripMenuItem.Click += CopyImageToolStripMenuItem_Click;
            // 
            // helpToolStripMenuItem
            // 
            helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            helpToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            helpToolStripMenuItem.Text = "&Help";
            helpToolStripMenuItem.Click += HelpToolStripMenuItem_Click;
            // 
            // btnCollapse
            // 
            btnCollapse.Font = new System.Drawing.Font(Font.FontFamily, Font.Size, System.Drawing.FontStyle.Bold);
            btnCollapse.Location = new System.Drawing.Point(0, 63);
            btnCollapse.Margin = new System.Windows.Forms.Padding(0);
            btnCollapse.Name = "btnCollapse";
            btnCollapse.Size = new System.Drawing.Size(20, 20);
            btnCollapse.TabIndex = 8;
            btnCollapse.Text = "-";
            btnCollapse.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            btnCollapse.UseVisualStyleBackColor = true;
            btnCollapse.Click += BtnCollapse_Click;
            // 
            // btnExpand
            // 
            btnExpand.Font = new System.Drawing.Font(Font.FontFamily, Font.Size, System.Drawing.FontStyle.Bold);
            btnExpand.Location = new System.Drawing.Point(20, 63);
            btnExpand.Margin = new System.Windows.Forms.Padding(0);
            btnExpand.Name = "btnExpand";
            btnExpand.Size = new System.Drawing.Size(20, 20);
            btnExpand.TabIndex = 9;
            btnExpand.Text = "+";
            btnExpand.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            btnExpand.UseVisualStyleBackColor = true;
            btnExpand.Click += BtnExpand_Click;
            // 
            // _bEoptYAxis1
            // 
            _bEoptYAxis1.Anchor = System.Windows.Forms.AnchorStyles.Left;
            _bEoptYAxis1.BackColor = System.Drawing.Color.White;
            _bEoptYAxis1.Location = new System.Drawing.Point(0, 63);
            _bEoptYAxis1.Name = "_bEoptYAxis1";
            _bEoptYAxis1.Size = new System.Drawing.Size(171, 471);
            _bEoptYAxis1.TabIndex = 3;
            // 
            // _bEoptEfficiencyCostsGridControl1
            // 
            _bEoptEfficiencyCostsGridControl1.Anchor = System.Windows.Forms.AnchorStyles.Left;
            _bEoptEfficiencyCostsGridControl1.BackColor = System.Drawing.SystemColors.Window;
            _bEoptEfficiencyCostsGridControl1.Location = new System.Drawing.Point(177, 63);
            _bEoptEfficiencyCostsGridControl1.Name = "_bEoptEfficiencyCostsGridControl1";
            _bEoptEfficiencyCostsGridControl1.Size = new System.Drawing.Size(500, 471);
            _bEoptEfficiencyCostsGridControl1.TabIndex = 0;
            // 
            // _scenarioFooterLegend1
            // 
            _scenarioFooterLegend1.BackColor = System.Drawing.Color.White;
            _scenarioFooterLegend1.Location = new System.Drawing.Point(177, 591);
            _scenarioFooterLegend1.Name = "_scenarioFooterLegend1";
            _scenarioFooterLegend1.Size = new System.Drawing.Size(500, 62);
            _scenarioFooterLegend1.TabIndex = 4;
            // 
            // _scenarioFooter1
            // 
            _scenarioFooter1.BackColor = System.Drawing.SystemColors.Window;
            _scenarioFooter1.Location = new System.Drawing.Point(177, 540);
            _scenarioFooter1.Name = "_scenarioFooter1";
            _scenarioFooter1.Size = new System.Drawing.Size(500, 45);
            _scenarioFooter1.TabIndex = 5;
            // 
            // _scenarioHeader1
            // 
            _scenarioHeader1.Anchor = System.Windows.Forms.AnchorStyles.Top;
            _scenarioHeader1.BackColor = System.Drawing.SystemColors.Window;
            _scenarioHeader1.Location = new System.Drawing.Point(177, -3);
            _scenarioHeader1.Name = "_scenarioHeader1";
            _scenarioHeader1.Size = new System.Drawing.Size(500, 60);
            _scenarioHeader1.TabIndex = 2;
            // 
            // copyDataToolStripMenuItem
            // 
            copyDataToolStripMenuItem.Name = "copyDataToolStripMenuItem";
            copyDataToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            copyDataToolStripMenuItem.Text = "Copy D&ata";
            copyDataToolStripMenuItem.Click += CopyDataToolStripMenuItem_Click;
            // 
            // BEoptEfficiencyCostsChartControl
            // 
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            BackColor = System.Drawing.Color.White;
            ContextMenuStrip = contextMenuStrip1;
            Controls.Add(btnCollapse);
            Controls.Add(btnExpand);
            Controls.Add(btnMenu);
            Controls.Add(btnMaximize);
            Controls.Add(_bEoptYAxis1);
            Controls.Add(_bEoptEfficiencyCostsGridControl1);
            Controls.Add(_scenarioFooterLegend1);
            Controls.Add(_scenarioFooter1);
            Controls.Add(_scenarioHeader1);
            DoubleBuffered = true;
            Name = "BEoptEfficiencyCostsChartControl";
            Size = new System.Drawing.Size(1030, 666);
            contextMenuStrip1.ResumeLayout(false);
            ResumeLayout(false);
        }

        #endregion
        private BEoptEfficiencyCostsGridControl _bEoptEfficiencyCostsGridControl1;
        private ScenarioHeader _scenarioHeader1;
        private BEoptYAxis _bEoptYAxis1;
        private ScenarioFooterLegend _scenarioFooterLegend1;
        private ScenarioFooter _scenarioFooter1;
        private System.Windows.Forms.Button btnMaximize;
        private System.Windows.Forms.Button btnMenu;
        private System.Windows.Forms.ToolStripMenuItem graphTypeToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem presentToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem initialCostToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem graphDisplayToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem incrementalCostsToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem copyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exportDataToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.Button btnCollapse;
        private System.Windows.Forms.Button btnExpand;
        private System.Windows.Forms.ToolStripMenuItem showDifferencesOnlyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyImageToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyDataToolStripMenuItem;
    }
}
