/*
 * Shows a two-dimensional string array in a DataGridView dialog with a Close button. The
 * constructor sets the title and binds a DataTable built by convertStringArrayToDataTable. Errors
 * in either step are reported through ErrorDisplayForm rather than thrown to the caller.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.UICS
{
    //http://www.codeguru.com/csharp/.net/net_asp/associations/displaying-string-arrays-in-datagridview-in-c.htm
    public class GridDialog : Form
    {
        private System.ComponentModel.IContainer components = null;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button Close_Button;
        private DataGridView dataGridView;

        /// <summary>
        /// dataToDisplay is indexed [column, row], and its row 0 supplies the column names.
        /// </summary>
        public GridDialog(string Title, string[,] dataToDisplay)
        {
            InitializeComponent();
            try
            {
                //'Text/Title
                //'Array Dims:  rows/cols
                this.Text = Title;
                dataGridView.DataSource = convertStringArrayToDataTable(dataToDisplay);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Logs the click and closes; the button's DialogResult of Cancel also ends a modal
        /// ShowDialog.
        /// </summary>
        private void Close_Button_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                Close();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        //http://www.codeguru.com/csharp/.net/net_asp/associations/displaying-string-arrays-in-datagridview-in-c.htm
        private DataTable convertStringArrayToDataTable(string[,] inData)
        {
            DataTable dt = new DataTable();
            try
            {
                //Add named columns to data table
                for (int c = 0; c <= inData.GetUpperBound(0); c++)
                {
                    dt.Columns.Add(inData[c, 0]);
                }

                //Copy string array to data table
                for (int r = 0; r <= inData.GetUpperBound(1); r++)
                {
                    DataRow dr = dt.NewRow();
                    for (int c = 0; c <= inData.GetUpperBound(0); c++)
                    {
                        // Cells are set by position, so column names play no part in the copy.
                        dr[c] = inData[c, r];
                    }
                    dt.Rows.Add(dr);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
            return dt;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Column and row headers are hidden, so the grid shows only the array, with its row 0 on
        /// top.
        /// </summary>
        private void InitializeComponent()
        {
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.Close_Button = new Button();
            this.dataGridView = new DataGridView();
            this.TableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.dataGridView).BeginInit();
            this.SuspendLayout();
            //
            // TableLayoutPanel1
            //
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 1;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.Close_Button, 0, 0);
            this.TableLayoutPanel1.Location = new Point(590, 352);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new Size(73, 29);
            this.TableLayoutPanel1.TabIndex = 1;
            //
            // Close_Button
            //
            this.Close_Button.Anchor = AnchorStyles.None;
            this.Close_Button.DialogResult = DialogResult.Cancel;
            this.Close_Button.Location = new Point(3, 3);
            this.Close_Button.Name = "Close_Button";
            this.Close_Button.Size = new Size(67, 23);
            this.Close_Button.TabIndex = 1;
            this.Close_Button.Text = "Close";
            this.Close_Button.Click += new EventHandler(this.Close_Button_Click);
            //
            // dataGridView
            //
            this.dataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView.ColumnHeadersVisible = false;
            this.dataGridView.Location = new Point(12, 12);
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.Size = new Size(648, 324);
            this.dataGridView.TabIndex = 2;
            //
            // GridDialog
            //
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(675, 393);
            this.Controls.Add(this.dataGridView);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Name = "GridDialog";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Form1";
            this.TopMost = true;
            this.TableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.dataGridView).EndInit();
            this.ResumeLayout(false);
        }
    }
}
