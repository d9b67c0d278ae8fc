/*
 * Shows a modal-style dialog that lists strings as check boxes, pre-checks some of them, and gives
 * the caller back the checked ones. The constructor fills the list and sets whether Cancel and
 * Help are offered. The OK and Cancel handlers set DialogResult and close the form. The caller
 * then reads SelectedItems. Every event handler logs the sender and routes any exception to
 * ErrorDisplayForm.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class ListSelectionForm : Form
    {
        /// <summary>
        /// Stays 0 unless a help topic is passed to the constructor.
        /// </summary>
        private readonly int _helpTopicID;
        private IContainer components;
        private Button btnCancel;
        private Button btnOK;
        private Label lblValue;
        private CheckedListBox clbItems;
        private Button btnHelp;

        /// <summary>
        /// Any exception here, such as a null list, is shown to the user rather than thrown, so the
        /// form can still open partly filled.
        /// </summary>
        public ListSelectionForm(string lblTxt, string title, IList<string> itemList, IList<string> itemsToSelect, bool allowCancel = true, int? helpTopicID = null)
        {
            InitializeComponent();
            try
            {
                lblValue.Text = lblTxt;
                Text = title;
                for (var i = 0; i < itemList.Count; i++)
                    clbItems.Items.Add(itemList[i], itemsToSelect.Contains(itemList[i]));
                if (!allowCancel)
                {
                    btnCancel.Visible = false;
                    // The OK button takes the hidden Cancel button's place at the right edge.
                    btnOK.Left = btnCancel.Left;
                    ControlBox = false;
                }
                if (helpTopicID != null)
                {
                    btnHelp.Visible = true;
                    _helpTopicID = (int)helpTopicID;
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        public IList<string> SelectedItems
        {
            get
            {
                // A new list is built on each read, in the order of the checked rows.
                IList<string> list = new List<string>();
                foreach (var item in clbItems.CheckedItems)
                    list.Add(item.ToString());
                return list;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                // With nothing checked, the result is Cancel even when Cancel was hidden, so
                // callers cannot receive OK with an empty selection.
                if (clbItems.CheckedItems.Count == 0) DialogResult = DialogResult.Cancel;
                else DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                DialogResult = DialogResult.Cancel;
                Close();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void ListSelectionForm_Activated(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                // Runs on every activation, so focus returns to the list after the window is
                // switched away and back.
                clbItems.Focus();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            try
            {
            	UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
            	// The help file name comes from settings and is resolved against the startup
            	// folder.
            	string helpLoc = Path.Combine(ApplicationInfo.StartupPath, Settings.Default.HelpFile);
                Help.ShowHelp(this, helpLoc, HelpNavigator.TopicId, _helpTopicID.ToString());
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Because AcceptButton is OK, Enter runs btnOK_Click and its empty-selection check.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(ListSelectionForm));
            btnCancel = new Button();
            btnOK = new Button();
            lblValue = new Label();
            clbItems = new CheckedListBox();
            btnHelp = new Button();
            SuspendLayout();
            // btnCancel
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(312, 215);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(68, 25);
            btnCancel.TabIndex = 2;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // btnOK
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.Location = new Point(235, 215);
            btnOK.Name = "btnOK";
            btnOK.Size = new Size(71, 25);
            btnOK.TabIndex = 1;
            btnOK.Text = "OK";
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += btnOK_Click;
            // lblValue
            lblValue.AutoSize = true;
            lblValue.Location = new Point(12, 9);
            lblValue.Name = "lblValue";
            lblValue.Size = new Size(78, 13);
            lblValue.TabIndex = 3;
            lblValue.Text = "Select an Item:";
            // clbItems
            clbItems.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            clbItems.CheckOnClick = true;
            clbItems.FormattingEnabled = true;
            clbItems.Location = new Point(12, 25);
            clbItems.Name = "clbItems";
            clbItems.Size = new Size(368, 184);
            clbItems.TabIndex = 4;
            // btnHelp
            btnHelp.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnHelp.Location = new Point(12, 215);
            btnHelp.Name = "btnHelp";
            btnHelp.Size = new Size(71, 25);
            btnHelp.TabIndex = 1;
            btnHelp.Text = "Help";
            btnHelp.UseVisualStyleBackColor = true;
            btnHelp.Visible = false;
            btnHelp.Click += btnHelp_Click;
            // ListSelectionForm
            AcceptButton = btnOK;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btnCancel;
            ClientSize = new Size(392, 252);
            Controls.Add(clbItems);
            Controls.Add(lblValue);
            Controls.Add(btnHelp);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            Icon = (Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MaximumSize = new Size(800, 800);
            MinimizeBox = false;
            MinimumSize = new Size(200, 200);
            Name = "ListSelectionForm";
            StartPosition = FormStartPosition.CenterParent;
            Text = "ListSelectionForm";
            Activated += ListSelectionForm_Activated;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
