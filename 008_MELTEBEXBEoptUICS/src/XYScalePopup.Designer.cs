using System;
using System.Windows.Forms;
using System.Drawing;

namespace MELTEBEX.BEopt.UICS
{
    partial class XYScalePopup
    {

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox chkAutoscaleXaxis;
        private System.Windows.Forms.CheckBox chkAutoscaleYaxis;
        private System.Windows.Forms.Label lblXmin;
        private System.Windows.Forms.Label lblXmax;
        private System.Windows.Forms.TextBox txtXmin;
        private System.Windows.Forms.TextBox txtXmax;
        private System.Windows.Forms.TextBox txtYmin;
        private System.Windows.Forms.TextBox txtYmax;
        private System.Windows.Forms.Label lblYmin;
        private System.Windows.Forms.Label lblYmax;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button Cancel_Button;
        internal System.Windows.Forms.Button OK_Button;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(XYScalePopup));
            this.chkAutoscaleXaxis = new CheckBox();
            this.chkAutoscaleYaxis = new CheckBox();
            this.lblXmin = new Label();
            this.lblXmax = new Label();
            this.txtXmin = new TextBox();
            this.txtXmax = new TextBox();
            this.txtYmin = new TextBox();
            this.txtYmax = new TextBox();
            this.lblYmin = new Label();
            this.lblYmax = new Label();
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.Cancel_Button = new Button();
            this.OK_Button = new Button();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkAutoscaleXaxis
            // 
            this.chkAutoscaleXaxis.AutoSize = true;
            this.chkAutoscaleXaxis.Location = new Point(12, 12);
            this.chkAutoscaleXaxis.Name = "chkAutoscaleXaxis";
            this.chkAutoscaleXaxis.Size = new Size(104, 17);
            this.chkAutoscaleXaxis.TabIndex = 0;
            this.chkAutoscaleXaxis.Text = "Autoscale X-axis";
            this.chkAutoscaleXaxis.UseVisualStyleBackColor = true;
            this.chkAutoscaleXaxis.CheckedChanged += new System.EventHandler(this.ChkAutoscaleXaxis_CheckedChanged);
            // 
            // chkAutoscaleYaxis
            // 
            this.chkAutoscaleYaxis.AutoSize = true;
            this.chkAutoscaleYaxis.Location = new Point(12, 104);
            this.chkAutoscaleYaxis.Name = "chkAutoscaleYaxis";
            this.chkAutoscaleYaxis.Size = new Size(104, 17);
            this.chkAutoscaleYaxis.TabIndex = 3;
            this.chkAutoscaleYaxis.Text = "Autoscale Y-axis";
            this.chkAutoscaleYaxis.UseVisualStyleBackColor = true;
            this.chkAutoscaleYaxis.CheckedChanged += new System.EventHandler(this.ChkAutoscaleYaxis_CheckedChanged);
            // 
            // lblXmin
            // 
            this.lblXmin.AutoSize = true;
            this.lblXmin.Location = new Point(59, 38);
            this.lblXmin.Name = "lblXmin";
            this.lblXmin.Size = new Size(48, 13);
            this.lblXmin.TabIndex = 1;
            this.lblXmin.Text = "Minimum";
            // 
            // lblXmax
            // 
            this.lblXmax.AutoSize = true;
            this.lblXmax.Location = new Point(59, 64);
            this.lblXmax.Name = "lblXmax";
            this.lblXmax.Size = new Size(51, 13);
            this.lblXmax.TabIndex = 1;
            this.lblXmax.Text = "Maximum";
            // 
            // txtXmin
            // 
            this.txtXmin.Location = new Point(118, 35);
            this.txtXmin.Name = "txtXmin";
            this.txtXmin.Size = new Size(100, 20);
            this.txtXmin.TabIndex = 1;
            // 
            // txtXmax
            // 
            this.txtXmax.Location = new Point(118, 61);
            this.txtXmax.Name = "txtXmax";
            this.txtXmax.Size = new Size(100, 20);
            this.txtXmax.TabIndex = 2;
            // 
            // txtYmin
            // 
            this.txtYmin.Location = new Point(118, 127);
            this.txtYmin.Name = "txtYmin";
            this.txtYmin.Size = new Size(100, 20);
            this.txtYmin.TabIndex = 4;
            // 
            // txtYmax
            // 
            this.txtYmax.Location = new Point(118, 153);
            this.txtYmax.Name = "txtYmax";
            this.txtYmax.Size = new Size(100, 20);
            this.txtYmax.TabIndex = 5;
            // 
            // lblYmin
            // 
            this.lblYmin.AutoSize = true;
            this.lblYmin.Location = new Point(59, 130);
            this.lblYmin.Name = "lblYmin";
            this.lblYmin.Size = new Size(48, 13);
            this.lblYmin.TabIndex = 1;
            this.lblYmin.Text = "Minimum";
            // 
            // lblYmax
            // 
            this.lblYmax.AutoSize = true;
            this.lblYmax.Location = new Point(59, 156);
            this.lblYmax.Name = "lblYmax";
            this.lblYmax.Size = new Size(51, 13);
            this.lblYmax.TabIndex = 1;
            this.lblYmax.Text = "Maximum";
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Controls.Add(this.Cancel_Button, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.OK_Button, 0, 0);
            this.TableLayoutPanel1.Location = new Point(128, 193);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50.0f));
            this.TableLayoutPanel1.Size = new Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 3;
            // 
            // Cancel_Button
            // 
            this.Cancel_Button.Anchor = AnchorStyles.None;
            this.Cancel_Button.DialogResult = DialogResult.Cancel;
            this.Cancel_Button.Location = new Point(76, 3);
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new Size(67, 23);
            this.Cancel_Button.TabIndex = 7;
            this.Cancel_Button.Text = "Cancel";
            // 
            // OK_Button
            // 
            this.OK_Button.Anchor = AnchorStyles.None;
            this.OK_Button.DialogResult = DialogResult.OK;
            this.OK_Button.Location = new Point(3, 3);
            this.OK_Button.Name = "OK_Button";
            this.OK_Button.Size = new Size(67, 23);
            this.OK_Button.TabIndex = 6;
            this.OK_Button.Text = "OK";
            this.OK_Button.Click += new System.EventHandler(this.OK_Button_Click);
            // 
            // XYScalePopup
            // 
            this.AcceptButton = this.OK_Button;
            this.AutoScaleMode = AutoScaleMode.None;
            this.CancelButton = this.Cancel_Button;
            this.ClientSize = new Size(286, 234);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.txtXmax);
            this.Controls.Add(this.txtYmax);
            this.Controls.Add(this.txtYmin);
            this.Controls.Add(this.txtXmin);
            this.Controls.Add(this.lblYmax);
            this.Controls.Add(this.lblXmax);
            this.Controls.Add(this.lblYmin);
            this.Controls.Add(this.lblXmin);
            this.Controls.Add(this.chkAutoscaleYaxis);
            this.Controls.Add(this.chkAutoscaleXaxis);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(251, 260);
            this.Name = "XYScalePopup";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Scale Graph";
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
