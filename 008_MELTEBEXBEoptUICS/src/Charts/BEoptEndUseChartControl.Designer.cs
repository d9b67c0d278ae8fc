namespace MELTEBEX.BEopt.UICS.Charts
{
    partial class BEoptEndUseChartControl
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
            this.btnMaximize = new System.Windows.Forms.Button();
            this.btnMenu = new System.Windows.Forms.Button();
            this.graphTypeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.sourceEnergyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.utilityBillsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.siteEnergyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.siteEnergyElectricityToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.siteEnergyNaturalGasToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.siteEnergyOilToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.siteEnergyPropaneToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cO2EmissionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.componentLoadsHeatingMBtuyrToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.componentLoadsCoolingMBtuyrToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.designLoadsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.componentDesignLoadsHeatingMBtuyrToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.componentDesignLoadsCoolingMBtuyrToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadsNotMetToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.resilienceBatteryHoursToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.hVACCapacitieskBtuhrToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.graphDisplayToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aggregateToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.noneToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.byEndUseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.byFuelTypeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.hideDataLabelsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.hideConstantEndUsesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.hideProductionToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.copyGraphToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyDataToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.copyImageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copyDataToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnMaximize
            // 
            this.btnMaximize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMaximize.Image = global::MELTEBEX.BEopt.UICS.Properties.Resources.Maximize;
            this.btnMaximize.Location = new System.Drawing.Point(478, 0);
            this.btnMaximize.Name = "btnMaximize";
            this.btnMaximize.Size = new System.Drawing.Size(22, 20);
            this.btnMaximize.TabIndex = 7;
            this.btnMaximize.UseVisualStyleBackColor = true;
            this.btnMaximize.Click += new System.EventHandler(this.BtnMaximize_Click);
            // 
            // btnMenu
            // 
            this.btnMenu.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMenu.Image = global::MELTEBEX.BEopt.UICS.Properties.Resources.Menu;
            this.btnMenu.Location = new System.Drawing.Point(457, 0);
            this.btnMenu.Name = "btnMenu";
            this.btnMenu.Size = new System.Drawing.Size(22, 20);
            this.btnMenu.TabIndex = 8;
            this.btnMenu.UseVisualStyleBackColor = true;
            this.btnMenu.Click += new System.EventHandler(this.BtnMenu_Click);
            // 
            // graphTypeToolStripMenuItem
            // 
            this.graphTypeToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.sourceEnergyToolStripMenuItem,
            this.utilityBillsToolStripMenuItem,
            this.siteEnergyToolStripMenuItem,
            this.siteEnergyElectricityToolStripMenuItem,
            this.siteEnergyNaturalGasToolStripMenuItem,
            this.siteEnergyOilToolStripMenuItem,
            this.siteEnergyPropaneToolStripMenuItem,
            this.cO2EmissionsToolStripMenuItem,
            this.loadsToolStripMenuItem,
            this.componentLoadsHeatingMBtuyrToolStripMenuItem,
            this.componentLoadsCoolingMBtuyrToolStripMenuItem,
            this.loadsNotMetToolStripMenuItem,
            this.hVACCapacitieskBtuhrToolStripMenuItem,
            this.designLoadsToolStripMenuItem,
            this.componentDesignLoadsHeatingMBtuyrToolStripMenuItem,
            this.componentDesignLoadsCoolingMBtuyrToolStripMenuItem,
            this.resilienceBatteryHoursToolStripMenuItem});
            this.graphTypeToolStripMenuItem.Name = "graphTypeToolStripMenuItem";
            this.graphTypeToolStripMenuItem.Size = new System.Drawing.Size(210, 24);
            this.graphTypeToolStripMenuItem.Text = "Graph &Type";
            // 
            // sourceEnergyToolStripMenuItem
            // 
            this.sourceEnergyToolStripMenuItem.Checked = true;
            this.sourceEnergyToolStripMenuItem.CheckOnClick = true;
            this.sourceEnergyToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.sourceEnergyToolStripMenuItem.Name = "sourceEnergyToolStripMenuItem";
            this.sourceEnergyToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.sourceEnergyToolStripMenuItem.Text = "Source Energy (MBtu/yr)";
            this.sourceEnergyToolStripMenuItem.Click += new System.EventHandler(this.SourceEnergyToolStripMenuItem_Click);
            // 
            // utilityBillsToolStripMenuItem
            // 
            this.utilityBillsToolStripMenuItem.CheckOnClick = true;
            this.utilityBillsToolStripMenuItem.Name = "utilityBillsToolStripMenuItem";
            this.utilityBillsToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.utilityBillsToolStripMenuItem.Text = "Utility Bills ($/yr)";
            this.utilityBillsToolStripMenuItem.Click += new System.EventHandler(this.UtilityBillsToolStripMenuItem_Click);
            // 
            // siteEnergyToolStripMenuItem
            // 
            this.siteEnergyToolStripMenuItem.CheckOnClick = true;
            this.siteEnergyToolStripMenuItem.Name = "siteEnergyToolStripMenuItem";
            this.siteEnergyToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.siteEnergyToolStripMenuItem.Text = "Site Energy (MBtu/yr)";
            this.siteEnergyToolStripMenuItem.Click += new System.EventHandler(this.SiteEnergyToolStripMenuItem_Click);
            // 
            // siteEnergyElectricityToolStripMenuItem
            // 
            this.siteEnergyElectricityToolStripMenuItem.CheckOnClick = true;
            this.siteEnergyElectricityToolStripMenuItem.Name = "siteEnergyElectricityToolStripMenuItem";
            this.siteEnergyElectricityToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.siteEnergyElectricityToolStripMenuItem.Text = "Site Energy - Electricity (kWh/yr)";
            this.siteEnergyElectricityToolStripMenuItem.Click += new System.EventHandler(this.SiteEnergyElectricityToolStripMenuItem_Click);
            // 
            // siteEnergyNaturalGasToolStripMenuItem
            // 
            this.siteEnergyNaturalGasToolStripMenuItem.CheckOnClick = true;
            this.siteEnergyNaturalGasToolStripMenuItem.Name = "siteEnergyNaturalGasToolStripMenuItem";
            this.siteEnergyNaturalGasToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.siteEnergyNaturalGasToolStripMenuItem.Text = "Site Energy - Natural Gas (Therms/yr)";
            this.siteEnergyNaturalGasToolStripMenuItem.Click += new System.EventHandler(this.SiteEnergyNaturalGasToolStripMenuItem_Click);
            // 
            // siteEnergyOilToolStripMenuItem
            // 
            this.siteEnergyOilToolStripMenuItem.CheckOnClick = true;
            this.siteEnergyOilToolStripMenuItem.Name = "siteEnergyOilToolStripMenuItem";
            this.siteEnergyOilToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.siteEnergyOilToolStripMenuItem.Text = "Site Energy - Oil (gal/yr)";
            this.siteEnergyOilToolStripMenuItem.Click += new System.EventHandler(this.SiteEnergyOilToolStripMenuItem_Click);
            // 
            // siteEnergyPropaneToolStripMenuItem
            // 
            this.siteEnergyPropaneToolStripMenuItem.CheckOnClick = true;
            this.siteEnergyPropaneToolStripMenuItem.Name = "siteEnergyPropaneToolStripMenuItem";
            this.siteEnergyPropaneToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.siteEnergyPropaneToolStripMenuItem.Text = "Site Energy - Propane (gal/yr)";
            this.siteEnergyPropaneToolStripMenuItem.Click += new System.EventHandler(this.SiteEnergyPropaneToolStripMenuItem_Click);
            // 
            // cO2EmissionsToolStripMenuItem
            // 
            this.cO2EmissionsToolStripMenuItem.CheckOnClick = true;
            this.cO2EmissionsToolStripMenuItem.Name = "cO2EmissionsToolStripMenuItem";
            this.cO2EmissionsToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.cO2EmissionsToolStripMenuItem.Text = "CO2e Emissions (Lbs/yr)";
            this.cO2EmissionsToolStripMenuItem.Click += new System.EventHandler(this.CO2EmissionsToolStripMenuItem_Click);
            // 
            // loadsToolStripMenuItem
            // 
            this.loadsToolStripMenuItem.CheckOnClick = true;
            this.loadsToolStripMenuItem.Name = "loadsToolStripMenuItem";
            this.loadsToolStripMenuItem.Size = new System.Drawing.Size(280, 22);
            this.loadsToolStripMenuItem.Text = "Loads (MBtu/yr)";
            this.loadsToolStripMenuItem.Click += new System.EventHandler(this.LoadsToolStripMenuItem_Click);
            // 
            // componentLoadsHeatingMBtuyrToolStripMenuItem
            // 
            this.componentLoadsHeatingMBtuyrToolStripMenuItem.Name = "componentLoadsHeatingMBtuyrToolStripMenuItem";
            this.componentLoadsHeatingMBtuyrToolStripMenuItem.Size = new System.Drawing.Size(280, 22);
            this.componentLoadsHeatingMBtuyrToolStripMenuItem.Text = "Loads - Heating Components (MBtu/yr)";
            this.componentLoadsHeatingMBtuyrToolStripMenuItem.Click += new System.EventHandler(this.ComponentLoadsHeatingMBtuyrToolStripMenuItem_Click);
            // 
            // componentLoadsCoolingMBtuyrToolStripMenuItem
            // 
            this.componentLoadsCoolingMBtuyrToolStripMenuItem.Name = "componentLoadsCoolingMBtuyrToolStripMenuItem";
            this.componentLoadsCoolingMBtuyrToolStripMenuItem.Size = new System.Drawing.Size(280, 22);
            this.componentLoadsCoolingMBtuyrToolStripMenuItem.Text = "Loads - Cooling Components (MBtu/yr)";
            this.componentLoadsCoolingMBtuyrToolStripMenuItem.Click += new System.EventHandler(this.ComponentLoadsCoolingMBtuyrToolStripMenuItem_Click);
            // 
            // designLoadsToolStripMenuItem
            // 
            this.designLoadsToolStripMenuItem.CheckOnClick = true;
            this.designLoadsToolStripMenuItem.Name = "designLoadsToolStripMenuItem";
            this.designLoadsToolStripMenuItem.Size = new System.Drawing.Size(280, 22);
            this.designLoadsToolStripMenuItem.Text = "HVAC Design Loads (kBtu/hr)";
            this.designLoadsToolStripMenuItem.Click += new System.EventHandler(this.DesignLoadsToolStripMenuItem_Click);
            // 
            // componentDesignLoadsHeatingMBtuyrToolStripMenuItem
            // 
            this.componentDesignLoadsHeatingMBtuyrToolStripMenuItem.Name = "componentDesignLoadsHeatingMBtuyrToolStripMenuItem";
            this.componentDesignLoadsHeatingMBtuyrToolStripMenuItem.Size = new System.Drawing.Size(280, 22);
            this.componentDesignLoadsHeatingMBtuyrToolStripMenuItem.Text = "HVAC Design Loads - Heating Components (kBtu/hr)";
            this.componentDesignLoadsHeatingMBtuyrToolStripMenuItem.Click += new System.EventHandler(this.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem_Click);
            // 
            // componentDesignLoadsCoolingMBtuyrToolStripMenuItem
            // 
            this.componentDesignLoadsCoolingMBtuyrToolStripMenuItem.Name = "componentDesignLoadsCoolingMBtuyrToolStripMenuItem";
            this.componentDesignLoadsCoolingMBtuyrToolStripMenuItem.Size = new System.Drawing.Size(280, 22);
            this.componentDesignLoadsCoolingMBtuyrToolStripMenuItem.Text = "HVAC Design Loads - Cooling Components (kBtu/hr)";
            this.componentDesignLoadsCoolingMBtuyrToolStripMenuItem.Click += new System.EventHandler(this.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem_Click);
            // 
            // loadsNotMetToolStripMenuItem
            // 
            this.loadsNotMetToolStripMenuItem.CheckOnClick = true;
            this.loadsNotMetToolStripMenuItem.Name = "loadsNotMetToolStripMenuItem";
            this.loadsNotMetToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.loadsNotMetToolStripMenuItem.Text = "Loads Not Met (hrs)";
            this.loadsNotMetToolStripMenuItem.Click += new System.EventHandler(this.LoadsNotMetToolStripMenuItem_Click);
            // 
            // hVACCapacitieskBtuhrToolStripMenuItem
            // 
            this.hVACCapacitieskBtuhrToolStripMenuItem.CheckOnClick = true;
            this.hVACCapacitieskBtuhrToolStripMenuItem.Name = "hVACCapacitieskBtuhrToolStripMenuItem";
            this.hVACCapacitieskBtuhrToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.hVACCapacitieskBtuhrToolStripMenuItem.Text = "HVAC Capacities (kBtu/hr)";
            this.hVACCapacitieskBtuhrToolStripMenuItem.Click += new System.EventHandler(this.HVACCapacitieskBtuhrToolStripMenuItem_Click);
            // 
            // resilienceBatteryHoursToolStripMenuItem
            // 
            this.resilienceBatteryHoursToolStripMenuItem.CheckOnClick = true;
            this.resilienceBatteryHoursToolStripMenuItem.Name = "resilienceBatteryHoursToolStripMenuItem";
            this.resilienceBatteryHoursToolStripMenuItem.Size = new System.Drawing.Size(337, 26);
            this.resilienceBatteryHoursToolStripMenuItem.Text = "Resilience - Battery (hrs)";
            this.resilienceBatteryHoursToolStripMenuItem.Click += new System.EventHandler(this.ResilienceBatteryHoursToolStripMenuItem_Click);
            // 
            // graphDisplayToolStripMenuItem
            // 
            this.graphDisplayToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aggregateToolStripMenuItem,
            this.hideDataLabelsToolStripMenuItem,
            this.hideConstantEndUsesToolStripMenuItem,
            this.hideProductionToolStripMenuItem});
            this.graphDisplayToolStripMenuItem.Name = "graphDisplayToolStripMenuItem";
            this.graphDisplayToolStripMenuItem.Size = new System.Drawing.Size(210, 24);
            this.graphDisplayToolStripMenuItem.Text = "Graph &Display";
            // 
            // aggregateToolStripMenuItem
            // 
            this.aggregateToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.noneToolStripMenuItem,
            this.byEndUseToolStripMenuItem,
            this.byFuelTypeToolStripMenuItem});
            this.aggregateToolStripMenuItem.Name = "aggregateToolStripMenuItem";
            this.aggregateToolStripMenuItem.Size = new System.Drawing.Size(249, 26);
            this.aggregateToolStripMenuItem.Text = "Aggregate";
            // 
            // noneToolStripMenuItem
            // 
            this.noneToolStripMenuItem.Checked = true;
            this.noneToolStripMenuItem.CheckOnClick = true;
            this.noneToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.noneToolStripMenuItem.Name = "noneToolStripMenuItem";
            this.noneToolStripMenuItem.Size = new System.Drawing.Size(224, 26);
            this.noneToolStripMenuItem.Text = "None";
            this.noneToolStripMenuItem.Click += new System.EventHandler(this.NoneToolStripMenuItem_Click);
            // 
            // byEndUseToolStripMenuItem
            // 
            this.byEndUseToolStripMenuItem.CheckOnClick = true;
            this.byEndUseToolStripMenuItem.Name = "byEndUseToolStripMenuItem";
            this.byEndUseToolStripMenuItem.Size = new System.Drawing.Size(224, 26);
            this.byEndUseToolStripMenuItem.Text = "By End Use";
            this.byEndUseToolStripMenuItem.Click += new System.EventHandler(this.ByEndUseToolStripMenuItem_Click);
            // 
            // byFuelTypeToolStripMenuItem
            // 
            this.byFuelTypeToolStripMenuItem.CheckOnClick = true;
            this.byFuelTypeToolStripMenuItem.Name = "byFuelTypeToolStripMenuItem";
            this.byFuelTypeToolStripMenuItem.Size = new System.Drawing.Size(224, 26);
            this.byFuelTypeToolStripMenuItem.Text = "By Fuel Type";
            this.byFuelTypeToolStripMenuItem.Click += new System.EventHandler(this.ByFuelTypeToolStripMenuItem_Click);
            // 
            // hideDataLabelsToolStripMenuItem
            // 
            this.hideDataLabelsToolStripMenuItem.CheckOnClick = true;
            this.hideDataLabelsToolStripMenuItem.Name = "hideDataLabelsToolStripMenuItem";
            this.hideDataLabelsToolStripMenuItem.Size = new System.Drawing.Size(249, 26);
            this.hideDataLabelsToolStripMenuItem.Text = "Hide Data Labels";
            this.hideDataLabelsToolStripMenuItem.Click += new System.EventHandler(this.HideDataLabelsToolStripMenuItem_Click);
            // 
            // hideConstantEndUsesToolStripMenuItem
            // 
            this.hideConstantEndUsesToolStripMenuItem.CheckOnClick = true;
            this.hideConstantEndUsesToolStripMenuItem.Name = "hideConstantEndUsesToolStripMenuItem";
            this.hideConstantEndUsesToolStripMenuItem.Size = new System.Drawing.Size(249, 26);
            this.hideConstantEndUsesToolStripMenuItem.Text = "Hide Constant End Uses";
            this.hideConstantEndUsesToolStripMenuItem.Click += new System.EventHandler(this.HideConstantEndUsesToolStripMenuItem_Click);
            // 
            // hideProductionToolStripMenuItem
            // 
            this.hideProductionToolStripMenuItem.CheckOnClick = true;
            this.hideProductionToolStripMenuItem.Name = "hideProductionToolStripMenuItem";
            this.hideProductionToolStripMenuItem.Size = new System.Drawing.Size(249, 26);
            this.hideProductionToolStripMenuItem.Text = "Hide Production";
            this.hideProductionToolStripMenuItem.Click += new System.EventHandler(this.HideProductionToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(207, 6);
            // 
            // copyGraphToolStripMenuItem
            // 
            this.copyGraphToolStripMenuItem.Name = "copyGraphToolStripMenuItem";
            this.copyGraphToolStripMenuItem.Size = new System.Drawing.Size(210, 24);
            this.copyGraphToolStripMenuItem.Text = "Export &Image";
            this.copyGraphToolStripMenuItem.Click += new System.EventHandler(this.CopyGraphToolStripMenuItem_Click);
            // 
            // copyDataToolStripMenuItem
            // 
            this.copyDataToolStripMenuItem.Name = "copyDataToolStripMenuItem";
            this.copyDataToolStripMenuItem.Size = new System.Drawing.Size(210, 24);
            this.copyDataToolStripMenuItem.Text = "&Export Data";
            this.copyDataToolStripMenuItem.Click += new System.EventHandler(this.ExportDataToolStripMenuItem_Click);
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.graphTypeToolStripMenuItem,
            this.graphDisplayToolStripMenuItem,
            this.toolStripSeparator1,
            this.copyImageToolStripMenuItem,
            this.copyGraphToolStripMenuItem,
            this.copyDataToolStripMenuItem1,
            this.copyDataToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(211, 206);
            this.contextMenuStrip1.Opening += new System.ComponentModel.CancelEventHandler(this.ContextMenuStrip1_Opening);
            // 
            // copyImageToolStripMenuItem
            // 
            this.copyImageToolStripMenuItem.Name = "copyImageToolStripMenuItem";
            this.copyImageToolStripMenuItem.Size = new System.Drawing.Size(210, 24);
            this.copyImageToolStripMenuItem.Text = "&Copy Image";
            this.copyImageToolStripMenuItem.Click += new System.EventHandler(this.CopyImageToolStripMenuItem_Click);
            // 
            // copyDataToolStripMenuItem1
            // 
            this.copyDataToolStripMenuItem1.Name = "copyDataToolStripMenuItem1";
            this.copyDataToolStripMenuItem1.Size = new System.Drawing.Size(210, 24);
            this.copyDataToolStripMenuItem1.Text = "Copy D&ata";
            this.copyDataToolStripMenuItem1.Click += new System.EventHandler(this.CopyDataToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(210, 24);
            this.helpToolStripMenuItem.Text = "&Help";
            this.helpToolStripMenuItem.Click += new System.EventHandler(this.HelpToolStripMenuItem_Click);
            // 
            // BEoptEndUseChartControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.Transparent;
            this.ContextMenuStrip = this.contextMenuStrip1;
            this.Controls.Add(this.btnMenu);
            this.Controls.Add(this.btnMaximize);
            this.DoubleBuffered = true;
            this.Name = "BEoptEndUseChartControl";
            this.Size = new System.Drawing.Size(500, 350);
            this.contextMenuStrip1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Button btnMaximize;
        private System.Windows.Forms.Button btnMenu;
        private System.Windows.Forms.ToolStripMenuItem graphTypeToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem sourceEnergyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem utilityBillsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem siteEnergyElectricityToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem siteEnergyNaturalGasToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem siteEnergyOilToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem siteEnergyPropaneToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cO2EmissionsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadsNotMetToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem resilienceBatteryHoursToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem graphDisplayToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aggregateToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem noneToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem byEndUseToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem byFuelTypeToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem hideDataLabelsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem hideConstantEndUsesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem hideProductionToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem copyGraphToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyDataToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem designLoadsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyImageToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem siteEnergyToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copyDataToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem hVACCapacitieskBtuhrToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem componentLoadsHeatingMBtuyrToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem componentLoadsCoolingMBtuyrToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem componentDesignLoadsHeatingMBtuyrToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem componentDesignLoadsCoolingMBtuyrToolStripMenuItem;
    }
}
