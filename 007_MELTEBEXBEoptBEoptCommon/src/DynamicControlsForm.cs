/*
 * Modal dialog that shows caller-supplied controls one per row in a flow panel under an
 * instruction label. It grows the form by however much the panel grew, up to maxPanelHeight, past
 * which the panel scrolls. Radio buttons are kept to one selection, an optional Select All box
 * sets every enabled check box, and OK can require at least one checked box before it closes with
 * DialogResult.OK. Errors in the handlers are shown through ErrorDisplayForm instead of being
 * thrown.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Linq;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class DynamicControlsForm : Form
    {
        /// <summary>
        /// Gap in pixels between the bottom of the label and the top of the panel.
        /// </summary>
        private const int padding = 8;

        public IList<Control> FormControls { get; }
        private readonly bool _requireOneItemChecked;

        private IContainer components = null;
        private Button btnOK;
        private Button btnCancel;
        private FlowLayoutPanel flowLayoutPanel1;
        private Label label1;
        private CheckBox chkSelectAll;

        /// <summary>
        /// The font is set before InitializeComponent so the designer controls take it up; a
        /// failure during setup is shown rather than thrown, so the form can open only partly set
        /// up.
        /// </summary>
        public DynamicControlsForm(string Title, string Instructions, IList<Control> controls, Font parentFont, bool ShowSelectAllCheckbox = true, string OKbuttonText = "OK", int maxPanelHeight = 400, bool requireOneItemChecked = false)
        {
            this.Font = parentFont;
            this.InitializeComponent();

            try
            {
                this.FormControls = controls;
                _requireOneItemChecked = requireOneItemChecked;

                this.Text = Title;
                label1.Text = Instructions;
                // The width limit is the form width minus the label's left margin on both sides,
                // and a height of 0 means no limit, so the auto-sized label wraps.
                label1.MaximumSize = new Size(this.Width - label1.Left * 2, 0);
                label1.Refresh();
                this.btnOK.Text = OKbuttonText;

                int previousFlowLayoutHeight = this.flowLayoutPanel1.Height;
                int previousFlowLayoutWidth = this.flowLayoutPanel1.Width;
                this.flowLayoutPanel1.AutoSize = true;

                bool allChecked = true;

                this.flowLayoutPanel1.SuspendLayout();
                foreach (Control ctrl in controls)
                {
                    this.flowLayoutPanel1.Controls.Add(ctrl);
                    this.flowLayoutPanel1.SetFlowBreak(ctrl, true);
                    // GetType() equality matches only exact RadioButton and CheckBox types, not
                    // subclasses; allChecked stays true when the list holds no check boxes.
                    if (ctrl.GetType() == typeof(RadioButton))
                    {
                        ((RadioButton)ctrl).CheckedChanged += RadioButton_CheckedChanged;
                    }
                    else if ((ctrl.GetType() == typeof(CheckBox)) && (!((CheckBox)ctrl).Checked))
                    {
                        allChecked = false;
                    }
                }
                this.flowLayoutPanel1.ResumeLayout();
                this.flowLayoutPanel1.Top = this.label1.Top + this.label1.Height + padding;
                // Example: a panel that starts at the designer's 29 pixels and autosizes to 600 is
                // fixed at 400 and widened by the scroll bar, so the form grows by 371 pixels.
                if (this.flowLayoutPanel1.Height > maxPanelHeight)
                {
                    this.flowLayoutPanel1.AutoSize = false;
                    this.flowLayoutPanel1.Height = maxPanelHeight;
                    this.flowLayoutPanel1.Width += SystemInformation.VerticalScrollBarWidth;
                }
                this.Height = this.Height + (this.flowLayoutPanel1.Height - previousFlowLayoutHeight);
                this.Width = this.Width + (this.flowLayoutPanel1.Width - previousFlowLayoutWidth);
                this.chkSelectAll.Visible = ShowSelectAllCheckbox;
                if (ShowSelectAllCheckbox)
                {
                    // Setting true raises ChkSelectAll_CheckedChanged, which only rechecks boxes
                    // that are already checked; setting false on the unchecked box raises no
                    // event.
                    this.chkSelectAll.Checked = allChecked;
                    this.chkSelectAll.Top = this.chkSelectAll.Top + (this.flowLayoutPanel1.Height - previousFlowLayoutHeight);
                }
            }
            catch (Exception e) { ErrorDisplayForm.ShowError(e); }
        }
        private void RadioButton_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));

                RadioButton rb = (RadioButton)sender;
                // Unchecking the others raises this handler again with Checked false, which
                // changes nothing, so at most one stays selected.
                if (rb.Checked)
                {
                    foreach (RadioButton rbOther in FormControls.Cast<RadioButton>())
                    {
                        if (rbOther != rb) { rbOther.Checked = false; }
                    }
                }
            }
            catch (Exception e1) { ErrorDisplayForm.ShowError(e1); }
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));

                bool isChecked = false;
                foreach (Control ctrl in FormControls)
                {
                    if (ctrl.GetType() == typeof(CheckBox))
                    {
                        if (((CheckBox)ctrl).Checked)
                        {
                            isChecked = true;
                        }
                    }
                }
                // Only exact CheckBox controls count, so a dialog of radio buttons fails this test
                // whenever requireOneItemChecked is set.
                if (_requireOneItemChecked && !isChecked)
                {
                    MessageBox.Show(this, "You must check at least one item.");
                    return;
                }
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            catch (Exception ex) { ErrorDisplayForm.ShowError(ex); }
        }

        private void ChkSelectAll_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));

                foreach (Control ctrl in FormControls)
                {
                    // Disabled check boxes keep their state.
                    if ((ctrl.GetType() == typeof(CheckBox)) && (ctrl.Enabled))
                    {
                        ((CheckBox)ctrl).Checked = ((CheckBox)sender).Checked;
                    }
                }
            }
            catch (Exception e1) { ErrorDisplayForm.ShowError(e1); }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: Enter clicks OK through AcceptButton, and Cancel or Escape closes the
        /// form with DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(DynamicControlsForm));
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.flowLayoutPanel1 = new FlowLayoutPanel();
            this.label1 = new Label();
            this.chkSelectAll = new CheckBox();
            this.SuspendLayout();
            //
            // btnOK
            //
            this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnOK.Location = new Point(185, 90);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(71, 25);
            this.btnOK.TabIndex = 3;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new EventHandler(this.BtnOK_Click);
            //
            // btnCancel
            //
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(262, 90);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(68, 25);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel1
            //
            this.flowLayoutPanel1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.flowLayoutPanel1.AutoScroll = true;
            this.flowLayoutPanel1.Location = new Point(39, 40);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new Size(258, 29);
            this.flowLayoutPanel1.TabIndex = 6;
            //
            // label1
            //
            this.label1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.label1.AutoSize = true;
            this.label1.Location = new Point(12, 9);
            this.label1.Name = "label1";
            this.label1.Size = new Size(35, 13);
            this.label1.TabIndex = 7;
            this.label1.Text = "label1";
            //
            // chkSelectAll
            //
            this.chkSelectAll.AutoSize = true;
            this.chkSelectAll.Location = new Point(12, 95);
            this.chkSelectAll.Name = "chkSelectAll";
            this.chkSelectAll.Size = new Size(70, 17);
            this.chkSelectAll.TabIndex = 8;
            this.chkSelectAll.Text = "Select All";
            this.chkSelectAll.UseVisualStyleBackColor = true;
            this.chkSelectAll.CheckedChanged += new EventHandler(this.ChkSelectAll_CheckedChanged);
            //
            // DynamicControlsForm
            //
            this.AcceptButton = this.btnOK;
            this.AutoScaleMode = AutoScaleMode.None;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(342, 127);
            this.Controls.Add(this.chkSelectAll);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DynamicControlsForm";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Form1";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
