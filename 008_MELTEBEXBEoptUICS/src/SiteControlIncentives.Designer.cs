using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    partial class SiteControlIncentives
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SiteControlIncentives));
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.Close_Button = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.tbType = new System.Windows.Forms.TabControl();
            this.tpTaxCredits = new System.Windows.Forms.TabPage();
            this.icmbTaxCreditFuelAndEntity = new ImageCombo();
            this.pnlMaxTaxCredit = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.chkTaxCreditApplyToRef = new System.Windows.Forms.CheckBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.txtTaxCreditMaxPercent = new System.Windows.Forms.TextBox();
            this.txtTaxCreditMaxAmount = new System.Windows.Forms.TextBox();
            this.gbTaxCredits = new System.Windows.Forms.GroupBox();
            this.flpTaxCredits = new System.Windows.Forms.FlowLayoutPanel();
            this.tpRebates = new System.Windows.Forms.TabPage();
            this.icmbRebateFuelAndEntity = new ImageCombo();
            this.pnlMaxRebate = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.chkRebateApplyToRef = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtRebateMaxPercent = new System.Windows.Forms.TextBox();
            this.txtRebateMaxAmount = new System.Windows.Forms.TextBox();
            this.gbRebates = new System.Windows.Forms.GroupBox();
            this.flpRebates = new System.Windows.Forms.FlowLayoutPanel();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.lblInstructions = new System.Windows.Forms.Label();
            this.TableLayoutPanel1.SuspendLayout();
            this.tbType.SuspendLayout();
            this.tpTaxCredits.SuspendLayout();
            this.pnlMaxTaxCredit.SuspendLayout();
            this.gbTaxCredits.SuspendLayout();
            this.tpRebates.SuspendLayout();
            this.pnlMaxRebate.SuspendLayout();
            this.gbRebates.SuspendLayout();
            this.SuspendLayout();
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 116F));
            this.TableLayoutPanel1.Controls.Add(this.Close_Button, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.btnHelp, 0, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(12, 240);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(436, 29);
            this.TableLayoutPanel1.TabIndex = 36;
            // 
            // Close_Button
            // 
            this.Close_Button.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.Close_Button.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Close_Button.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close_Button.Location = new System.Drawing.Point(369, 3);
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
            this.btnHelp.Click += new System.EventHandler(this.BtnHelp_Click);
            // 
            // tbType
            // 
            this.tbType.Controls.Add(this.tpTaxCredits);
            this.tbType.Controls.Add(this.tpRebates);
            this.tbType.ImageList = this.imageList1;
            this.tbType.Location = new System.Drawing.Point(12, 47);
            this.tbType.Name = "tbType";
            this.tbType.SelectedIndex = 0;
            this.tbType.Size = new System.Drawing.Size(436, 187);
            this.tbType.TabIndex = 38;
            // 
            // tpTaxCredits
            // 
            this.tpTaxCredits.Controls.Add(this.icmbTaxCreditFuelAndEntity);
            this.tpTaxCredits.Controls.Add(this.pnlMaxTaxCredit);
            this.tpTaxCredits.Controls.Add(this.gbTaxCredits);
            this.tpTaxCredits.Location = new System.Drawing.Point(4, 22);
            this.tpTaxCredits.Name = "tpTaxCredits";
            this.tpTaxCredits.Padding = new System.Windows.Forms.Padding(3);
            this.tpTaxCredits.Size = new System.Drawing.Size(428, 161);
            this.tpTaxCredits.TabIndex = 0;
            this.tpTaxCredits.Text = "Tax Credits";
            this.tpTaxCredits.UseVisualStyleBackColor = true;
            // 
            // icmbTaxCreditFuelAndEntity
            // 
            this.icmbTaxCreditFuelAndEntity.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.icmbTaxCreditFuelAndEntity.FormattingEnabled = true;
            this.icmbTaxCreditFuelAndEntity.Location = new System.Drawing.Point(25, 11);
            this.icmbTaxCreditFuelAndEntity.Name = "icmbTaxCreditFuelAndEntity";
            this.icmbTaxCreditFuelAndEntity.Size = new System.Drawing.Size(150, 21);
            this.icmbTaxCreditFuelAndEntity.TabIndex = 39;
            this.icmbTaxCreditFuelAndEntity.SelectedIndexChanged += new System.EventHandler(this.IcmbTaxCreditFuelAndEntity_SelectedIndexChanged);
            // 
            // pnlMaxTaxCredit
            // 
            this.pnlMaxTaxCredit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlMaxTaxCredit.Controls.Add(this.panel1);
            this.pnlMaxTaxCredit.Controls.Add(this.chkTaxCreditApplyToRef);
            this.pnlMaxTaxCredit.Controls.Add(this.label5);
            this.pnlMaxTaxCredit.Controls.Add(this.label6);
            this.pnlMaxTaxCredit.Controls.Add(this.label7);
            this.pnlMaxTaxCredit.Controls.Add(this.label8);
            this.pnlMaxTaxCredit.Controls.Add(this.txtTaxCreditMaxPercent);
            this.pnlMaxTaxCredit.Controls.Add(this.txtTaxCreditMaxAmount);
            this.pnlMaxTaxCredit.Location = new System.Drawing.Point(19, 78);
            this.pnlMaxTaxCredit.Name = "pnlMaxTaxCredit";
            this.pnlMaxTaxCredit.Size = new System.Drawing.Size(403, 77);
            this.pnlMaxTaxCredit.TabIndex = 236;
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.ControlLight;
            this.panel1.Location = new System.Drawing.Point(3, 1);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(70, 1);
            this.panel1.TabIndex = 4;
            // 
            // chkTaxCreditApplyToRef
            // 
            this.chkTaxCreditApplyToRef.AutoSize = true;
            this.chkTaxCreditApplyToRef.Location = new System.Drawing.Point(6, 52);
            this.chkTaxCreditApplyToRef.Name = "chkTaxCreditApplyToRef";
            this.chkTaxCreditApplyToRef.Size = new System.Drawing.Size(158, 17);
            this.chkTaxCreditApplyToRef.TabIndex = 3;
            this.chkTaxCreditApplyToRef.Text = "Apply incentive to reference";
            this.chkTaxCreditApplyToRef.UseVisualStyleBackColor = true;
            this.chkTaxCreditApplyToRef.CheckedChanged += new System.EventHandler(this.ChkTaxCreditApplyToRef_CheckedChanged);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(203, 32);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(15, 13);
            this.label5.TabIndex = 2;
            this.label5.Text = "%";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(203, 10);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(13, 13);
            this.label6.TabIndex = 2;
            this.label6.Text = "$";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(3, 32);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(138, 13);
            this.label7.TabIndex = 1;
            this.label7.Text = "Max Percent of Capital Cost";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(3, 10);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(66, 13);
            this.label8.TabIndex = 1;
            this.label8.Text = "Max Amount";
            // 
            // txtTaxCreditMaxPercent
            // 
            this.txtTaxCreditMaxPercent.Location = new System.Drawing.Point(147, 29);
            this.txtTaxCreditMaxPercent.Name = "txtTaxCreditMaxPercent";
            this.txtTaxCreditMaxPercent.Size = new System.Drawing.Size(50, 20);
            this.txtTaxCreditMaxPercent.TabIndex = 1;
            this.txtTaxCreditMaxPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtTaxCreditMaxPercent.Leave += new System.EventHandler(this.TxtTaxCreditMaxPercent_Leave);
            // 
            // txtTaxCreditMaxAmount
            // 
            this.txtTaxCreditMaxAmount.Location = new System.Drawing.Point(147, 7);
            this.txtTaxCreditMaxAmount.Name = "txtTaxCreditMaxAmount";
            this.txtTaxCreditMaxAmount.Size = new System.Drawing.Size(50, 20);
            this.txtTaxCreditMaxAmount.TabIndex = 0;
            this.txtTaxCreditMaxAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtTaxCreditMaxAmount.Leave += new System.EventHandler(this.TxtTaxCreditMaxAmount_Leave);
            // 
            // gbTaxCredits
            // 
            this.gbTaxCredits.Controls.Add(this.flpTaxCredits);
            this.gbTaxCredits.Location = new System.Drawing.Point(19, 16);
            this.gbTaxCredits.Name = "gbTaxCredits";
            this.gbTaxCredits.Size = new System.Drawing.Size(188, 56);
            this.gbTaxCredits.TabIndex = 186;
            this.gbTaxCredits.TabStop = false;
            this.gbTaxCredits.Text = "Tiers";
            // 
            // flpTaxCredits
            // 
            this.flpTaxCredits.AutoSize = true;
            this.flpTaxCredits.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flpTaxCredits.Location = new System.Drawing.Point(6, 22);
            this.flpTaxCredits.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.flpTaxCredits.Name = "flpTaxCredits";
            this.flpTaxCredits.Size = new System.Drawing.Size(0, 0);
            this.flpTaxCredits.TabIndex = 0;
            this.flpTaxCredits.Resize += new System.EventHandler(this.FlpTaxCredits_Resize);
            // 
            // tpRebates
            // 
            this.tpRebates.Controls.Add(this.icmbRebateFuelAndEntity);
            this.tpRebates.Controls.Add(this.pnlMaxRebate);
            this.tpRebates.Controls.Add(this.gbRebates);
            this.tpRebates.Location = new System.Drawing.Point(4, 22);
            this.tpRebates.Name = "tpRebates";
            this.tpRebates.Padding = new System.Windows.Forms.Padding(3);
            this.tpRebates.Size = new System.Drawing.Size(428, 161);
            this.tpRebates.TabIndex = 1;
            this.tpRebates.Text = "Rebates";
            this.tpRebates.UseVisualStyleBackColor = true;
            // 
            // icmbRebateFuelAndEntity
            // 
            this.icmbRebateFuelAndEntity.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.icmbRebateFuelAndEntity.FormattingEnabled = true;
            this.icmbRebateFuelAndEntity.Location = new System.Drawing.Point(25, 11);
            this.icmbRebateFuelAndEntity.Name = "icmbRebateFuelAndEntity";
            this.icmbRebateFuelAndEntity.Size = new System.Drawing.Size(150, 21);
            this.icmbRebateFuelAndEntity.TabIndex = 208;
            this.icmbRebateFuelAndEntity.SelectedIndexChanged += new System.EventHandler(this.IcmbRebateFuelAndEntity_SelectedIndexChanged);
            // 
            // pnlMaxRebate
            // 
            this.pnlMaxRebate.Controls.Add(this.panel2);
            this.pnlMaxRebate.Controls.Add(this.chkRebateApplyToRef);
            this.pnlMaxRebate.Controls.Add(this.label4);
            this.pnlMaxRebate.Controls.Add(this.label2);
            this.pnlMaxRebate.Controls.Add(this.label3);
            this.pnlMaxRebate.Controls.Add(this.label1);
            this.pnlMaxRebate.Controls.Add(this.txtRebateMaxPercent);
            this.pnlMaxRebate.Controls.Add(this.txtRebateMaxAmount);
            this.pnlMaxRebate.Location = new System.Drawing.Point(19, 78);
            this.pnlMaxRebate.Name = "pnlMaxRebate";
            this.pnlMaxRebate.Size = new System.Drawing.Size(403, 77);
            this.pnlMaxRebate.TabIndex = 207;
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.SystemColors.ControlLight;
            this.panel2.Location = new System.Drawing.Point(3, 1);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(70, 1);
            this.panel2.TabIndex = 5;
            // 
            // chkRebateApplyToRef
            // 
            this.chkRebateApplyToRef.AutoSize = true;
            this.chkRebateApplyToRef.Location = new System.Drawing.Point(6, 52);
            this.chkRebateApplyToRef.Name = "chkRebateApplyToRef";
            this.chkRebateApplyToRef.Size = new System.Drawing.Size(158, 17);
            this.chkRebateApplyToRef.TabIndex = 4;
            this.chkRebateApplyToRef.Text = "Apply incentive to reference";
            this.chkRebateApplyToRef.UseVisualStyleBackColor = true;
            this.chkRebateApplyToRef.CheckedChanged += new System.EventHandler(this.ChkRebateApplyToRef_CheckedChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(203, 32);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(15, 13);
            this.label4.TabIndex = 2;
            this.label4.Text = "%";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(203, 10);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(13, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "$";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(3, 32);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(138, 13);
            this.label3.TabIndex = 1;
            this.label3.Text = "Max Percent of Capital Cost";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 10);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(66, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Max Amount";
            // 
            // txtRebateMaxPercent
            // 
            this.txtRebateMaxPercent.Location = new System.Drawing.Point(147, 29);
            this.txtRebateMaxPercent.Name = "txtRebateMaxPercent";
            this.txtRebateMaxPercent.Size = new System.Drawing.Size(50, 20);
            this.txtRebateMaxPercent.TabIndex = 3;
            this.txtRebateMaxPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtRebateMaxPercent.Leave += new System.EventHandler(this.TxtRebateMaxPercent_Leave);
            // 
            // txtRebateMaxAmount
            // 
            this.txtRebateMaxAmount.Location = new System.Drawing.Point(147, 7);
            this.txtRebateMaxAmount.Name = "txtRebateMaxAmount";
            this.txtRebateMaxAmount.Size = new System.Drawing.Size(50, 20);
            this.txtRebateMaxAmount.TabIndex = 2;
            this.txtRebateMaxAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.txtRebateMaxAmount.Leave += new System.EventHandler(this.TxtRebateMaxAmount_Leave);
            // 
            // gbRebates
            // 
            this.gbRebates.Controls.Add(this.flpRebates);
            this.gbRebates.Location = new System.Drawing.Point(19, 16);
            this.gbRebates.Name = "gbRebates";
            this.gbRebates.Size = new System.Drawing.Size(188, 56);
            this.gbRebates.TabIndex = 204;
            this.gbRebates.TabStop = false;
            this.gbRebates.Text = "Tiers";
            // 
            // flpRebates
            // 
            this.flpRebates.AutoSize = true;
            this.flpRebates.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.flpRebates.Location = new System.Drawing.Point(6, 22);
            this.flpRebates.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.flpRebates.Name = "flpRebates";
            this.flpRebates.Size = new System.Drawing.Size(0, 0);
            this.flpRebates.TabIndex = 1;
            this.flpRebates.Resize += new System.EventHandler(this.FlpRebates_Resize);
            // 
            // imageList1
            // 
            this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "check.gif");
            // 
            // lblInstructions
            // 
            this.lblInstructions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.lblInstructions.Location = new System.Drawing.Point(13, 9);
            this.lblInstructions.Name = "lblInstructions";
            this.lblInstructions.Size = new System.Drawing.Size(431, 35);
            this.lblInstructions.TabIndex = 39;
            this.lblInstructions.Text = "lblInstructions";
            // 
            // SiteControlIncentives
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(460, 281);
            this.Controls.Add(this.lblInstructions);
            this.Controls.Add(this.tbType);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SiteControlIncentives";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Efficiency Incentives";
            this.TableLayoutPanel1.ResumeLayout(false);
            this.tbType.ResumeLayout(false);
            this.tpTaxCredits.ResumeLayout(false);
            this.pnlMaxTaxCredit.ResumeLayout(false);
            this.pnlMaxTaxCredit.PerformLayout();
            this.gbTaxCredits.ResumeLayout(false);
            this.gbTaxCredits.PerformLayout();
            this.tpRebates.ResumeLayout(false);
            this.pnlMaxRebate.ResumeLayout(false);
            this.pnlMaxRebate.PerformLayout();
            this.gbRebates.ResumeLayout(false);
            this.gbRebates.PerformLayout();
            this.ResumeLayout(false);
        }

        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button Close_Button;
        private System.Windows.Forms.TabControl tbType;
        private System.Windows.Forms.TabPage tpTaxCredits;
        private System.Windows.Forms.TabPage tpRebates;
        private System.Windows.Forms.GroupBox gbTaxCredits;
        private System.Windows.Forms.GroupBox gbRebates;
        private System.Windows.Forms.FlowLayoutPanel flpTaxCredits;
        private System.Windows.Forms.FlowLayoutPanel flpRebates;
        private System.Windows.Forms.Panel pnlMaxRebate;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtRebateMaxPercent;
        private System.Windows.Forms.TextBox txtRebateMaxAmount;
        private System.Windows.Forms.Panel pnlMaxTaxCredit;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox txtTaxCreditMaxPercent;
        private System.Windows.Forms.TextBox txtTaxCreditMaxAmount;
        private ImageCombo icmbTaxCreditFuelAndEntity;
        private ImageCombo icmbRebateFuelAndEntity;
        private System.Windows.Forms.ImageList imageList1;
        internal System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.CheckBox chkTaxCreditApplyToRef;
        private System.Windows.Forms.CheckBox chkRebateApplyToRef;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label lblInstructions;
    }
}
