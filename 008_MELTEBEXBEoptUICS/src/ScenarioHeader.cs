/*
 * Shows a row of radio buttons above the chart, one for each selected output point, unless the
 * case has exactly one or two selected points, in which case the row stays empty. Each button
 * keeps its OutputPoint in Tag and shows its name and currency total, minus the reference point's
 * total when incremental costs are on. Checking a button makes only its point active and tells the
 * DefaultChartView two parents up. LayoutView, InitializeView and UpdateView each clear the
 * buttons and rebuild them; UpdatePositions shifts them for scrolling and ExportImage paints them
 * into a bitmap.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;


namespace MELTEBEX.BEopt.UICS
{
	public class ScenarioHeader : UserControl
	{
		/// <summary>
		/// One ToolTip shared by all buttons; ClearOutputPoints unregisters each button from it
		/// before disposing the button.
		/// </summary>
		private readonly ToolTip _tooltip = new ToolTip( );

		#region Declarations
		private BEoptCase _beoptCase;
		private Bitmap _bmpBuffer;
		private const int _TOP = 5;
		/// <summary>
		/// Column index of the next button; it is set back to 0 after each rebuild.
		/// </summary>
		private int _outputPointCount;
		#endregion

		public ScenarioHeader( )
		{
			InitializeComponent( );
			try
			{
				//Add event handlers
				this.MouseClick += new MouseEventHandler( this.ScenarioHeader_MouseClick );

			}
			catch( Exception ex )
			{
				ErrorDisplayForm.ShowError( ex );
			}
		}

		#region Event Handling
		private void ScenarioHeader_Disposed( object sender, EventArgs e )
		{
			_beoptCase = null;
		}

		private void ScenarioHeader_MouseClick( object sender, MouseEventArgs e )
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

		/// <summary>
		/// CheckedChanged fires for the button losing its check as well as for the one gaining it,
		/// so the early return sends the notification only once per change.
		/// </summary>
		private void ScenarioHeader_CheckedChanged( object sender, EventArgs e )
		{
			try
			{
				UIEventLogger.LogUIEvent( "sender: " + sender.ToBEoptString( ) );

				RadioButton btn = ( RadioButton ) sender;
				//If the button is not checked then don't bother updating
				if( !btn.Checked )
					return;

				// Every child is expected to be a button built by AddOutputPoint with an
				// OutputPoint in Tag; all are made inactive before the checked one is set active.
				foreach( var c in this.Controls )
				{
					( ( OutputPoint ) ( ( Control ) c ).Tag ).IsActive = false;
				}

				( ( OutputPoint ) ( btn.Tag ) ).IsActive = true;

				( ( DefaultChartView ) ( this.Parent.Parent ) ).OnSelectedOutputPointsChanged( this, new SelectedOutputPointsChangedEventArgs( ) );
			}
			catch( Exception ex )
			{
				ErrorDisplayForm.ShowError( ex );
			}
		}
		#endregion

		#region Members
		/// <summary>
		/// Pinned to the top of the chart, stretching from left to the chart's right edge.
		/// </summary>
		internal void LayoutView( int left, Int32 header_height )
		{
			this.Top = 0;
			this.Left = left;
			
			BEoptEfficiencyCostsChartControl chart = ( BEoptEfficiencyCostsChartControl ) this.Parent;
			this.Width = chart.Bounds.Width - this.Left;
			this.Height = header_height;

			if( _beoptCase == null )
				return;

			InitializeView( _beoptCase );
		}

		internal void InitializeView( BEoptCase beoptCase )
		{
			_beoptCase = beoptCase;
			// Only InitializeView sets the white background; UpdateView leaves the color alone.
			this.BackColor = Color.White;
			ClearOutputPoints( );
			switch( _beoptCase.NumberOfSelectedOutputPoints )
			{
				case 1:
				case 2:
					return;
				default:
					for( int i = 0; i < _beoptCase.OutputPoints.Count; i++ )
					{
						if( _beoptCase.OutputPoints[ i ].IsSelected )
						{
							AddOutputPoint( _beoptCase.OutputPoints[ i ], _beoptCase.OutputPoints[ i ].IsActive );
						}
					}
					break;
			}
			_outputPointCount = 0;
		}

		/// <summary>
		/// Buttons are cleared before the null check, so the header is emptied even when no case is
		/// held.
		/// </summary>
		internal void UpdateView( )
		{
			ClearOutputPoints( );
			if( _beoptCase == null )
				return;

			switch( _beoptCase.NumberOfSelectedOutputPoints )
			{
				case 1:
				case 2:
					return;
				default:
					for( int i = 0; i < _beoptCase.OutputPoints.Count; i++ )
					{
						if( _beoptCase.OutputPoints[ i ].IsSelected )
						{
							AddOutputPoint( _beoptCase.OutputPoints[ i ], _beoptCase.OutputPoints[ i ].IsActive );
						}
					}
					break;
			}
			_outputPointCount = 0;
		}

		/// <summary>
		/// Children are copied to an array and the collection cleared first, so disposal never
		/// walks a collection that is changing.
		/// </summary>
		private void ClearOutputPoints( )
		{
			Control[ ] old = new Control[ this.Controls.Count ];
			this.Controls.CopyTo( old, 0 );
			this.Controls.Clear( );
			foreach( Control c in old )
			{
				_tooltip.SetToolTip( c, null );
				c.Dispose( );
			}
		}

		public void UpdatePositions( Point autoScrollPosition )
		{
			foreach( Control c in this.Controls )
			{
				Point loc = new Point( c.Location.X + autoScrollPosition.X, c.Location.Y );
				c.Location = loc;
			}
		}

		private void AddOutputPoint( OutputPoint outputPoint, Boolean isActive )
		{
			//Output Points
			RadioButton control = new RadioButton( );
			control.CheckAlign = ContentAlignment.TopCenter;
			control.TextAlign = ContentAlignment.MiddleCenter;
			control.Tag = outputPoint; //set the tag to the OutputPoint object in order to access it later
			double total;
			total = outputPoint.GetOptionsTotal( _beoptCase.OptionsMetric );
			// With incremental costs the reference point's total is subtracted; for example,
			// 15,000 minus 10,000 shows the name, a line break and 5,000 in currency format in
			// parentheses.
			if( _beoptCase.OptionsUseIncrementalCosts )
				total -= _beoptCase.RefOutputPoint.GetOptionsTotal( _beoptCase.OptionsMetric );

			if( total < 0 )
				control.Text = outputPoint.Name + "\r(-" + string.Format( "{0:C0}", ( -total ) ) + ")";
			else
				control.Text = outputPoint.Name + "\r(" + string.Format( "{0:C0}", total ) + ")";
			_tooltip.SetToolTip( control, control.Text );
			SetDefaults( control, isActive );
			DetermineHorizontalPlacement( control );
			this.Controls.Add( control );
			// Removing the handler before adding it keeps one subscription per button.
			control.CheckedChanged -= new EventHandler( this.ScenarioHeader_CheckedChanged );
			control.CheckedChanged += new EventHandler( this.ScenarioHeader_CheckedChanged );
			_outputPointCount++;
		}

		private void SetDefaults( RadioButton control, Boolean isActive )
		{
			// Checked is set here before AddOutputPoint attaches the handler, so setting the first
			// state sends no notification.
			control.Checked = isActive;
			control.Top = _TOP;
			// The button fills the header's height below the _TOP offset.
			control.Height = this.Bounds.Height - _TOP;

        }

		private void DetermineHorizontalPlacement( RadioButton control )
		{
			BEoptEfficiencyCostsChartControl chart = ( BEoptEfficiencyCostsChartControl ) this.Parent;
			Int32 colWidth = chart.ColumnWidth( );
			control.Width = chart.ColumnWidth();
			// Width equals column width, so the centering term is zero and Left is column width
			// times index; for example, 60 and index 3 give 180.
			control.Left = ( colWidth * _outputPointCount ) + ( colWidth / 2 - control.Width / 2 );
		}

		/// <summary>
		/// Like the footer export, but without clamping, so a control at a negative location is
		/// drawn partly outside the bitmap.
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
			this.Disposed += new EventHandler( this.ScenarioHeader_Disposed );
			this.Name = "ScenarioHeader";
			this.Size = new System.Drawing.Size( 500, 100 );
			this.ResumeLayout( false );

		}
		#endregion
		#endregion

	}
}
