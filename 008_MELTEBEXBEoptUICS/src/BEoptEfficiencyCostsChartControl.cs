/*
 * Hosts the efficiency-costs options chart: a Y axis, a cost grid, a scenario header, a footer and
 * a legend, arranged side by side and stacked, with a context menu of view options. Everything
 * works on one BEoptCase, which InitializeView hands to each sub-view; the BeoptCase property then
 * reads that case back from the grid control, so InitializeView must run before any menu setter or
 * export. The option setters write the new choice into the case, refresh the sub-views that depend
 * on it, and optionally raise OnMenuStateChanged. Scroll and wheel events from the grid are turned
 * into a shared vertical offset that moves the Y axis and grid together. Export paths either build
 * CSV/tab text from the grid rows or compose one bitmap from the sub-views' own images.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    public partial class BEoptEfficiencyCostsChartControl : UserControl
    {
        /// <summary>
        /// Composed export image; created fresh on each ExportImage call and disposed in its
        /// finally block, so it holds nothing between calls.
        /// </summary>
        private Bitmap _bmpBuffer;
        /// <summary>
        /// Flipped by the maximize button; LayoutView reads it to choose between the partial-width
        /// and the full-width layout.
        /// </summary>
        private bool isMaximized;
        /// <summary>
        /// OldValue captured at the start of a multi-event scroll such as a thumb drag, consumed
        /// and cleared when the scroll ends; null means no scroll is pending.
        /// </summary>
        private int? _oldvalue;

        /// <summary>
        /// Raised after the maximize button toggles isMaximized.
        /// </summary>
        public event MaximizeStateChangedEventHandler MaximizeStateChangedEvent;
        /// <summary>
        /// Raised by the option setters only when called with inClickEvent true, passing the case
        /// that was just changed.
        /// </summary>
        public event OnMenuStateChangedDelegate OnMenuStateChanged;

        /// <summary>
        /// Receives the case whose option settings have just been changed.
        /// </summary>
        public delegate void OnMenuStateChangedDelegate(BEoptCase aCase);

        /// <summary>
        /// Builds the designer layout, then, only at run time, hooks the grid's scroll and wheel
        /// events to this control's handlers.
        /// </summary>
        public BEoptEfficiencyCostsChartControl()
        {
            InitializeComponent();
            try
            {
                // Inside the forms designer the usage mode is Designtime, so the event wiring is
                // skipped there and runs only in the live application.
                if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
                {
                    _bEoptEfficiencyCostsGridControl1.RegisterForScrollEvent(BEoptEfficiencyCostsChartControl_Scroll);
                    _bEoptEfficiencyCostsGridControl1.RegisterForMouseWheelEvent(BEoptEfficiencyCostsChartControl_MouseWheel);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// The case shown by the chart, read from the grid control; it is only set once
        /// InitializeView has passed a case to the sub-views.
        /// </summary>
        private BEoptCase BeoptCase
        {
            get { return _bEoptEfficiencyCostsGridControl1.BeoptCase; }
        }

        /// <summary>
        /// Horizontal position of the total value, passed straight through from the grid control.
        /// </summary>
        public int FooterTotalValuePosition
        {
            get { return _bEoptEfficiencyCostsGridControl1.TotalValuePosition; }
        }

        /// <summary>
        /// Horizontal position of the total label, passed straight through from the grid control.
        /// </summary>
        public int FooterTotalLabelPosition
        {
            get { return _bEoptEfficiencyCostsGridControl1.TotalLabelPosition; }
        }

        /// <summary>
        /// Sizes this control from the parent's size, then lays the sub-views out top to bottom:
        /// header, grid, footer, legend, with the Y axis on the left.
        /// </summary>
        internal void LayoutView(Size parentSize)
        {
            if (!isMaximized)
            {
                // Not maximized: the control takes the right four sevenths of the parent. For a
                // parent 1400 wide, Width is 800 and Left is 599, one pixel left of the 600 split.
                Height = parentSize.Height;
                Width = parentSize.Width * 4 / 7;
                Left = parentSize.Width * 3 / 7 - 1;
            }
            else
            {
                // Maximized: the control covers the whole parent and is brought to the front so it
                // hides any sibling views.
                Height = parentSize.Height;
                Width = parentSize.Width;
                Left = 0;
                BringToFront();
            }
            BorderStyle = BorderStyle.FixedSingle;

            Size viewSize = new Size(Width, Height);
            int headerHeight = 70;
            int footerHeight = 40;
            int legendHeight = 65;
            // Fixed bands take 175 pixels; the grid gets the rest. With a height of 700,
            // gridHeight is 700 - 70 - 40 - 65 = 525. A height under 175 gives a negative grid
            // height.
            int gridHeight = viewSize.Height - headerHeight - footerHeight - legendHeight;

            // Order matters: the Y axis is laid out first because the grid, header, footer and
            // legend all take their left edge from its right bound.
            _bEoptYAxis1.LayoutView(headerHeight, gridHeight);
            // The grid's top comes from the header's current bottom, read before the header itself
            // is laid out on the next line.
            _bEoptEfficiencyCostsGridControl1.LayoutView(new Point(_bEoptYAxis1.Bounds.Right, _scenarioHeader1.Bounds.Bottom), gridHeight);
            _scenarioHeader1.LayoutView(_bEoptYAxis1.Bounds.Right, headerHeight);
            // The footer sits at the grid's bottom, so it must follow the grid's layout; the
            // legend in turn reads the footer's bottom.
            _scenarioFooter1.LayoutView(new Point(_bEoptYAxis1.Bounds.Right, _bEoptEfficiencyCostsGridControl1.Bounds.Bottom), footerHeight);
            _scenarioFooterLegend1.LayoutView(new Point(_bEoptYAxis1.Bounds.Right, _scenarioFooter1.Bounds.Bottom), legendHeight);
        }

        /// <summary>
        /// Logs all six arguments but stores only the X metric on the case; the Y metric and the
        /// axis limits are not kept here.
        /// </summary>
        internal void EnergySavingsXaxisMetricChanged(CommonEnums.EnumCostEnergyMetric Xmetric, CommonEnums.EnumCostEnergyMetric Ymetric, double Xmax, double Xmin, double Ymax, double Ymin)
        {
            try
            {
                UIEventLogger.LogUIEvent("Xmetric: " + CommonMethods.ToBEoptString(Xmetric) + "Ymetric: " + CommonMethods.ToBEoptString(Ymetric) + "Xmax: " + CommonMethods.ToBEoptString(Xmax) + "Xmin: " + CommonMethods.ToBEoptString(Xmin) + "Ymax: " + CommonMethods.ToBEoptString(Ymax) + "Ymin: " + CommonMethods.ToBEoptString(Ymin));
                BeoptCase.OptionsCostEnergyXMetric = Xmetric;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Opens the context menu at an offset of the sender's position. For a child control the X
        /// also adds this control's left edge, while Y uses only the child's top plus y.
        /// </summary>
        public void ShowContextMenu(Control sender, int x, int y)
        {
            if (sender != this)
            {
                contextMenuStrip1.Show(new Point(Bounds.X + sender.Bounds.X + x, sender.Bounds.Y + y));
                return;
            }
            contextMenuStrip1.Show(new Point(sender.Bounds.X + x, sender.Bounds.Y + y));
        }

        /// <summary>
        /// Width of one grid column, passed through from the grid control.
        /// </summary>
        internal int ColumnWidth()
        {
            return _bEoptEfficiencyCostsGridControl1.ColumnWidth();
        }

        /// <summary>
        /// Writes the grid as delimited text: tab separated to the clipboard, or comma separated to
        /// a CSV file the user picks. A cancelled file dialog ends the export with nothing written.
        /// </summary>
        private void ExportData(bool toClipboard)
        {
            string separator = "\t";
            string fileName = null;
            if (!toClipboard)
            {
                int chosenExt;
                fileName = GetFileName("CSV files (*.csv)|*.csv", out chosenExt);
                if (string.IsNullOrEmpty(fileName))
                {
                    return;
                }
                separator = ",";
            }

            var grid = _bEoptEfficiencyCostsGridControl1;
            StringBuilder sb = new StringBuilder();
            // Every heading row starts with group and category columns, matching the two leading
            // fields each data row writes below.
            sb.Append("Group Name" + separator + "Category Name" + separator);
            // The remaining headings depend on the selection: only the reference selected, one
            // point, two points, or otherwise the grid's own column names.
            if (grid.OnlyRefSelected)
            {
                sb.Append("Current Option Name" + separator + CommonMethods.CsvFormat(OutputOptionsMetric.GetMetricFromEnum(BeoptCase.OptionsMetric).DisplayName) + "\r\n");
            }
            else if (grid.NumSelected == 1)
            {
                sb.Append("Ref Option Name" + separator + "Current Option Name" + separator + CommonMethods.CsvFormat(OutputOptionsMetric.GetMetricFromEnum(BeoptCase.OptionsMetric).DisplayName) + "\r\n");
            }
            else if (grid.NumSelected == 2)
            {
                sb.Append("First Point Option Name" + separator + "Second Point Option Name" + separator + CommonMethods.CsvFormat(OutputOptionsMetric.GetMetricFromEnum(BeoptCase.OptionsMetric).DisplayName) + "\r\n");
            }
            else
            {
                // Fallback heading: each grid column name, separators between them and a line
                // break after the last, so zero columns writes no heading text beyond the first
                // two fields.
                for (int col = 0; col < grid.ChartGrid.Columns.Count; col++)
                {
                    sb.Append(CommonMethods.CsvFormat(grid.ChartGrid.Columns[col].Name));
                    if (col == grid.ChartGrid.Columns.Count - 1)
                    {
                        sb.Append("\r\n");
                    }
                    else
                    {
                        sb.Append(separator);
                    }
                }
            }

            for (int rowIndex = 0; rowIndex < grid.ChartGrid.Rows.Count; rowIndex++)
            {
                var row = grid.ChartGrid.Rows[rowIndex];
                // Header rows hold a group name and are written as a single field on their own
                // line.
                if (row.IsHeader)
                {
                    sb.Append(CommonMethods.CsvFormat(row.Tag) + "\r\n");
                }
                else
                {
                    // Data rows leave the group column empty, put the row tag in the category
                    // column, then append the cells.
                    sb.Append(separator + CommonMethods.CsvFormat(row.Tag) + separator);
                    for (int cellIndex = 0; cellIndex < row.Cells.Count; cellIndex++)
                    {
                        var cell = row.Cells[cellIndex];
                        // Cells painted light gray are left out of the export entirely.
                        if (cell.Color != Brushes.LightGray)
                        {
                            // The last cell writes its display text with no trailing separator;
                            // earlier cells write the raw value followed by a separator.
                            if (cellIndex == row.Cells.Count - 1)
                            {
                                sb.Append(CommonMethods.CsvFormat(cell.DisplayValue));
                            }
                            else if (!grid.OnlyRefSelected || cellIndex == row.Cells.Count - 2)
                            {
                                sb.Append(CommonMethods.CsvFormat(cell.Value.ToString()) + separator);
                            }
                        }
                    }
                    sb.Append("\r\n");
                }
            }

            try
            {
                if (toClipboard)
                {
                    // Clipboard.SetText throws on an empty string, which the catch below turns
                    // into the export error message.
                    Clipboard.SetText(sb.ToString());
                }
                else
                {
                    // Creates or overwrites the chosen file; the numeric arguments are passed
                    // unchanged to the shared stream helpers.
                    StreamWriter writer = CommonMethods.NewStreamWriter(CommonMethods.NewFileStream(fileName, FileMode.Create, FileAccess.ReadWrite, 5, 1000, null), 5, 1000, null);
                    writer.Write(sb.ToString());
                    writer.Close();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(new Exception("Unable to export the data.", ex));
            }
        }

        /// <summary>
        /// Shows a save dialog with the given filter string. Returns the chosen path and the
        /// 1-based index of the chosen filter, or null and -1 when the dialog is not confirmed.
        /// </summary>
        private string GetFileName(string supportedExts, out int chosenExt)
        {
            SaveFileDialog dialog = new SaveFileDialog
            {
                AddExtension = true,
                Filter = supportedExts,
                FilterIndex = 0,
                CheckPathExists = true,
                Title = "BEopt Export",
                OverwritePrompt = true
            };
            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                chosenExt = dialog.FilterIndex;
                return dialog.FileName;
            }
            chosenExt = -1;
            return null;
        }

        /// <summary>
        /// Copies the composed chart image to the clipboard rather than saving it.
        /// </summary>
        private void CopyImage()
        {
            ExportImage(true);
        }

        /// <summary>
        /// Composes the header, Y axis, grid, footer and legend images into one bordered bitmap,
        /// then saves it to a file or puts it on the clipboard.
        /// </summary>
        private void ExportImage(bool copy = false)
        {
            ImageFormat format = ImageFormat.Bmp;
            string fileName = string.Empty;
            int chosenExt;
            if (!copy)
            {
                // Filter indexes are 1-based in dialog order: 1 JPEG, 2 PNG, 3 BMP, 4 EMF, which
                // the switch below maps to image formats.
                fileName = GetFileName("JPEG files (*.jpg)|*.jpg|PNG files (*.png)|*.png|Bitmap files (*.bmp)|*.bmp|EMF files (*.emf)|*.emf", out chosenExt);
            }
            else
            {
                // Copying needs no file; index 3 selects the bitmap format so the switch still has
                // a value.
                chosenExt = 3;
            }
            // A cancelled dialog returns null; fileName only starts as an empty string, so a copy
            // never stops here.
            if (fileName == null && !copy)
            {
                return;
            }

            switch (chosenExt)
            {
                case 1:
                    format = ImageFormat.Jpeg;
                    break;
                case 2:
                    format = ImageFormat.Png;
                    break;
                case 3:
                    format = ImageFormat.Bmp;
                    break;
                case 4:
                    format = ImageFormat.Emf;
                    break;
            }

            Bitmap yAxisImage = null;
            Bitmap headerImage = null;
            Bitmap footerImage = null;
            Bitmap legendImage = null;
            Bitmap gridImage = null;
            try
            {
                yAxisImage = _bEoptYAxis1.ExportImage();
                headerImage = _scenarioHeader1.ExportImage();
                footerImage = _scenarioFooter1.ExportImage();
                legendImage = _scenarioFooterLegend1.ExportImage();
                gridImage = _bEoptEfficiencyCostsGridControl1.ExportImage();

                // Canvas size: Y axis plus grid wide, and the four stacked bands high. With a 171
                // axis, 500 grid, and heights 60, 471, 45 and 62, the bitmap is 671 by 638.
                int width = yAxisImage.Width + gridImage.Width;
                int height = headerImage.Height + gridImage.Height + footerImage.Height + legendImage.Height;
                _bmpBuffer = new Bitmap(width, height);
                Graphics graphics = Graphics.FromImage(_bmpBuffer);
                graphics.Clear(Color.White);

                // The header starts right of the Y axis, leaving the top-left corner blank white.
                int x = yAxisImage.Width;
                int y = 0;
                graphics.DrawImage(headerImage, new Point(x, y));
                x = 0;
                // The Y axis and the grid share the row just under the header.
                y = headerImage.Height;
                graphics.DrawImage(yAxisImage, new Point(x, y));
                x = yAxisImage.Width;
                graphics.DrawImage(gridImage, new Point(x, y));
                // Footer and legend are stacked under the grid, at the grid's left edge.
                y = headerImage.Height + gridImage.Height;
                graphics.DrawImage(footerImage, new Point(x, y));
                y = headerImage.Height + gridImage.Height + footerImage.Height;
                graphics.DrawImage(legendImage, new Point(x, y));

                // Five points closing back on the start trace a one-pixel black frame on the
                // outermost pixels of the bitmap.
                Point[] border = new Point[5];
                border[0] = new Point(0, 0);
                border[1] = new Point(_bmpBuffer.Width - 1, 0);
                border[2] = new Point(_bmpBuffer.Width - 1, _bmpBuffer.Height - 1);
                border[3] = new Point(0, _bmpBuffer.Height - 1);
                border[4] = new Point(0, 0);
                graphics.DrawLines(Pens.Black, border);

                if (copy)
                {
                    Clipboard.SetImage(_bmpBuffer);
                }
                else
                {
                    _bmpBuffer.Save(fileName, format);
                }
            }
            catch (Exception ex)
            {
                // The message names the action the user asked for, copy or export.
                if (copy)
                {
                    ErrorDisplayForm.ShowError(new Exception("Unable to copy the image.", ex));
                }
                else
                {
                    ErrorDisplayForm.ShowError(new Exception("Unable to export the image.", ex));
                }
            }
            finally
            {
                // Every image, including the composed one, is disposed whether or not the export
                // worked; after a successful clipboard copy this happens once SetImage has
                // returned.
                _bmpBuffer?.Dispose();
                yAxisImage?.Dispose();
                headerImage?.Dispose();
                footerImage?.Dispose();
                legendImage?.Dispose();
                gridImage?.Dispose();
            }
        }

        /// <summary>
        /// Turns the wheel direction into a fixed scroll step of 14 in the grid: a negative delta,
        /// wheel toward the user, moves down, a positive delta moves up, and zero does nothing.
        /// </summary>
        private void BEoptEfficiencyCostsChartControl_MouseWheel(object sender, MouseEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                if (e.Delta < 0)
                {
                    _bEoptEfficiencyCostsGridControl1.ShiftScrollbarValue(14);
                }
                else if (e.Delta > 0)
                {
                    _bEoptEfficiencyCostsGridControl1.ShiftScrollbarValue(-14);
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Merges a run of scroll events into one move. Most event types only record the first
        /// OldValue and wait; EndScroll then moves from that value to the final one, while small up
        /// or down steps move at once.
        /// </summary>
        private void BEoptEfficiencyCostsChartControl_Scroll(object sender, ScrollEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + CommonMethods.ToBEoptString(e));
                // For a thumb drag from 0 through 30 to 60, the first event stores 0 and the later
                // ones are ignored; EndScroll at 60 calls ScrollMe(0, 60) once.
                if (e.Type != ScrollEventType.EndScroll && e.Type != ScrollEventType.SmallDecrement && e.Type != ScrollEventType.SmallIncrement)
                {
                    if (!_oldvalue.HasValue)
                    {
                        _oldvalue = e.OldValue;
                    }
                    return;
                }

                if (e.Type == ScrollEventType.EndScroll)
                {
                    // An EndScroll with nothing recorded, for example after a small step that
                    // already scrolled, is dropped.
                    if (!_oldvalue.HasValue)
                    {
                        return;
                    }
                }
                else
                {
                    // Small steps are not deferred, so their own OldValue becomes the start of the
                    // move.
                    _oldvalue = e.OldValue;
                }

                ScrollMe(_oldvalue.Value, e.NewValue, e.Type);
                // Cleared so the next scroll run records a fresh start value.
                _oldvalue = null;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Turns a scrollbar move into a content offset and applies it to both the Y axis and the
        /// grid so their rows stay aligned.
        /// </summary>
        internal void ScrollMe(int oldvalue, int newvalue, ScrollEventType type)
        {
            Point offset = new Point { X = AutoScrollPosition.X };
            // Both branches set Y to oldvalue - newvalue: moving from 10 to 24 gives -14, shifting
            // the content up by 14.
            if (type == ScrollEventType.LargeIncrement || type == ScrollEventType.SmallIncrement)
            {
                offset.Y -= newvalue - oldvalue;
            }
            else
            {
                offset.Y += oldvalue - newvalue;
            }
            _bEoptYAxis1.UpdatePositions(offset);
            _bEoptEfficiencyCostsGridControl1.UpdateChartGridPositions(offset);
        }

        /// <summary>
        /// Sets up every sub-view for the case, then syncs the menu check marks with the case's
        /// settings; a null case leaves the control unchanged.
        /// </summary>
        internal void InitializeView(BEoptCase beoptCase)
        {
            if (beoptCase == null)
            {
                return;
            }
            // Must come first: the BeoptCase reads on the following lines get the case from the
            // grid control, which receives it here.
            InitializeSubViews(beoptCase);
            incrementalCostsToolStripMenuItem.Checked = BeoptCase.OptionsUseIncrementalCosts;
            showDifferencesOnlyToolStripMenuItem.Checked = BeoptCase.OptionsShowDifferencesOnly;
            // Checks the graph-type item for the case's metric and clears its sibling.
            Menus.FlipStates(graphTypeToolStripMenuItem, GetMenuItemFromMetric(BeoptCase.OptionsMetric));
        }

        /// <summary>
        /// The Y axis is initialized before the grid because the grid takes the axis's ViewAxis.
        /// </summary>
        private void InitializeSubViews(BEoptCase beoptCase)
        {
            _bEoptYAxis1.InitializeView(beoptCase);
            _bEoptEfficiencyCostsGridControl1.InitializeView(beoptCase, _bEoptYAxis1.ViewAxis);
            _scenarioHeader1.InitializeView(beoptCase);
            _scenarioFooter1.InitializeView(beoptCase);
            _scenarioFooterLegend1.InitializeView(beoptCase);
        }

        /// <summary>
        /// Refreshes the sub-views after the selected output points change. The sender must not be
        /// null, since its type is read, and a null sender ends in the error display.
        /// </summary>
        internal void SelectedOutputPointsChanged(object sender, SelectedOutputPointsChangedEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender) + ", SelectedOutputPointsChangedEventArgs.XMetric: " + CommonMethods.ToBEoptString(e.XMetric) + ", SelectedOutputPointsChangedEventArgs.YMetric: " + CommonMethods.ToBEoptString(e.YMetric) + ", SelectedOutputPointsChangedEventArgs.OptionsMetric: " + CommonMethods.ToBEoptString(e.OptionsMetric) + ", SelectedOutputPointsChangedEventArgs.UseIncrementalCosts: " + CommonMethods.ToBEoptString(e.UseIncrementalCosts));
                _bEoptYAxis1.UpdateView();
                _bEoptEfficiencyCostsGridControl1.UpdateView();
                // The header is not refreshed when it raised the change itself.
                if (sender.GetType() != typeof(ScenarioHeader))
                {
                    _scenarioHeader1.UpdateView();
                }
                if (sender.GetType() != typeof(ScenarioFooter) || sender.GetType() != typeof(ScenarioHeader))
                {
                    _scenarioFooter1.UpdateView();
                }
                // The legend is likewise skipped when it is the sender.
                if (sender.GetType() != typeof(ScenarioFooterLegend))
                {
                    _scenarioFooterLegend1.UpdateView();
                }
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Applies a graph type: stores it on the case, refreshes the grid, header and footer, and
        /// moves the menu check mark. Nothing happens unless the item's Tag is null or the text
        /// "True".
        /// </summary>
        public void SetOptionsMetric(CommonEnums.EnumOptionsMetric metric, bool inClickEvent = true)
        {
            ToolStripMenuItem item = GetMenuItemFromMetric(metric);
            if (item.Tag == null || item.Tag.ToString() == "True")
            {
                BeoptCase.OptionsMetric = metric;
                _bEoptEfficiencyCostsGridControl1.UpdateView();
                _scenarioHeader1.UpdateView();
                _scenarioFooter1.UpdateView();
                Menus.FlipStates(graphTypeToolStripMenuItem, item);
                // Callers syncing from elsewhere pass false so that the change is not broadcast
                // back out again.
                if (inClickEvent && OnMenuStateChanged != null)
                {
                    OnMenuStateChanged(BeoptCase);
                }
            }
        }

        /// <summary>
        /// Maps PresentValue and InitialCost to their menu items; for any other metric it returns
        /// the item for the case's current metric instead.
        /// </summary>
        public ToolStripMenuItem GetMenuItemFromMetric(CommonEnums.EnumOptionsMetric metric)
        {
            if (metric == CommonEnums.EnumOptionsMetric.PresentValue)
            {
                return presentToolStripMenuItem;
            }
            if (metric == CommonEnums.EnumOptionsMetric.InitialCost)
            {
                return initialCostToolStripMenuItem;
            }
            return GetMenuItemFromMetric(BeoptCase.OptionsMetric);
        }

        /// <summary>
        /// Menu handler: switches the graph to present value and raises OnMenuStateChanged.
        /// </summary>
        public void PresentToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                SetOptionsMetric(CommonEnums.EnumOptionsMetric.PresentValue, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Menu handler: switches the graph to initial cost and raises OnMenuStateChanged.
        /// </summary>
        public void InitialCostToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                SetOptionsMetric(CommonEnums.EnumOptionsMetric.InitialCost, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Despite the member name, this item is labelled Export Image and saves to a file.
        /// </summary>
        public void CopyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                ExportImage(false);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Menu handler: copies the composed image to the clipboard.
        /// </summary>
        public void CopyImageToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                CopyImage();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Menu handler: writes the grid to a CSV file chosen by the user.
        /// </summary>
        public void ExportDataToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                ExportData(false);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Menu handler: puts tab-separated grid text on the clipboard.
        /// </summary>
        public void CopyDataToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                ExportData(true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Opens the help page at the section for the options graph.
        /// </summary>
        public void HelpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                CommonMethods.GoToHelp("outputs.html#options-graph");
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Toggles the maximized flag and swaps the button image between Maximize and Restore
        /// before raising MaximizeStateChangedEvent.
        /// </summary>
        private void BtnMaximize_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                isMaximized = !isMaximized;
                if (isMaximized)
                {
                    btnMaximize.Image = MELTEBEX.BEopt.UICS.Properties.Resources.Restore;
                }
                else
                {
                    btnMaximize.Image = MELTEBEX.BEopt.UICS.Properties.Resources.Maximize;
                }
                MaximizeStateChangedEvent(sender, e);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Drops the context menu just below the menu button.
        /// </summary>
        private void BtnMenu_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                contextMenuStrip1.Show(btnMenu, new Point(0, btnMenu.Bounds.Bottom));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Only logs the menu opening; the Opening event is never cancelled here.
        /// </summary>
        private void ContextMenuStrip1_Opening(object sender, CancelEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Turns the differences-only view on or off, gated by the item's Tag the same way as
        /// SetOptionsMetric.
        /// </summary>
        public void SetShowDifferencesOnly(bool value, bool inClickEvent = true)
        {
            ToolStripMenuItem item = showDifferencesOnlyToolStripMenuItem;
            if (item.Tag == null || item.Tag.ToString() == "True")
            {
                BeoptCase.OptionsShowDifferencesOnly = value;
                item.Checked = BeoptCase.OptionsShowDifferencesOnly;
                // Collapse and expand buttons are shown only while the full list is displayed.
                btnCollapse.Visible = !BeoptCase.OptionsShowDifferencesOnly;
                btnExpand.Visible = !BeoptCase.OptionsShowDifferencesOnly;
                // The scroll position goes back to the top before the views refresh, because the
                // number of rows changes.
                _bEoptEfficiencyCostsGridControl1.SetScrollbarValue(0);
                _bEoptYAxis1.UpdateView();
                _bEoptEfficiencyCostsGridControl1.UpdateView();
                _scenarioHeader1.UpdateView();
                _scenarioFooter1.UpdateView();
                if (inClickEvent && OnMenuStateChanged != null)
                {
                    OnMenuStateChanged(BeoptCase);
                }
            }
        }

        /// <summary>
        /// CheckOnClick has already toggled the item, so its Checked value is the new setting.
        /// </summary>
        public void ShowDifferencesOnlyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                SetShowDifferencesOnly(((ToolStripMenuItem)sender).Checked, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Returns the grid and Y axis to their unscrolled positions, then asks the parent to lay
        /// its sub-views out again. The parent must be a DefaultChartView, or the cast throws.
        /// </summary>
        public void ResetScrollbar()
        {
            _bEoptEfficiencyCostsGridControl1.ResetScrollbar();
            _bEoptYAxis1.ResetPositions();
            ((DefaultChartView)Parent).LayoutSubViews(true, false, false);
        }

        /// <summary>
        /// Switches incremental costs on or off, gated by the item's Tag, then refreshes the grid,
        /// header and footer.
        /// </summary>
        public void SetUseIncrementalCosts(bool value, bool inClickEvent = true)
        {
            ToolStripMenuItem item = incrementalCostsToolStripMenuItem;
            if (item.Tag == null || item.Tag.ToString() == "True")
            {
                BeoptCase.OptionsUseIncrementalCosts = value;
                item.Checked = BeoptCase.OptionsUseIncrementalCosts;
                _bEoptEfficiencyCostsGridControl1.UpdateView();
                _scenarioHeader1.UpdateView();
                _scenarioFooter1.UpdateView();
                if (inClickEvent && OnMenuStateChanged != null)
                {
                    OnMenuStateChanged(BeoptCase);
                }
            }
        }

        /// <summary>
        /// CheckOnClick has already toggled the item, so its Checked value is passed on as the new
        /// setting.
        /// </summary>
        public void IncrementalCostsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                SetUseIncrementalCosts(((ToolStripMenuItem)sender).Checked, true);
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Collapses every group in the Y axis.
        /// </summary>
        private void BtnCollapse_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                _bEoptYAxis1.CollapseAll();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Expands every group in the Y axis.
        /// </summary>
        private void BtnExpand_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender));
                _bEoptYAxis1.ExpandAll();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
