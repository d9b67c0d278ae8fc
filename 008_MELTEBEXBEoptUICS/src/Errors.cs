/*
 * Error log window that collects timestamped messages in a read-only multi-line text box.
 * AddErrorMsg splits text into lines, stamps each one, appends it, drops the oldest lines once the
 * box's length limit would be exceeded, and scrolls to the newest entry. Closing is always
 * cancelled and the window is hidden instead. The Close button keeps the text, while the title-bar
 * close clears it. This lets one instance be reused, and HasErrors reports whether anything is
 * logged.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using NLog;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    public class Errors : Form
    {

        /// <summary>
        /// The caller's font is applied before the controls are created so they match it.
        /// </summary>
        public Errors(System.Drawing.Font parentFont)
        {
            this.Font = parentFont;
            InitializeComponent();
        }

        public void AddErrorMsg(string filename, string txt)
        {
            try
            {
                // Multi-line text is split and each line goes back through this method, so every
                // line gets its own timestamp and file prefix; a null txt throws here and is shown
                // through ErrorDisplayForm.
                if (txt.Contains(Environment.NewLine))
                {
                    string[] lns = txt.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
                    for (int i = 0; i < lns.Length; i++)
                    {
                        AddErrorMsg(filename, lns[i]);
                    }
                    return;
                }

                // Entry format: the general short date and time, then "filename:  " when a file
                // name is given, then the text.
                string dts = DateTime.Now.ToString("g");
                string prefix = string.Empty;
                if (!string.IsNullOrEmpty(filename))
                {
                    prefix = filename + ":  ";
                }
                string s = dts + ":  " + prefix + txt;
                // A line break goes before the entry only when the box already has text, so the
                // log has no leading blank line.
                if (txt_Errors.Text.Length > 0)
                {
                    s = Environment.NewLine + s;
                }
                // Drops whole lines from the top, oldest first, until the new entry fits within
                // MaxLength, which is 32767 unless set otherwise. For example, with 32760
                // characters held and a 30-character entry, lines are removed until at most 32737
                // characters remain.
                while (s.Length + txt_Errors.Text.Length > txt_Errors.MaxLength)
                {
                    int index = txt_Errors.Text.IndexOf(Environment.NewLine);
                    txt_Errors.Text = txt_Errors.Text.Substring(index + Environment.NewLine.Length);
                }
                txt_Errors.Text += s;
                // The caret moves to the start of the last line and ScrollToCaret brings the
                // newest entry into view; Refresh repaints immediately, even while the caller
                // keeps the UI thread busy.
                txt_Errors.SelectionLength = 0;
                txt_Errors.SelectionStart = txt_Errors.Text.LastIndexOf(Environment.NewLine) + Environment.NewLine.Length;
                txt_Errors.ScrollToCaret();

                txt_Errors.Refresh();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Hides rather than closes, so the log text and this instance survive.
        /// </summary>
        private void Btn_Close_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                this.Hide();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// True when the box holds any text; the box is empty again after Clear or a title-bar
        /// close.
        /// </summary>
        public bool HasErrors()
        {
            try
            {
                if (txt_Errors.Text.Length > 0)
                {
                    return true;
                }
            }
            catch (System.Exception excep)
            {
                ErrorDisplayForm.ShowError(excep);
            }
            return false;
        }

        /// <summary>
        /// Closing from the title bar clears the log, hides the window and cancels the close, so
        /// the form instance stays usable.
        /// </summary>
        private void Errors_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                txt_Errors.Clear();
                this.Hide();
                e.Cancel = true;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Focus goes to Close on activation, so keyboard input acts on that button rather than on
        /// the read-only log.
        /// </summary>
        private void Errors_Activated(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                btn_Close.Focus();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void Btn_Clear_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                txt_Errors.Clear();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }




        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Errors));
            this.txt_Errors = new System.Windows.Forms.TextBox();
            this.btn_Close = new System.Windows.Forms.Button();
            this.btn_Clear = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // txt_Errors
            // 
            this.txt_Errors.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txt_Errors.BackColor = System.Drawing.Color.White;
            this.txt_Errors.Location = new System.Drawing.Point(12, 12);
            this.txt_Errors.Multiline = true;
            this.txt_Errors.Name = "txt_Errors";
            this.txt_Errors.ReadOnly = true;
            this.txt_Errors.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txt_Errors.Size = new System.Drawing.Size(529, 199);
            this.txt_Errors.TabIndex = 0;
            this.txt_Errors.WordWrap = false;
            // 
            // btn_Close
            // 
            this.btn_Close.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_Close.Location = new System.Drawing.Point(466, 217);
            this.btn_Close.Name = "btn_Close";
            this.btn_Close.Size = new System.Drawing.Size(75, 23);
            this.btn_Close.TabIndex = 1;
            this.btn_Close.Text = "Close";
            this.btn_Close.UseVisualStyleBackColor = true;
            this.btn_Close.Click += new System.EventHandler(this.Btn_Close_Click);
            // 
            // btn_Clear
            // 
            this.btn_Clear.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btn_Clear.Location = new System.Drawing.Point(12, 217);
            this.btn_Clear.Name = "btn_Clear";
            this.btn_Clear.Size = new System.Drawing.Size(75, 23);
            this.btn_Clear.TabIndex = 2;
            this.btn_Clear.Text = "Clear";
            this.btn_Clear.UseVisualStyleBackColor = true;
            this.btn_Clear.Click += new System.EventHandler(this.Btn_Clear_Click);
            // 
            // Errors
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(553, 252);
            this.Controls.Add(this.btn_Clear);
            this.Controls.Add(this.btn_Close);
            this.Controls.Add(this.txt_Errors);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "Errors";
            this.Text = "BEopt Error Log";
            this.Activated += new System.EventHandler(this.Errors_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Errors_FormClosing);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Holds the log; its MaxLength bounds how much AddErrorMsg keeps.
        /// </summary>
        private System.Windows.Forms.TextBox txt_Errors;
        private System.Windows.Forms.Button btn_Close;
        private System.Windows.Forms.Button btn_Clear;

    }
}
