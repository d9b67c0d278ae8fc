/*
 * Provides a WinForms control for editing a custom rate: twelve colored period labels, each paired
 * with a tier schedule panel, plus weekday and weekend schedule grids. The constructor pairs each
 * label with its panel and gives each panel its period number and the label's color. It gives both
 * grids the same number-to-color map, selects period 1, then subscribes to grid changes. Whenever
 * either grid reports a schedule, the control enables only the panels whose period appears
 * somewhere in either schedule. MapValues, SaveValues and SetReadOnly pass the same call on to
 * both grids and all twelve panels.
 */
namespace MELTEBEX.BEopt.UICS
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	public class CustomRateTabControl : UserControl
	{
		/// <summary>
		/// Set by SelectPeriod(Label) to the number of the label it makes bold and bordered.
		/// </summary>
		public int SelectedPeriodNum;
		/// <summary>
		/// Last schedule each grid reported; null until that grid raises ScheduleChanged, and a
		/// null schedule contributes no periods.
		/// </summary>
		IList<IList<int>> weekdayschedule, weekendschedule;
		/// <summary>
		/// Each key's designer name yields its period number, so this map ties a number and a color
		/// to the panel that edits that period.
		/// </summary>
		private readonly IDictionary<Label,PeriodTierSchedule> _periodControls = new Dictionary<Label, PeriodTierSchedule>();
		private readonly IList<Label> _tierlabels = new List<Label>();

		public CustomRateTabControl(Font parentFont)
		{
			this.Font = parentFont;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this._tierlabels.Add(this.lblTier1);
			this._tierlabels.Add(this.lblTier2);
			this._tierlabels.Add(this.lblTier3);
			this._tierlabels.Add(this.lblTier4);
			this._tierlabels.Add(this.lblTier5);
			this._tierlabels.Add(this.lblTier6);

			this._periodControls.Add(this.lblPeriod1, this.periodTierSchedule1);
			this._periodControls.Add(this.lblPeriod2, this.periodTierSchedule2);
			this._periodControls.Add(this.lblPeriod3, this.periodTierSchedule3);
			this._periodControls.Add(this.lblPeriod4, this.periodTierSchedule4);
			this._periodControls.Add(this.lblPeriod5, this.periodTierSchedule5);
			this._periodControls.Add(this.lblPeriod6, this.periodTierSchedule6);
			this._periodControls.Add(this.lblPeriod7, this.periodTierSchedule7);
			this._periodControls.Add(this.lblPeriod8, this.periodTierSchedule8);
			this._periodControls.Add(this.lblPeriod9, this.periodTierSchedule9);
			this._periodControls.Add(this.lblPeriod10, this.periodTierSchedule10);
			this._periodControls.Add(this.lblPeriod11, this.periodTierSchedule11);
			this._periodControls.Add(this.lblPeriod12, this.periodTierSchedule12);

			foreach (Label l in this._periodControls.Keys)
			{
				// The panel gets the label's BackColor, so a period shows one color on its label,
				// its panel and both grids.
				this._periodControls[l].SetPeriodNumberAndColor(this.GetPeriodNumFromLabel(l), l.BackColor);
			}

			// true marks the weekday grid and false the weekend grid.
			this.periodWeekdaySchedule.SetDayType(true);
			this.periodWeekendSchedule.SetDayType(false);

            IDictionary<int, System.Drawing.Color> colors = new Dictionary<int, System.Drawing.Color>();
			foreach (Label l in this._periodControls.Keys)
			{
				colors.Add(this.GetPeriodNumFromLabel(l), l.BackColor);
			}
			this.periodWeekdaySchedule.SetColors(colors);
			this.periodWeekendSchedule.SetColors(colors);
			
			this.SelectPeriod(this.lblPeriod1);

			// Removing before adding leaves exactly one subscription from this instance.
			this.periodWeekdaySchedule.ScheduleChanged -= new PeriodDaySchedule.ScheduleChangedDelegate(this.PeriodWeekdaySchedule_ScheduleChanged);
			this.periodWeekdaySchedule.ScheduleChanged += new PeriodDaySchedule.ScheduleChangedDelegate(this.PeriodWeekdaySchedule_ScheduleChanged);

			this.periodWeekendSchedule.ScheduleChanged -= new PeriodDaySchedule.ScheduleChangedDelegate(this.PeriodWeekendSchedule_ScheduleChanged);
			this.periodWeekendSchedule.ScheduleChanged += new PeriodDaySchedule.ScheduleChangedDelegate(this.PeriodWeekendSchedule_ScheduleChanged);
		}

		private void PeriodWeekendSchedule_ScheduleChanged(IList<IList<int>> schedule)
		{
			this.weekendschedule = schedule;
			this.HandleScheduleChanged();
		}

		private void PeriodWeekdaySchedule_ScheduleChanged(IList<IList<int>> schedule)
		{
			this.weekdayschedule = schedule;
			this.HandleScheduleChanged();
		}

		/// <summary>
		/// Grid entries are zero-based period indexes, so the period number is shifted down by one:
		/// lblPeriod3 gives 3 and is enabled if any inner list of either schedule contains 2. A
		/// period used only on weekends still counts as enabled.
		/// </summary>
		private void HandleScheduleChanged()
		{
			foreach (Label l in this._periodControls.Keys)
			{
				int periodnum = this.GetPeriodNumFromLabel(l);
				bool enabled = false;
				if (this.weekdayschedule != null)
				{
				    foreach (IList<int> months in this.weekdayschedule)
				    {
				        if (months.Contains(periodnum-1))
				        {
				            enabled = true;
				        }
				    }
				}
				if (this.weekendschedule != null)
				{
				    foreach (IList<int> months in this.weekendschedule)
				    {
				        if (months.Contains(periodnum-1))
				        {
				            enabled = true;
				        }
				    }
				}
				this._periodControls[l].SetEnabled(enabled);				
			}
		}

		internal void MapValues()
		{
			this.periodWeekdaySchedule.MapValues();
			this.periodWeekendSchedule.MapValues();
			foreach (PeriodTierSchedule p in this._periodControls.Values)
			{
				p.MapValues();
			}
		}

		/// <summary>
		/// The grids save first; the energy-rate structure is then cleared before the panels save.
		/// The loop stops at the first panel whose SaveValues returns false, so later panels are
		/// not saved and false is returned.
		/// </summary>
		internal bool SaveValues()
		{
			this.periodWeekdaySchedule.SaveValues();
			this.periodWeekendSchedule.SaveValues();

            // The ?. skips the clear when the structure is null, but items must have at least one
            // entry.
            CustomRateEditor.utilityRate.Rate.items[0].energyratestructure?.Clear();
			foreach (PeriodTierSchedule p in this._periodControls.Values)
			{
				if (!p.SaveValues())
					return false;
			}
			return true;
		}

		internal void SetReadOnly()
		{
			this.periodWeekdaySchedule.SetReadOnly();
			this.periodWeekendSchedule.SetReadOnly();
			foreach (PeriodTierSchedule p in this._periodControls.Values)
			{
				p.SetReadOnly();
			}
		}

		/// <summary>
		/// A number with no matching label leaves the selection and SelectedPeriodNum unchanged.
		/// </summary>
		public void SelectPeriod(int periodnum)
		{
			foreach (Label l in this._periodControls.Keys)
			{
				if (this.GetPeriodNumFromLabel(l) == periodnum)
				{
					this.SelectPeriod(l);
					return;
				}
			}
		}

		/// <summary>
		/// Labels are matched by Text rather than by reference; the texts "1" to "12" are distinct,
		/// so exactly one label is bolded and the others are reset to regular.
		/// </summary>
		private void SelectPeriod(Label lbl)
		{
			foreach (Label l in this._periodControls.Keys)
			{
				if (l.Text == lbl.Text)
				{
					l.Font = new Font(l.Font, FontStyle.Bold);
					l.BorderStyle = BorderStyle.FixedSingle;
					this.SelectedPeriodNum = this.GetPeriodNumFromLabel(l);
				}
				else
				{
					l.Font = new Font(l.Font, FontStyle.Regular);
					l.BorderStyle = BorderStyle.None;
				}
			}
		}

		public delegate void SelectedPeriodChangedDelegate(int periodnum);

		/// <summary>
		/// Any failure, including a sender that is not a Label, is shown in the error form instead
		/// of propagating out of the click.
		/// </summary>
		private void LblPeriod_Click(object sender, EventArgs e)
		{
			try
			{
				Label lbl = (Label)sender;
				this.SelectPeriod(lbl);
			}
			catch (Exception ex)
			{
				BEoptCommon.ErrorDisplayForm.ShowError(ex);
			}
		}

		/// <summary>
		/// Relies on the designer name pattern: "lblPeriod12" becomes "12" and then 12; a label
		/// whose name does not end in digits makes int.Parse throw.
		/// </summary>
		private int GetPeriodNumFromLabel(Label l)
		{
			return int.Parse(l.Name.Replace("lblPeriod",""));
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Contained components are released only on an explicit Dispose, not from
			// finalization.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblTier6 = new System.Windows.Forms.Label();
			this.lblTier5 = new System.Windows.Forms.Label();
			this.lblTier4 = new System.Windows.Forms.Label();
			this.lblTier3 = new System.Windows.Forms.Label();
			this.lblTier2 = new System.Windows.Forms.Label();
			this.lblTier1 = new System.Windows.Forms.Label();
			this.lblWeekend = new System.Windows.Forms.Label();
			this.lblWeekday = new System.Windows.Forms.Label();
			this.lblPeriod1 = new System.Windows.Forms.Label();
			this.lblPeriod2 = new System.Windows.Forms.Label();
			this.lblPeriod3 = new System.Windows.Forms.Label();
			this.lblPeriod4 = new System.Windows.Forms.Label();
			this.lblPeriod5 = new System.Windows.Forms.Label();
			this.lblPeriod6 = new System.Windows.Forms.Label();
			this.lblPeriod7 = new System.Windows.Forms.Label();
			this.lblPeriod8 = new System.Windows.Forms.Label();
			this.lblPeriod9 = new System.Windows.Forms.Label();
			this.lblPeriod10 = new System.Windows.Forms.Label();
			this.lblPeriod11 = new System.Windows.Forms.Label();
			this.lblPeriod12 = new System.Windows.Forms.Label();
			this.lblPeriods = new System.Windows.Forms.Label();
			this.periodTierSchedule12 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule11 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule10 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule9 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule8 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule7 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule6 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule5 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule4 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule3 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule2 = new PeriodTierSchedule(this.Font);
			this.periodTierSchedule1 = new PeriodTierSchedule(this.Font);
			this.periodWeekendSchedule = new PeriodDaySchedule(this.Font);
			this.periodWeekdaySchedule = new PeriodDaySchedule(this.Font);
			this.SuspendLayout();
			// 
			// lblTier6
			// 
			this.lblTier6.AutoSize = true;
			this.lblTier6.Font = this.Font;
			this.lblTier6.Location = new System.Drawing.Point(57, 435);
			this.lblTier6.Name = "lblTier6";
			this.lblTier6.Size = new System.Drawing.Size(27, 12);
			this.lblTier6.TabIndex = 34;
			this.lblTier6.Text = "Tier 6";
			// 
			// lblTier5
			// 
			this.lblTier5.AutoSize = true;
			this.lblTier5.Font = this.Font;
			this.lblTier5.Location = new System.Drawing.Point(57, 413);
			this.lblTier5.Name = "lblTier5";
			this.lblTier5.Size = new System.Drawing.Size(27, 12);
			this.lblTier5.TabIndex = 33;
			this.lblTier5.Text = "Tier 5";
			// 
			// lblTier4
			// 
			this.lblTier4.AutoSize = true;
			this.lblTier4.Font = this.Font;
			this.lblTier4.Location = new System.Drawing.Point(57, 391);
			this.lblTier4.Name = "lblTier4";
			this.lblTier4.Size = new System.Drawing.Size(27, 12);
			this.lblTier4.TabIndex = 32;
			this.lblTier4.Text = "Tier 4";
			// 
			// lblTier3
			// 
			this.lblTier3.AutoSize = true;
			this.lblTier3.Font = this.Font;
			this.lblTier3.Location = new System.Drawing.Point(57, 369);
			this.lblTier3.Name = "lblTier3";
			this.lblTier3.Size = new System.Drawing.Size(27, 12);
			this.lblTier3.TabIndex = 31;
			this.lblTier3.Text = "Tier 3";
			// 
			// lblTier2
			// 
			this.lblTier2.AutoSize = true;
			this.lblTier2.Font = this.Font;
			this.lblTier2.Location = new System.Drawing.Point(57, 347);
			this.lblTier2.Name = "lblTier2";
			this.lblTier2.Size = new System.Drawing.Size(27, 12);
			this.lblTier2.TabIndex = 30;
			this.lblTier2.Text = "Tier 2";
			// 
			// lblTier1
			// 
			this.lblTier1.AutoSize = true;
			this.lblTier1.Font = this.Font;
			this.lblTier1.Location = new System.Drawing.Point(57, 325);
			this.lblTier1.Name = "lblTier1";
			this.lblTier1.Size = new System.Drawing.Size(27, 12);
			this.lblTier1.TabIndex = 29;
			this.lblTier1.Text = "Tier 1";
			// 
			// lblWeekend
			// 
			this.lblWeekend.AutoSize = true;
			this.lblWeekend.Font = new System.Drawing.Font(this.Font.FontFamily, this.Font.Size, System.Drawing.FontStyle.Bold);
			this.lblWeekend.Location = new System.Drawing.Point(536, 13);
			this.lblWeekend.Name = "lblWeekend";
			this.lblWeekend.Size = new System.Drawing.Size(61, 13);
			this.lblWeekend.TabIndex = 19;
			this.lblWeekend.Text = "Weekend";
			// 
			// lblWeekday
			// 
			this.lblWeekday.AutoSize = true;
			this.lblWeekday.Font = new System.Drawing.Font(this.Font.FontFamily, this.Font.Size, System.Drawing.FontStyle.Bold);
			this.lblWeekday.Location = new System.Drawing.Point(118, 13);
			this.lblWeekday.Name = "lblWeekday";
			this.lblWeekday.Size = new System.Drawing.Size(60, 13);
			this.lblWeekday.TabIndex = 18;
			this.lblWeekday.Text = "Weekday";
			// 
			// lblPeriod1
			// 
			this.lblPeriod1.BackColor = System.Drawing.Color.LightGreen;
			this.lblPeriod1.Font = this.Font;
			this.lblPeriod1.Location = new System.Drawing.Point(19, 51);
			this.lblPeriod1.Name = "lblPeriod1";
			this.lblPeriod1.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod1.TabIndex = 35;
			this.lblPeriod1.Text = "1";
			this.lblPeriod1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod1.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod2
			// 
			this.lblPeriod2.BackColor = System.Drawing.Color.FromArgb(128, 128, 255);
			this.lblPeriod2.Font = this.Font;
			this.lblPeriod2.Location = new System.Drawing.Point(19, 69);
			this.lblPeriod2.Name = "lblPeriod2";
			this.lblPeriod2.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod2.TabIndex = 35;
			this.lblPeriod2.Text = "2";
			this.lblPeriod2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod2.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod3
			// 
			this.lblPeriod3.BackColor = System.Drawing.Color.FromArgb(255, 192, 128);
			this.lblPeriod3.Font = this.Font;
			this.lblPeriod3.Location = new System.Drawing.Point(19, 87);
			this.lblPeriod3.Name = "lblPeriod3";
			this.lblPeriod3.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod3.TabIndex = 35;
			this.lblPeriod3.Text = "3";
			this.lblPeriod3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod3.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod4
			// 
			this.lblPeriod4.BackColor = System.Drawing.Color.FromArgb(255, 128, 128);
			this.lblPeriod4.Font = this.Font;
			this.lblPeriod4.Location = new System.Drawing.Point(19, 105);
			this.lblPeriod4.Name = "lblPeriod4";
			this.lblPeriod4.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod4.TabIndex = 35;
			this.lblPeriod4.Text = "4";
			this.lblPeriod4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod4.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod5
			// 
			this.lblPeriod5.BackColor = System.Drawing.Color.DarkKhaki;
			this.lblPeriod5.Font = this.Font;
			this.lblPeriod5.Location = new System.Drawing.Point(19, 123);
			this.lblPeriod5.Name = "lblPeriod5";
			this.lblPeriod5.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod5.TabIndex = 35;
			this.lblPeriod5.Text = "5";
			this.lblPeriod5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod5.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod6
			// 
			this.lblPeriod6.BackColor = System.Drawing.Color.Plum;
			this.lblPeriod6.Font = this.Font;
			this.lblPeriod6.Location = new System.Drawing.Point(19, 141);
			this.lblPeriod6.Name = "lblPeriod6";
			this.lblPeriod6.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod6.TabIndex = 35;
			this.lblPeriod6.Text = "6";
			this.lblPeriod6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod6.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod7
			// 
			this.lblPeriod7.BackColor = System.Drawing.Color.SkyBlue;
			this.lblPeriod7.Font = this.Font;
			this.lblPeriod7.Location = new System.Drawing.Point(50, 51);
			this.lblPeriod7.Name = "lblPeriod7";
			this.lblPeriod7.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod7.TabIndex = 35;
			this.lblPeriod7.Text = "7";
			this.lblPeriod7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod7.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod8
			// 
			this.lblPeriod8.BackColor = System.Drawing.Color.FromArgb(255, 255, 128);
			this.lblPeriod8.Font = this.Font;
			this.lblPeriod8.Location = new System.Drawing.Point(50, 69);
			this.lblPeriod8.Name = "lblPeriod8";
			this.lblPeriod8.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod8.TabIndex = 35;
			this.lblPeriod8.Text = "8";
			this.lblPeriod8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod8.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod9
			// 
			this.lblPeriod9.BackColor = System.Drawing.Color.Bisque;
			this.lblPeriod9.Font = this.Font;
			this.lblPeriod9.Location = new System.Drawing.Point(50, 87);
			this.lblPeriod9.Name = "lblPeriod9";
			this.lblPeriod9.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod9.TabIndex = 35;
			this.lblPeriod9.Text = "9";
			this.lblPeriod9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod9.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod10
			// 
			this.lblPeriod10.BackColor = System.Drawing.Color.SlateGray;
			this.lblPeriod10.Font = this.Font;
			this.lblPeriod10.Location = new System.Drawing.Point(50, 105);
			this.lblPeriod10.Name = "lblPeriod10";
			this.lblPeriod10.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod10.TabIndex = 35;
			this.lblPeriod10.Text = "10";
			this.lblPeriod10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod10.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod11
			// 
			this.lblPeriod11.BackColor = System.Drawing.Color.MediumPurple;
			this.lblPeriod11.Font = this.Font;
			this.lblPeriod11.Location = new System.Drawing.Point(50, 123);
			this.lblPeriod11.Name = "lblPeriod11";
			this.lblPeriod11.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod11.TabIndex = 35;
			this.lblPeriod11.Text = "11";
			this.lblPeriod11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod11.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriod12
			// 
			this.lblPeriod12.BackColor = System.Drawing.Color.Peru;
			this.lblPeriod12.Font = this.Font;
			this.lblPeriod12.Location = new System.Drawing.Point(50, 141);
			this.lblPeriod12.Name = "lblPeriod12";
			this.lblPeriod12.Size = new System.Drawing.Size(25, 17);
			this.lblPeriod12.TabIndex = 35;
			this.lblPeriod12.Text = "12";
			this.lblPeriod12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblPeriod12.Click += new System.EventHandler(this.LblPeriod_Click);
			// 
			// lblPeriods
			// 
			this.lblPeriods.Font = new System.Drawing.Font(this.Font.FontFamily, this.Font.Size, System.Drawing.FontStyle.Underline);
			this.lblPeriods.Location = new System.Drawing.Point(19, 29);
			this.lblPeriods.Name = "lblPeriods";
			this.lblPeriods.Size = new System.Drawing.Size(52, 13);
			this.lblPeriods.TabIndex = 36;
			this.lblPeriods.Text = "Periods";
			this.lblPeriods.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// periodTierSchedule12
			// 
			this.periodTierSchedule12.Location = new System.Drawing.Point(860, 269);
			this.periodTierSchedule12.Name = "periodTierSchedule12";
			this.periodTierSchedule12.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule12.TabIndex = 27;
			// 
			// periodTierSchedule11
			// 
			this.periodTierSchedule11.Location = new System.Drawing.Point(790, 269);
			this.periodTierSchedule11.Name = "periodTierSchedule11";
			this.periodTierSchedule11.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule11.TabIndex = 27;
			// 
			// periodTierSchedule10
			// 
			this.periodTierSchedule10.Location = new System.Drawing.Point(720, 269);
			this.periodTierSchedule10.Name = "periodTierSchedule10";
			this.periodTierSchedule10.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule10.TabIndex = 27;
			// 
			// periodTierSchedule9
			// 
			this.periodTierSchedule9.Location = new System.Drawing.Point(650, 269);
			this.periodTierSchedule9.Name = "periodTierSchedule9";
			this.periodTierSchedule9.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule9.TabIndex = 27;
			// 
			// periodTierSchedule8
			// 
			this.periodTierSchedule8.Location = new System.Drawing.Point(580, 269);
			this.periodTierSchedule8.Name = "periodTierSchedule8";
			this.periodTierSchedule8.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule8.TabIndex = 26;
			// 
			// periodTierSchedule7
			// 
			this.periodTierSchedule7.Location = new System.Drawing.Point(510, 269);
			this.periodTierSchedule7.Name = "periodTierSchedule7";
			this.periodTierSchedule7.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule7.TabIndex = 28;
			// 
			// periodTierSchedule6
			// 
			this.periodTierSchedule6.Location = new System.Drawing.Point(440, 269);
			this.periodTierSchedule6.Name = "periodTierSchedule6";
			this.periodTierSchedule6.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule6.TabIndex = 25;
			// 
			// periodTierSchedule5
			// 
			this.periodTierSchedule5.Location = new System.Drawing.Point(370, 269);
			this.periodTierSchedule5.Name = "periodTierSchedule5";
			this.periodTierSchedule5.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule5.TabIndex = 24;
			// 
			// periodTierSchedule4
			// 
			this.periodTierSchedule4.Location = new System.Drawing.Point(300, 269);
			this.periodTierSchedule4.Name = "periodTierSchedule4";
			this.periodTierSchedule4.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule4.TabIndex = 23;
			// 
			// periodTierSchedule3
			// 
			this.periodTierSchedule3.Location = new System.Drawing.Point(230, 269);
			this.periodTierSchedule3.Name = "periodTierSchedule3";
			this.periodTierSchedule3.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule3.TabIndex = 22;
			// 
			// periodTierSchedule2
			// 
			this.periodTierSchedule2.Location = new System.Drawing.Point(160, 269);
			this.periodTierSchedule2.Name = "periodTierSchedule2";
			this.periodTierSchedule2.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule2.TabIndex = 21;
			// 
			// periodTierSchedule1
			// 
			this.periodTierSchedule1.Location = new System.Drawing.Point(90, 269);
			this.periodTierSchedule1.Name = "periodTierSchedule1";
			this.periodTierSchedule1.Size = new System.Drawing.Size(71, 185);
			this.periodTierSchedule1.TabIndex = 20;
			// 
			// periodWeekendSchedule
			// 
			this.periodWeekendSchedule.BackColor = System.Drawing.Color.FromArgb(224, 224, 224);
			this.periodWeekendSchedule.Location = new System.Drawing.Point(539, 29);
			this.periodWeekendSchedule.Name = "periodWeekendSchedule";
			this.periodWeekendSchedule.Size = new System.Drawing.Size(393, 210);
			this.periodWeekendSchedule.TabIndex = 17;
			// 
			// periodWeekdaySchedule
			// 
			this.periodWeekdaySchedule.BackColor = System.Drawing.Color.FromArgb(224, 224, 224);
			this.periodWeekdaySchedule.Location = new System.Drawing.Point(121, 29);
			this.periodWeekdaySchedule.Name = "periodWeekdaySchedule";
			this.periodWeekdaySchedule.Size = new System.Drawing.Size(393, 210);
			this.periodWeekdaySchedule.TabIndex = 16;
			// 
			// CustomRateTabPage
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.Controls.Add(this.lblPeriods);
			this.Controls.Add(this.lblPeriod12);
			this.Controls.Add(this.lblPeriod11);
			this.Controls.Add(this.lblPeriod10);
			this.Controls.Add(this.lblPeriod9);
			this.Controls.Add(this.lblPeriod8);
			this.Controls.Add(this.lblPeriod7);
			this.Controls.Add(this.lblPeriod6);
			this.Controls.Add(this.lblPeriod5);
			this.Controls.Add(this.lblPeriod4);
			this.Controls.Add(this.lblPeriod3);
			this.Controls.Add(this.lblPeriod2);
			this.Controls.Add(this.lblPeriod1);
			this.Controls.Add(this.lblTier6);
			this.Controls.Add(this.lblTier5);
			this.Controls.Add(this.lblTier4);
			this.Controls.Add(this.lblTier3);
			this.Controls.Add(this.lblTier2);
			this.Controls.Add(this.lblTier1);
			this.Controls.Add(this.periodTierSchedule12);
			this.Controls.Add(this.periodTierSchedule11);
			this.Controls.Add(this.periodTierSchedule10);
			this.Controls.Add(this.periodTierSchedule9);
			this.Controls.Add(this.periodTierSchedule8);
			this.Controls.Add(this.periodTierSchedule7);
			this.Controls.Add(this.periodTierSchedule6);
			this.Controls.Add(this.periodTierSchedule5);
			this.Controls.Add(this.periodTierSchedule4);
			this.Controls.Add(this.periodTierSchedule3);
			this.Controls.Add(this.periodTierSchedule2);
			this.Controls.Add(this.periodTierSchedule1);
			this.Controls.Add(this.lblWeekend);
			this.Controls.Add(this.lblWeekday);
			this.Controls.Add(this.periodWeekendSchedule);
			this.Controls.Add(this.periodWeekdaySchedule);
			this.Name = "CustomRateTabPage";
			this.Size = new System.Drawing.Size(947, 461);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private IContainer components;
		private Label lblTier6;
		private Label lblTier5;
		private Label lblTier4;
		private Label lblTier3;
		private Label lblTier2;
		private Label lblTier1;
		private PeriodTierSchedule periodTierSchedule9;
		private PeriodTierSchedule periodTierSchedule8;
		private PeriodTierSchedule periodTierSchedule7;
		private PeriodTierSchedule periodTierSchedule6;
		private PeriodTierSchedule periodTierSchedule5;
		private PeriodTierSchedule periodTierSchedule4;
		private PeriodTierSchedule periodTierSchedule3;
		private PeriodTierSchedule periodTierSchedule2;
		private PeriodTierSchedule periodTierSchedule1;
		private Label lblWeekend;
		private Label lblWeekday;
		/// <summary>
		/// Constructor sets these to weekday (true) and weekend (false); both feed
		/// HandleScheduleChanged.
		/// </summary>
		private PeriodDaySchedule periodWeekendSchedule;
		private PeriodDaySchedule periodWeekdaySchedule;
		/// <summary>
		/// Each name must stay "lblPeriod" plus its number for GetPeriodNumFromLabel.
		/// </summary>
		private Label lblPeriod1;
		private Label lblPeriod2;
		private Label lblPeriod3;
		private Label lblPeriod4;
		private Label lblPeriod5;
		private Label lblPeriod6;
		private Label lblPeriod7;
		private Label lblPeriod8;
		private Label lblPeriod9;
		private PeriodTierSchedule periodTierSchedule10;
		private PeriodTierSchedule periodTierSchedule11;
		private PeriodTierSchedule periodTierSchedule12;
		private Label lblPeriod10;
		private Label lblPeriod11;
		private Label lblPeriod12;
		private Label lblPeriods;
	}
}
