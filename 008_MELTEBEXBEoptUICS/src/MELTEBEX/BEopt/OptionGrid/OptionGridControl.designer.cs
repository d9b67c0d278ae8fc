using Syncfusion.Windows.Forms.Grid;

namespace MELTEBEX.BEopt.OptionGrid
{
    public partial class OptionGrid
    {
        /// <summary>
        ///Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        internal GridControl grdOption;
        private System.Windows.Forms.ImageList imageList1;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            GridBaseStyle TextBox = new GridBaseStyle();
            GridBaseStyle Standard = new GridBaseStyle();
            GridBaseStyle Header = new GridBaseStyle();
            GridBaseStyle ComboBox = new GridBaseStyle();
            GridBaseStyle columnHeader = new GridBaseStyle();
            GridBaseStyle rowHeader = new GridBaseStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MELTEBEX.BEopt.OptionGrid.OptionGrid));
            this.grdOption = new Syncfusion.Windows.Forms.Grid.GridControl();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.grdOption)).BeginInit();
            this.SuspendLayout();
            // 
            // grdOption
            // 
            this.grdOption.AllowSelection = ((Syncfusion.Windows.Forms.Grid.GridSelectionFlags)((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row | Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell)
                        | Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Multiple)
                        | Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Shift)
                        | Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard)
                        | Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend)));
            TextBox.Name = "TextBox";
            TextBox.StyleInfo.BaseStyle = "ComboBox";
            TextBox.StyleInfo.Font = new Syncfusion.Windows.Forms.Grid.GridFontInfo(this.Font);
            Standard.Name = "Standard";
            Standard.StyleInfo.Interior = new Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window);
            Standard.StyleInfo.Font = new Syncfusion.Windows.Forms.Grid.GridFontInfo(this.Font);
            Header.Name = "Header";
            Header.StyleInfo.Borders.Bottom = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid);
            Header.StyleInfo.Borders.Left = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid);
            Header.StyleInfo.Borders.Right = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid);
            Header.StyleInfo.Borders.Top = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid);
            Header.StyleInfo.CellType = "Header";
            Header.StyleInfo.Interior = new Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(234)))), ((int)(((byte)(216))))));
            Header.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle;
            Header.StyleInfo.Font = new Syncfusion.Windows.Forms.Grid.GridFontInfo(new System.Drawing.Font("Tahoma", this.Font.Size, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold))));
            ComboBox.Name = "ComboBox";
            ComboBox.StyleInfo.Borders.Bottom = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None, System.Drawing.SystemColors.ActiveBorder, Syncfusion.Windows.Forms.Grid.GridBorderWeight.Thin);
            ComboBox.StyleInfo.Borders.Left = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None, System.Drawing.SystemColors.ActiveBorder, Syncfusion.Windows.Forms.Grid.GridBorderWeight.Thin);
            ComboBox.StyleInfo.Borders.Right = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None, System.Drawing.SystemColors.ActiveBorder, Syncfusion.Windows.Forms.Grid.GridBorderWeight.Thin);
            ComboBox.StyleInfo.Borders.Top = new Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None, System.Drawing.SystemColors.ActiveBorder, Syncfusion.Windows.Forms.Grid.GridBorderWeight.Thin);
            ComboBox.StyleInfo.CellType = "ComboBox";
            ComboBox.StyleInfo.Font = new Syncfusion.Windows.Forms.Grid.GridFontInfo(this.Font);
            columnHeader.Name = "Column Header";
            columnHeader.StyleInfo.BaseStyle = "Header";
            columnHeader.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center;
            columnHeader.StyleInfo.Font = new Syncfusion.Windows.Forms.Grid.GridFontInfo(new System.Drawing.Font("Tahoma", this.Font.Size, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold))));
            rowHeader.Name = "Row Header";
            rowHeader.StyleInfo.BaseStyle = "Header";
            rowHeader.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left;
            rowHeader.StyleInfo.Interior = new Syncfusion.Drawing.BrushInfo(Syncfusion.Drawing.GradientStyle.None, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window);
            rowHeader.StyleInfo.Font = new Syncfusion.Windows.Forms.Grid.GridFontInfo(this.Font);
            this.grdOption.BaseStylesMap.AddRange(new Syncfusion.Windows.Forms.Grid.GridBaseStyle[] {
            TextBox,
            Standard,
            Header,
            ComboBox,
            columnHeader,
            rowHeader});
            this.grdOption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.grdOption.ColCount = 5;
            this.grdOption.ColWidthEntries.AddRange(new Syncfusion.Windows.Forms.Grid.GridColWidth[] {
            new Syncfusion.Windows.Forms.Grid.GridColWidth(0, 35)});
            this.grdOption.ControllerOptions = ((Syncfusion.Windows.Forms.Grid.GridControllerOptions)(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells | Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) 
                        | Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) 
                        | Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) 
                        | Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragColumnHeader)));
            this.grdOption.DefaultGridBorderStyle = Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid;
            this.grdOption.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdOption.ForeColor = System.Drawing.SystemColors.ControlText;
            this.grdOption.GridLineColor = System.Drawing.SystemColors.GrayText;
            this.grdOption.GridVisualStyles = Syncfusion.Windows.Forms.GridVisualStyles.WindowsClassic;
            this.grdOption.HorizontalThumbTrack = true;
            this.grdOption.ListBoxSelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.grdOption.Location = new System.Drawing.Point(0, 0);
            this.grdOption.Name = "grdOption";
            this.grdOption.NumberedColHeaders = false;
            this.grdOption.NumberedRowHeaders = false;
            this.grdOption.ResizeRowsBehavior = ((Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior)((Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.ResizeRowsIndividually | Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.FillTableExpand)));
            this.grdOption.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.grdOption.RowHeightEntries.AddRange(new Syncfusion.Windows.Forms.Grid.GridRowHeight[] {
            new Syncfusion.Windows.Forms.Grid.GridRowHeight(0, 21)});
            this.grdOption.SerializeCellsBehavior = Syncfusion.Windows.Forms.Grid.GridSerializeCellsBehavior.IncludeStyles;
            this.grdOption.ShowDisabledGridAsGray = true;
            this.grdOption.Size = new System.Drawing.Size(419, 250);
            this.grdOption.SmartSizeBox = false;
            this.grdOption.TabIndex = 0;
            this.grdOption.ThemesEnabled = true;
            this.grdOption.UseRightToLeftCompatibleTextBox = true;
            this.grdOption.VerticalThumbTrack = true;
            this.grdOption.SelectionChanging += new Syncfusion.Windows.Forms.Grid.GridSelectionChangingEventHandler(this.GrdOption_SelectionChanging);
            this.grdOption.SelectionChanged += new Syncfusion.Windows.Forms.Grid.GridSelectionChangedEventHandler(this.GrdOption_SelectionChanged);
            this.grdOption.CellButtonClicked += new Syncfusion.Windows.Forms.Grid.GridCellButtonClickedEventHandler(this.GrdOption_CellButtonClicked);
            this.grdOption.CurrentCellActivating += new Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventHandler(this.GrdOption_CurrentCellActivating);
            this.grdOption.CurrentCellActivated += new System.EventHandler(this.GrdOption_CurrentCellActivated);
            this.grdOption.CurrentCellChanging += new System.ComponentModel.CancelEventHandler(this.GrdOption_CurrentCellChanging);
            this.grdOption.CurrentCellChanged += new System.EventHandler(this.GrdOption_CurrentCellChanged);
            this.grdOption.CurrentCellEditingComplete += new System.EventHandler(this.GrdOption_CurrentCellEditingComplete);
            this.grdOption.CellClick += new Syncfusion.Windows.Forms.Grid.GridCellClickEventHandler(this.GrdOption_CellClick);
            this.grdOption.KeyDown += new System.Windows.Forms.KeyEventHandler(this.GrdOption_KeyDown);
            this.grdOption.KeyUp += new System.Windows.Forms.KeyEventHandler(this.GrdOption_KeyUp);
            this.grdOption.MouseDown += new System.Windows.Forms.MouseEventHandler(this.GrdOption_MouseDown);
            this.grdOption.MouseMove += new System.Windows.Forms.MouseEventHandler(this.GrdOption_MouseMove);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "questionmark.png");
            this.imageList1.Images.SetKeyName(1, "exclms.png");
            this.imageList1.Images.SetKeyName(2, "blank.png");
            this.imageList1.Images.SetKeyName(3, "schedule.png");
            // 
            // OptionGrid
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.grdOption);
            this.Name = "OptionGrid";
            this.Size = new System.Drawing.Size(419, 250);
            ((System.ComponentModel.ISupportInitialize)(this.grdOption)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
