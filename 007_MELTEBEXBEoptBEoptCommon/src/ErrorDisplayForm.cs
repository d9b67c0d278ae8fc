using System;
using System.Drawing;
using System.Windows.Forms;
using NLog;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Shows an unexpected error with its details. Every error is logged; the window opens only
    /// while the program's message loop runs, so a console run or a test is never blocked.
    /// </summary>
    public class ErrorDisplayForm : Form
    {
        private static readonly Logger _logger = LogManager.GetCurrentClassLogger();
        private readonly TextBox txtDetails;
        private readonly Button btnOK;

        public ErrorDisplayForm(Exception ex)
        {
            this.Text = "BEopt Error";
            this.ClientSize = new Size(560, 320);
            this.StartPosition = FormStartPosition.CenterParent;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            txtDetails = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Text = ex.ToString().Replace("\n", Environment.NewLine) };
            btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            this.Controls.Add(txtDetails);
            this.Controls.Add(btnOK);
            this.AcceptButton = btnOK;
        }

        /// <summary>
        /// Set by the program on the thread that runs its message loop, which Mono's
        /// Application.MessageLoop never reports.
        /// </summary>
        [ThreadStatic] public static bool MessageLoopRuns;

        public static void ShowError(Exception ex)
        {
            _logger.Error(ex, ex.Message);
            if (Application.MessageLoop || MessageLoopRuns)
            {
                using (var form = new ErrorDisplayForm(ex)) form.ShowDialog();
            }
            else
            {
                Console.Error.WriteLine(ex.ToString());
            }
        }
    }
}
