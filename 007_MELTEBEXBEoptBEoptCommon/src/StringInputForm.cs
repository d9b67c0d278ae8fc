/*
 * Dialog that asks for one line of text. The caller passes a label, a title and starting text,
 * shows the form, then reads DialogResult and NewValue. OK copies the text box into NewValue and
 * Cancel sets it to an empty string. Enter and Esc press the same buttons through AcceptButton and
 * CancelButton. Errors in handlers are shown through ErrorDisplayForm rather than thrown.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class StringInputForm : Form
    {
        private String _newValue;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TextBox txtValue;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Label lblValue;

        public StringInputForm(string lblTxt, string title, string defaultText, System.Drawing.Font parentFont)
        {
            // The font is set before the controls are built so that they take on the caller's
            // font. AutoScaleMode None keeps the fixed layout from rescaling.
            this.Font = parentFont;
            InitializeComponent();
            try
            {
                lblValue.Text = lblTxt;
                this.Text = title;
                txtValue.Text = defaultText;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        public string NewValue
        {
            get
            {
                return _newValue;
            }
            set
            {
                try
                {
                    _newValue = value;
                    // The text box is filled only when it is empty, so a non-empty defaultText
                    // from the constructor wins. NewValue itself still holds the assigned value
                    // until OK or Cancel overwrites it.
                    if (String.IsNullOrEmpty(txtValue.Text))
                    {
                        txtValue.Text = _newValue;
                    }
                }
                catch (Exception ex)
                {
                    ErrorDisplayForm.ShowError(ex);
                }
            }
        }

        #region "EVENTS"

        private void BtnOK_Click(Object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                this._newValue = txtValue.Text;
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void BtnCancel_Click(Object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                this._newValue = string.Empty;
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// This runs on every activation and puts the caret back in the text box.
        /// </summary>
        private void StringInputForm_Activated(Object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                txtValue.Focus();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// MinimumSize and MaximumSize share a height of 142, so the dialog can be resized only in
        /// width, from 200 to 1000. The text box stretches with it through its anchors.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StringInputForm));
            this.txtValue = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.lblValue = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtValue
            // 
            this.txtValue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtValue.Location = new System.Drawing.Point(15, 40);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(345, 20);
            this.txtValue.TabIndex = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(292, 71);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(68, 25);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(215, 71);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(71, 25);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // lblValue
            // 
            this.lblValue.AutoSize = true;
            this.lblValue.Location = new System.Drawing.Point(12, 9);
            this.lblValue.Name = "lblValue";
            this.lblValue.Size = new System.Drawing.Size(65, 13);
            this.lblValue.TabIndex = 3;
            this.lblValue.Text = "Enter Value:";
            // 
            // StringInputForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(372, 108);
            this.Controls.Add(this.lblValue);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.txtValue);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1000, 142);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(200, 142);
            this.Name = "StringInputForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "StringInputForm";
            this.Activated += new System.EventHandler(this.StringInputForm_Activated);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
