/*
 * Draws a footer strip under the efficiency-costs chart that sums up the output points selected in
 * a BEoptCase. The parent chart places it with LayoutView, which re-runs InitializeView once a
 * case is held. InitializeView and UpdateView both go through SetControlState, which throws away
 * every child control and rebuilds the labels. With one or two selected points it shows one
 * currency total with a caption and underline rules; with any other count it shows a percentage
 * label for each selected point, one chart column apart. Parent is cast to
 * BEoptEfficiencyCostsChartControl, so the control must sit directly in that chart.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;


namespace MELTEBEX.BEopt.UICS
{
	public class ScenarioFooter : UserControl
	{
		#region Declarations

		/// <summary>
		/// Case being shown; it is null until InitializeView and again after disposal, and
		/// LayoutView and UpdateView skip rebuilding while it is null.
		/// </summary>
		private BEoptCase _beoptCase;
		/// <summary>
		/// Holds the bitmap from the latest ExportImage call; each call replaces it.
		/// </summary>
		private Bitmap _bmpBuffer;
		/// <summary>
		/// Height given to every value and caption label; AutoSize is set right after, so the text
		/// can still change the real height.
		/// </summary>
		private const int _SEP_FOOTER_CONTROL_MAX_HEIGHT = 30;
		private const int _TOP = 15;
		/// <summary>
		/// Column index of the next percentage label: AddOutputPoints places a label with it and
		/// then increments it, and SetControlState sets it back to 0 so the next rebuild starts at
		/// column 0.
		/// </summary>
		private int _outputPointCount;
		/// <summary>
		/// Refreshed from the case on each rebuild; its value picks the layout branch in
		/// SetControlState.
		/// </summary>
		private int _numSelected;
		#endregion

		public ScenarioFooter( )
		{
			InitializeComponent( );
			try
			{
				//Add event handlers
				this.MouseClick += new MouseEventHandler( this.ScenarioFooter_MouseClick );

			}
			catch( Exception ex )
			{
				ErrorDisplayForm.ShowError( ex );
			}
		}

		#region Event Handling
		private void ScenarioFooter_Disposed( object sender, EventArgs e )
		{
			_beoptCase = null;
		}

		/// <summary>
		/// A right click opens the chart's context menu at the click point, given in this control's
		/// coordinates.
		/// </summary>
		private void ScenarioFooter_MouseClick( object sender, MouseEventArgs e )
		{
			try
			{
				UIEventLogger.LogUIEvent( "sender: " + sender.ToBEoptString( ) + e.ToBEoptString( ) );

				if( e.Button == MouseButtons.Right )
				{
					BEoptEfficiencyCostsChartControl chart = ( BEoptEfficiencyCostsChartControl ) this.Parent;
					chart.ShowContextMenu( this, e.X, e.Y );
				}
			}
			catch( Exception ex )
			{
				ErrorDisplayForm.ShowError( ex );
			}
		}

		#endregion

		#region Members
		/// <summary>
		/// The width runs from the given left edge to the chart's right edge; for example, a chart
		/// 800 wide and loc.X 120 give 680.
		/// </summary>
		internal void LayoutView( Point loc, Int32 footer_height )
		{
			this.Left = loc.X;
			this.Top = loc.Y;

			BEoptEfficiencyCostsChartControl chart = ( BEoptEfficiencyCostsChartControl ) this.Parent;
			this.Width = chart.Bounds.Width - this.Left;
			this.Height = footer_height;

			if( _beoptCase == null )
				return;

			InitializeView( _beoptCase );
		}

		internal void InitializeView( BEoptCase beoptCase )
		{
			_beoptCase = beoptCase;
			_numSelected = _beoptCase.NumberOfSelectedOutputPoints;
			SetControlState( );
		}

		internal void UpdateView( )
		{
			if( _beoptCase == null )
				return;

			SetControlState( );
		}

		private void SetControlState( )
		{
			OutputPoint op;
			double total, refTotal;

			_numSelected = _beoptCase.NumberOfSelectedOutputPoints;
			// Disposing a child removes it from this Controls collection, so disposing index 0
			// again and again empties it.
			while( this.Controls.Count > 0 )
				this.Controls[ 0 ].Dispose( );
			this.Controls.Clear( );

			switch( _numSelected )
			{
				// With one selection the total is the selected point's total minus the reference
				// building's, but refTotal stays 0 unless incremental costs are on; for example,
				// 12,500 selected and 10,000 reference show 2,500.
				case 1:
					total = 0;
					refTotal = 0;
					for( int i = 0; i < _beoptCase.OutputPoints.Count; i++ )
					{
						if( _beoptCase.OutputPoints[ i ].IsSelected )
							total = _beoptCase.OutputPoints[ i ].GetOptionsTotal( _beoptCase.OptionsMetric );
						if( _beoptCase.OutputPoints[ i ].IsRefBldg && _beoptCase.OptionsUseIncrementalCosts )
							refTotal = _beoptCase.OutputPoints[ i ].GetOptionsTotal( _beoptCase.OptionsMetric );
					}
					total -= refTotal;
					// A negative total is shown as "-" in front of the formatted magnitude
					// (currency format, no decimals), so the sign always comes first.
					if( total < 0 )
						AddOutputPoint( "-" + string.Format( "{0:C0}", -total ) );
					else
						AddOutputPoint( string.Format( "{0:C0}", total ) );
					break;
				// With two selections the shown value is second minus first; when incremental
				// costs are off total1 stays 0 and the second point's raw total is shown; for
				// example, 8,000 and 11,000 give 3,000.
				case 2:
					double total1, total2;
					total1 = 0;
					total2 = 0;
					for( int i = 0; i < _beoptCase.OutputPoints.Count; i++ )
					{
						if( _beoptCase.OutputPoints[ i ].IsSecondPoint )
							total2 = _beoptCase.OutputPoints[ i ].GetOptionsTotal( _beoptCase.OptionsMetric );
						if( _beoptCase.OutputPoints[ i ].IsFirstPoint && _beoptCase.OptionsUseIncrementalCosts )
							total1 = _beoptCase.OutputPoints[ i ].GetOptionsTotal( _beoptCase.OptionsMetric );
					}
					total = total2 - total1;
					if( total < 0 )
						AddOutputPoint( "-" + string.Format( "{0:C0}", -total ) );
					else
						AddOutputPoint( string.Format( "{0:C0}", total ) );
					break;
				// Any other count, zero included, shows each selected point's energy X value with
				// one decimal and a percent sign; for example, 42.16 becomes "42.2%".
				default:
					for( int i = 0; i < _beoptCase.OutputPoints.Count; i++ )
					{
						op = _beoptCase.OutputPoints[ i ];
						if( op.IsSelected )
						{
							double energy;
							energy = op.X( _beoptCase.OptionsCostEnergyXMetric );
							AddOutputPoints( string.Format( "{0:0.0}", energy ) + "%" );
						}
					}
					break;
			}
			_outputPointCount = 0;
		}

		/// <summary>
		/// The scroll X is added to each child's current left rather than setting an absolute
		/// position, so every call shifts the labels again; Y is left as it is.
		/// </summary>
		public void UpdatePositions( Point autoScrollPosition )
		{
			foreach( Control c in this.Controls )
			{
				Point loc = new Point( c.Location.X + autoScrollPosition.X, c.Location.Y );
				c.Location = loc;
			}
		}

		/// <summary>
		/// Builds four labels: the right-aligned value ending at FooterTotalValuePosition, the
		/// caption starting at FooterTotalLabelPosition, and two underscore rules drawn above them.
		/// </summary>
		private void AddOutputPoint( string text )
		{
			BEoptEfficiencyCostsChartControl chart = ( BEoptEfficiencyCostsChartControl ) this.Parent;
			Graphics g = this.CreateGraphics( );

			//Add tally text
			Label tallyLabel = new Label( );
			tallyLabel.Text = text;
			SizeF textSize = g.MeasureString( text, this.Font );
			// The measured width is rounded so the value's right edge lands on the chart position;
			// for example, 52.5 becomes 53 and Left is position minus 53.
			tallyLabel.Width = ( int ) Math.Round( ( double ) textSize.Width, MidpointRounding.AwayFromZero );
			tallyLabel.TextAlign = ContentAlignment.TopRight;
			SetDefaults( ref tallyLabel );
			tallyLabel.Left = chart.FooterTotalValuePosition - tallyLabel.Width;
			this.Controls.Add( tallyLabel );

			//Add label text
			Label formattedLabel = new Label( );
			if( _beoptCase.OptionsUseIncrementalCosts )
				formattedLabel.Text = "Total Incremental " + OutputOptionsMetric.GetMetricFromEnum( _beoptCase.OptionsMetric ).DisplayName;
			else
				formattedLabel.Text = "Total " + OutputOptionsMetric.GetMetricFromEnum( _beoptCase.OptionsMetric ).DisplayName;
			formattedLabel.TextAlign = ContentAlignment.TopLeft;
			SetDefaults( ref formattedLabel );
			formattedLabel.Left = chart.FooterTotalLabelPosition;
			this.Controls.Add( formattedLabel );

			Label tallyLine = new Label( );
			tallyLine.Text = "________";
			Label labelLine = new Label( );
			labelLine.Text = "____________________________________________";

			// Top -5 raises the underscore rules so they appear as lines above the value and
			// caption text at _TOP.
			tallyLine.Top = -5;
			labelLine.Top = -5;

			textSize = g.MeasureString( tallyLine.Text, this.Font );
			tallyLine.Width = ( int ) Math.Round( ( double ) textSize.Width, MidpointRounding.AwayFromZero );
			tallyLine.TextAlign = ContentAlignment.TopRight;

			// The rule starts 5 pixels to the right of where a right-aligned label of its own
			// width would start.
			tallyLine.Left = chart.FooterTotalValuePosition - tallyLine.Width + 5;
			tallyLine.AutoSize = true;
			labelLine.Left = formattedLabel.Left;
			labelLine.TextAlign = ContentAlignment.TopLeft;
			labelLine.AutoSize = true;

			this.Controls.Add( tallyLine );
			this.Controls.Add( labelLine );
		}

		private void AddOutputPoints( string text )
		{
			Label label = new Label( );
			label.Text = text;
			label.TextAlign = ContentAlignment.MiddleCenter;
			SetDefaults( ref label );
			DetermineHorizontalPlacement( label );
			this.Controls.Add( label );
			_outputPointCount++;
		}

		private void SetDefaults( ref Label control )
		{
			control.Top = _TOP;
			control.Height = _SEP_FOOTER_CONTROL_MAX_HEIGHT;
			control.AutoSize = true;
		}

		/// <summary>
		/// Centers the label's left edge in its column by integer math; for example, column width
		/// 60 and the third label (count 2) give 120 + 30 = 150.
		/// </summary>
		private void DetermineHorizontalPlacement( Label control )
		{
			Int32 dotDistance = ( this.Parent as BEoptEfficiencyCostsChartControl ).ColumnWidth( );
			control.Left = _outputPointCount * dotDistance + ( dotDistance / 2 );
		}

		/// <summary>
		/// Paints every child into a white bitmap the size of this control, each at its own
		/// location.
		/// </summary>
		internal Bitmap ExportImage( )
		{
			int width = this.Width;
			int height = this.Height;

			_bmpBuffer = new Bitmap( width, height );
			Graphics gExport = Graphics.FromImage( _bmpBuffer );
			gExport.Clear( Color.White );

			for( int i = 0; i < this.Controls.Count; i++ )
			{
				Point loc = this.Controls[ i ].Location;
				// Negative coordinates are clamped to 0, so the rules at Top -5 and labels
				// scrolled off to the left still draw at the edge.
				if( loc.X < 0 ) loc.X = 0;
				if( loc.Y < 0 ) loc.Y = 0;
				Rectangle ctrl = new Rectangle( loc.X, loc.Y, this.Controls[ i ].DisplayRectangle.Width, this.Controls[ i ].DisplayRectangle.Height );
				this.Controls[ i ].DrawToBitmap( _bmpBuffer, ctrl );
			}
			return _bmpBuffer;
		}

		#endregion

		#region Windows Form Designer generated code

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose( );
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent( )
		{
			this.SuspendLayout( );
			this.AutoScaleMode = AutoScaleMode.Inherit;
			this.BackColor = System.Drawing.SystemColors.Window;
			this.DoubleBuffered = true;
			this.Disposed += new EventHandler( this.ScenarioFooter_Disposed );
			this.Name = "ScenarioFooter";
			this.Size = new System.Drawing.Size( 500, 100 );
			this.ResumeLayout( false );

		}
		#endregion
		#endregion
	}
}
