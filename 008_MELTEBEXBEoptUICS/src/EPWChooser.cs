/*
 * A dialog that reads a CSV catalog of weather files and shows them as a three-level checkbox tree
 * of region, country and location. Catalog entries whose file already exists in the EPW directory
 * are left out. TvEPW_AfterCheck keeps parent and child check states consistent, detaching itself
 * while it changes other nodes. Selecting a node clears every check and then checks only that
 * node. DownloadBtn_Click collects the URLs in the Tag of checked location nodes, downloads them
 * one by one into the EPW directory, records the file names in LastDownloadedFiles, closes the
 * form and reports a summary.
 */
namespace MELTEBEX.BEopt.UICS
{
    using MELTEBEX.BEopt.BEoptCommon;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Security;
    using System.Windows.Forms;

    public class EPWChooser : Form
    {
        /// <summary>
        /// Public and static, so it outlives the dialog instance. It holds bare file names, not
        /// paths, of the files that downloaded successfully, and each new dialog resets it to empty
        /// in its constructor.
        /// </summary>
        public static IList<string> LastDownloadedFiles;
        private IContainer components;
        internal TableLayoutPanel TableLayoutPanel1;
        internal Button downloadBtn;
        internal Button Cancel_Button;
        private ProgressBar pbar;
        /// <summary>
        /// Only third-level (location) nodes carry a URL string in Tag; region and country nodes
        /// only group them.
        /// </summary>
        private CheckboxTreeView tvEPW;

        public EPWChooser(Font parentFont)
        {
            // The font is assigned before the controls are created and laid out.
            this.Font = parentFont;
            InitializeComponent();
            try
            {
                // Resetting here means the list reflects only downloads made through this
                // instance.
                LastDownloadedFiles = new List<string>();
                // The bar stays hidden for a single download and is shown only when more than one
                // file is requested.
                this.pbar.Visible = false;
                PopulateTree();
            }
            catch (Exception exception)
            {
                ErrorDisplayForm.ShowError(exception);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Recurses depth-first, so a node's descendants are set before the node itself. It writes
        /// Checked only on nodes whose state differs from isChecked.
        /// </summary>
        private void CheckChildren(TreeNode rootNode, bool isChecked)
        {
            foreach (TreeNode node in rootNode.Nodes)
            {
                this.CheckChildren(node, isChecked);
                if (node.Checked != isChecked)
                {
                    node.Checked = isChecked;
                }
            }
        }

        /// <summary>
        /// Checks n's parent only when every sibling, n included, is checked, returning at the
        /// first unchecked one. A null n or a root-level n changes nothing. Example: a country with
        /// three locations, two already checked; checking the third makes the country checked.
        /// </summary>
        private void CheckParentNodeIfAllChildrenChecked(TreeNode n)
        {
            try
            {
                if ((n != null) && (n.Parent != null))
                {
                    foreach (TreeNode node in n.Parent.Nodes)
                    {
                        if (!node.Checked)
                        {
                            return;
                        }
                    }
                    n.Parent.Checked = true;
                }
            }
            catch (Exception exception)
            {
                ErrorDisplayForm.ShowError(exception);
            }
        }

        private void DownloadBtn_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                IList<string> urls = new List<string>();
                // The walk goes exactly three levels deep, so only checked location nodes
                // contribute. A checked region or country with no checked leaves adds nothing.
                foreach (TreeNode node in this.tvEPW.Nodes)
                {
                    foreach (TreeNode node2 in node.Nodes)
                    {
                        foreach (TreeNode node3 in node2.Nodes)
                        {
                            if (node3.Checked)
                            {
                                urls.Add((string) node3.Tag);
                            }
                        }
                    }
                }
                // With nothing checked, a warning is shown and the form stays open for another
                // try.
                if (urls.Count() == 0)
                {
                    MessageBox.Show(this, "No weather files have been checked for download.", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                else
                {
                    // Confirmation is asked only for two or more files; answering No returns
                    // before anything is downloaded.
                    if (urls.Count > 1)
                    {
                        if (MessageBox.Show("Are you sure you wish to download " + urls.Count.ToString() + " weather files?", "EPWs", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) == DialogResult.No)
                        {
                            return;
                        }
                    }
                    Cursor.Current = Cursors.WaitCursor;
                    // One client is reused for every file. Downloads run synchronously on the UI
                    // thread, which is why the progress bar is refreshed by hand after each file.
                    WebClient client = new WebClient();
                    int downloadedCount = 0;
                    int failedCount = 0;
                    string firstError = string.Empty;
                    this.pbar.Minimum = 0;
                    this.pbar.Maximum = urls.Count;
                    this.pbar.Value = 0;
                    if (urls.Count > 1)
                    {
                        this.pbar.Show();
                    }
                    // Declared outside the loop so the catch blocks can quote the destination path
                    // in their messages.
                    string dstFile = string.Empty;
                    foreach (string url in urls)
                    {
                        try
                        {
                            // The local name is the last segment of the URL, so the file lands in
                            // the EPW directory under that same name.
                            string fileName = Path.GetFileName(url);
                            dstFile = Path.Combine(BEoptCommon.Properties.Settings.Default.EPWdir, fileName);
                            // A well-formed absolute URI is fetched as given; anything else is
                            // treated as a path relative to the application's startup directory.
                            client.DownloadFile(Uri.IsWellFormedUriString(url, UriKind.Absolute) ? url : Path.Combine(ApplicationInfo.StartupPath, url), dstFile);
                            downloadedCount++;
                            // Reached only after DownloadFile returns, so failed files are never
                            // listed.
                            LastDownloadedFiles.Add(fileName);
                        }
                        catch (HttpListenerException exception)
                        {
                            // Only the first error's text is kept for the summary, but every
                            // failure is counted in failedCount.
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Http error (is your internet connection working?):" + Environment.NewLine + Environment.NewLine + exception.Message;
                            }
                            failedCount++;
                        }
                        catch (WebException exception2)
                        {
                            // Each catch only keeps the first error's text and counts the failure.
                            // The loop then moves on, so one bad file does not stop the rest.
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Web Error (is your internet connection working?):" + Environment.NewLine + Environment.NewLine + exception2.Message;
                            }
                            failedCount++;
                        }
                        catch (ArgumentNullException exception3)
                        {
                            // ArgumentNullException derives from ArgumentException, so its catch
                            // must come first. C# rejects a derived-type catch placed after its
                            // base type.
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Missing url (" + url + ") or file path (" + dstFile + "):" + Environment.NewLine + Environment.NewLine + exception3.Message;
                            }
                            failedCount++;
                        }
                        catch (ArgumentException exception4)
                        {
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Invalid url (" + url + ") or file path (" + dstFile + "):" + Environment.NewLine + Environment.NewLine + exception4.Message;
                            }
                            failedCount++;
                        }
                        catch (DirectoryNotFoundException exception5)
                        {
                            // DirectoryNotFoundException and PathTooLongException both derive from
                            // IOException, so they are caught before the general IOException
                            // block.
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Invalid url (" + url + ") or file path (" + dstFile + "):" + Environment.NewLine + Environment.NewLine + exception5.Message;
                            }
                            failedCount++;
                        }
                        catch (PathTooLongException exception6)
                        {
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Specified url (" + url + ") or file path (" + dstFile + ") is too long:" + Environment.NewLine + Environment.NewLine + exception6.Message;
                            }
                            failedCount++;
                        }
                        catch (IOException exception7)
                        {
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "A file with the same name and location (" + dstFile + ") exists or a directory in the file path is read-only or the file is being used by another process:" + Environment.NewLine + Environment.NewLine + exception7.Message;
                            }
                            failedCount++;
                        }
                        catch (NotSupportedException exception8)
                        {
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "Invalid url (" + url + ") or file path (" + dstFile + ") format:" + Environment.NewLine + Environment.NewLine + exception8.Message;
                            }
                            failedCount++;
                        }
                        catch (SecurityException exception9)
                        {
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = "The caller does not have permission to access the file (" + dstFile + "): " + Environment.NewLine + Environment.NewLine + exception9.Message;
                            }
                            failedCount++;
                        }
                        catch (Exception exception10)
                        {
                            // Any other exception type still counts as a failure, with its raw
                            // message kept as the first error.
                            if (string.IsNullOrEmpty(firstError))
                            {
                                firstError = exception10.Message;
                            }
                            failedCount++;
                        }
                        // The bar advances for failures as well as successes, so it ends at
                        // urls.Count.
                        this.pbar.Value++;
                        this.pbar.Refresh();
                    }
                    Cursor.Current = Cursors.Default;
                    // The dialog closes before the summary box appears.
                    this.Close();
                    // Each URL increments exactly one of the two counters, and urls is non-empty
                    // here, so one of these three branches always runs. Example: 3 files with 1
                    // failure give "2 weather files successfully downloaded, but 1 other download
                    // was unsuccessful…" followed by the first error.
                    if ((failedCount == 0) && (downloadedCount != 0))
                    {
                        MessageBox.Show(downloadedCount.ToString() + " weather file" + ((downloadedCount == 1) ? string.Empty : "s") + " successfully downloaded.", "EPWs", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    else if ((failedCount != 0) && (downloadedCount != 0))
                    {
                        MessageBox.Show(downloadedCount.ToString() + " weather file" + ((downloadedCount == 1) ? string.Empty : "s") + " successfully downloaded, but " + failedCount.ToString() + " other download" + ((failedCount == 1) ? " was" : "s were") + " unsuccessful due to the following error:" + Environment.NewLine + Environment.NewLine + firstError, "EPWs", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    else if (failedCount != 0)
                    {
                        // Reached only when every download failed.
                        MessageBox.Show("Unable to download the weather file" + ((failedCount == 1) ? string.Empty : "s") + " due to the following error:" + Environment.NewLine + Environment.NewLine + firstError, "EPWs", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
            }
            catch (Exception exception11)
            {
                ErrorDisplayForm.ShowError(exception11);
            }
        }

        /// <summary>
        /// Whenever the form loses activation, focus is moved to the Cancel button.
        /// </summary>
        private void EPWChooser_Deactivate(object sender, EventArgs e)
        {
            this.Cancel_Button.Focus();
        }

        /// <summary>
        /// Builds the layout and wires the tree's AfterCheck and AfterSelect handlers.
        /// Cancel_Button is the form's CancelButton with DialogResult.Cancel, so Esc or Cancel
        /// closes the dialog without downloading.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(EPWChooser));
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.downloadBtn = new Button();
            this.Cancel_Button = new Button();
            this.tvEPW = new CheckboxTreeView();
            this.pbar = new ProgressBar();
            this.TableLayoutPanel1.SuspendLayout();
            base.SuspendLayout();
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            this.TableLayoutPanel1.Controls.Add(this.downloadBtn, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.Cancel_Button, 1, 0);
            this.TableLayoutPanel1.Location = new Point(0x138, 0x11a);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            this.TableLayoutPanel1.Size = new Size(0x92, 0x1d);
            this.TableLayoutPanel1.TabIndex = 1;
            this.downloadBtn.Anchor = AnchorStyles.None;
            this.downloadBtn.Location = new Point(3, 3);
            this.downloadBtn.Name = "downloadBtn";
            this.downloadBtn.Size = new Size(0x43, 0x17);
            this.downloadBtn.TabIndex = 0;
            this.downloadBtn.Text = "Download";
            this.downloadBtn.Click += new EventHandler(this.DownloadBtn_Click);
            this.Cancel_Button.Anchor = AnchorStyles.None;
            this.Cancel_Button.DialogResult = DialogResult.Cancel;
            this.Cancel_Button.Location = new Point(0x4c, 3);
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new Size(0x43, 0x17);
            this.Cancel_Button.TabIndex = 1;
            this.Cancel_Button.Text = "Cancel";
            this.tvEPW.Anchor = ((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right;
            this.tvEPW.Location = new Point(12, 12);
            this.tvEPW.Name = "tvEPW";
            this.tvEPW.Size = new Size(0x1be, 0x108);
            this.tvEPW.TabIndex = 2;
            this.tvEPW.AfterCheck += new TreeViewEventHandler(this.TvEPW_AfterCheck);
            this.tvEPW.AfterSelect += new TreeViewEventHandler(this.TvEPW_AfterSelect);
            this.pbar.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.pbar.Location = new Point(12, 0x11c);
            this.pbar.Name = "pbar";
            this.pbar.Size = new Size(0xc9, 0x17);
            this.pbar.TabIndex = 3;
            base.AutoScaleMode = AutoScaleMode.None;
            base.CancelButton = this.Cancel_Button;
            base.ClientSize = new Size(0x1d6, 0x143);
            base.Controls.Add(this.pbar);
            base.Controls.Add(this.tvEPW);
            base.Controls.Add(this.TableLayoutPanel1);
            base.Icon = (Icon) resources.GetObject("$this.Icon");
            base.Name = "EPWChooser";
            base.StartPosition = FormStartPosition.CenterParent;
            this.Text = "EPW Downloader";
            base.Deactivate += new EventHandler(this.EPWChooser_Deactivate);
            this.TableLayoutPanel1.ResumeLayout(false);
            base.ResumeLayout(false);
        }

        private void PopulateTree()
        {
            try
            {
                TreeNode node = null;
                TreeNode node2 = null;
                string prevRegion = "";
                string prevCountry = "";
                string prevLocation = "";
                // If the EPW directory does not exist, the tree stays empty and nothing is
                // offered.
                if (!Directory.Exists(BEoptCommon.Properties.Settings.Default.EPWdir))
                {
                    return;
                }
                // Extensions are stripped so local names can be compared with the file-name part
                // of each catalog URL.
                string[] fileNames = Directory.GetFiles(BEoptCommon.Properties.Settings.Default.EPWdir, "*.epw");
                for (int j = 0; j < fileNames.Count<string>(); j++)
                {
                    fileNames[j] = Path.GetFileNameWithoutExtension(fileNames[j]);
                }
                this.tvEPW.Nodes.Clear();
                this.tvEPW.CheckBoxes = true;
                // The catalog path is resolved against the startup directory, and every line is
                // treated as a data row.
                string[] strArray2 = File.ReadAllLines(Path.Combine(ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.EPWsCSVPath));
                for (int i = 0; i < strArray2.Count<string>(); i++)
                {
                    // A plain comma split with no quoting, so fields must not contain commas. A
                    // line with fewer than four fields throws, and the catch ends population,
                    // leaving the tree partly built.
                    string[] strArray3 = strArray2[i].Split(new char[] { ',' });
                    string region = strArray3[0].Trim();
                    string country = strArray3[1].Trim();
                    string location = strArray3[2].Trim();
                    string url = strArray3[3].Trim();
                    // Entries already present locally are skipped entirely. They do not update the
                    // previous-value trackers, so grouping continues across them.
                    if (!fileNames.Contains<string>(Path.GetFileNameWithoutExtension(url)))
                    {
                        // Grouping depends on the CSV being ordered. A new region node is created
                        // only when the region differs from the previous kept row, so a region
                        // that reappears later gets a second node with the same text.
                        if (region != prevRegion)
                        {
                            node = new TreeNode(region);
                            this.tvEPW.Nodes.Add(node);
                        }
                        if (country != prevCountry)
                        {
                            node2 = new TreeNode(country);
                            // The USA country node and its region start expanded.
                            if (country == "USA")
                            {
                                node2.Expand();
                                if (node != null)
                                {
                                    node.Expand();
                                }
                            }
                            if (node != null)
                            {
                                node.Nodes.Add(node2);
                            }
                        }
                        // Consecutive rows with the same location produce one node carrying the
                        // first row's URL.
                        if (location != prevLocation)
                        {
                            TreeNode node3 = new TreeNode(location) {
                                Tag = url
                            };
                            if (node2 != null)
                            {
                                node2.Nodes.Add(node3);
                            }
                        }
                        prevRegion = region;
                        prevCountry = country;
                        prevLocation = location;
                    }
                }
            }
            catch (Exception exception)
            {
                ErrorDisplayForm.ShowError(exception);
            }
        }

        /// <summary>
        /// Keeps the tree consistent after a user check: the change is copied down to all
        /// descendants and then reflected up to parent and grandparent.
        /// </summary>
        private void TvEPW_AfterCheck(object sender, TreeViewEventArgs e)
        {
            try
            {
                // Detached so that the Checked assignments below do not re-enter this handler; it
                // is reattached at the end.
                this.tvEPW.AfterCheck -= new TreeViewEventHandler(this.TvEPW_AfterCheck);
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                base.Refresh();
                TreeNode node = e.Node;
                // Two nested levels cover a whole three-level tree when a region node is clicked.
                foreach (TreeNode node2 in node.Nodes)
                {
                    foreach (TreeNode node3 in node2.Nodes)
                    {
                        node3.Checked = node.Checked;
                    }
                    node2.Checked = node.Checked;
                }
                // Unchecking any node clears its parent and grandparent, since they can no longer
                // be fully checked.
                if (!node.Checked)
                {
                    if (node.Parent != null)
                    {
                        node.Parent.Checked = false;
                        if (node.Parent.Parent != null)
                        {
                            node.Parent.Parent.Checked = false;
                        }
                    }
                }
                else
                {
                    // The parent is updated before the grandparent, so the grandparent test sees
                    // the parent's new state. Example: checking the last unchecked location can
                    // check both its country and its region.
                    this.CheckParentNodeIfAllChildrenChecked(node);
                    this.CheckParentNodeIfAllChildrenChecked(node.Parent);
                }
                this.tvEPW.AfterCheck += new TreeViewEventHandler(this.TvEPW_AfterCheck);
            }
            catch (Exception exception)
            {
                ErrorDisplayForm.ShowError(exception);
            }
        }

        /// <summary>
        /// Clicking a node's label replaces the whole selection. All checks are cleared with the
        /// handler detached so no propagation fires. The handler is reattached before the selected
        /// node is checked, so checking a country or region also checks everything under it.
        /// </summary>
        private void TvEPW_AfterSelect(object sender, TreeViewEventArgs e)
        {
            this.tvEPW.AfterCheck -= new TreeViewEventHandler(this.TvEPW_AfterCheck);
            this.UncheckAllNodes(this.tvEPW.Nodes);
            this.tvEPW.AfterCheck += new TreeViewEventHandler(this.TvEPW_AfterCheck);
            e.Node.Checked = true;
        }

        /// <summary>
        /// Clears each node at this level and, through CheckChildren, all of its descendants.
        /// </summary>
        private void UncheckAllNodes(TreeNodeCollection nodes)
        {
            foreach (TreeNode node in nodes)
            {
                if (node.Checked)
                {
                    node.Checked = false;
                }
                this.CheckChildren(node, false);
            }
        }
    }
}
