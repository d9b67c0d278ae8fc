/*
 * Shows a dialog for editing, or only viewing, a schedule held as one comma-separated string of
 * values. The constructor maps the units text to a ScheduleUnitsType and the datatype text to the
 * layouts the user may pick. It then chooses a layout from the value count, and
 * UpdateDisplayedTabs slices the string into one ScheduleWizardTabControl per tab page. When the
 * user changes layout in cmbScheduleType, the current text is saved in _lastValues and, where a
 * pair of layouts allows it, converted to the new layout. Two combo boxes pick an option and a
 * schedule from _comparisonSchedules, and MapCompareValues lays that schedule over the same tabs
 * as comparison values. OK returns only when every tab validates, and the caller then reads the
 * result through GetScheduleText and GetSelectedTabIndex.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing;


namespace MELTEBEX.BEopt.BEoptCommon
{
    public partial class ScheduleWizardForm : Form
    {
        /// <summary>
        /// Layouts a schedule string can take. Each one is tied to a combo label and a total value
        /// count in _scheduleDictionary.
        /// </summary>
        private enum ScheduleType
        {
            Hourly, TwoHourly, Monthly, AnnualSimplified_WeekdayWeekendMonth, AnnualSimplified_DayMonth, AnnualDetailed_8760
        }

        /// <summary>
        /// Option name under which the comparison dictionary lists schedules of the option being
        /// edited. PopulateOptionComparisonCombo selects it by default, and it is the only option
        /// whose "&lt;"-prefixed entries are kept.
        /// </summary>
        private const string _currentOptionName = "Current Option";

        /// <summary>
        /// Editors in tab-page order. MapCompareValues addresses them by index and GetScheduleText
        /// joins them in this order, so the order must match the order of values in the string (for
        /// example weekday, weekend, month). UpdateDisplayedTabs rebuilds the list each time.
        /// </summary>
        private readonly IList<ScheduleWizardTabControl> _scheduleWizardTabs = new List<ScheduleWizardTabControl>();
        /// <summary>
        /// Text last shown for each layout, saved when the user switches layout. Switching back
        /// restores those edits instead of converting the values again.
        /// </summary>
        private readonly IDictionary<ScheduleType, String> _lastValues = new Dictionary<ScheduleType, String>();
        private ScheduleType _scheduleType;
        /// <summary>
        /// Combo label and total value count per layout. The counts are built from parts: 36 = 24
        /// hours + 12 months, 60 = 24 weekday + 24 weekend + 12 months, and 48 = 24 + 24. The
        /// labels are also used to map a combo selection back to a layout, so they must stay
        /// distinct.
        /// </summary>
        private readonly IDictionary<ScheduleType, Tuple<String, int>> _scheduleDictionary = new Dictionary<ScheduleType, Tuple<String, int>>()
            {
                {ScheduleType.AnnualSimplified_DayMonth, Tuple.Create("All Days + Month", 36)},
                {ScheduleType.AnnualSimplified_WeekdayWeekendMonth, Tuple.Create("Weekday/Weekend + Month", 60)},
                {ScheduleType.AnnualDetailed_8760, Tuple.Create("8760 Hourly Values", 8760)},
                {ScheduleType.Monthly, Tuple.Create("Month", 12)},
                {ScheduleType.Hourly, Tuple.Create("All Days", 24)},
                {ScheduleType.TwoHourly, Tuple.Create("Weekday/Weekend", 48)}
            };

        /// <summary>
        /// Set once in the constructor from the units text and passed to every MapValues call, for
        /// both edited and comparison values.
        /// </summary>
        private readonly ScheduleUnitsType _scheduleUnitsType;

        private readonly String _propName;
        /// <summary>
        /// Keyed by (option name, schedule name), with the comma-separated schedule as the value.
        /// When it is null, the comparison combos stay empty and hidden.
        /// </summary>
        private readonly IDictionary<Tuple<String, String>, String> _comparisonSchedules;

        public ScheduleWizardForm(Font parentFont, String value, String units, String datatype, String optionName, String propName, bool isReadOnly = false, 
            bool isViewOnly = false, String Instructions = "", Size? ForceSize = null, Point? ForceLocation = null, int? ForceSelectedTabIndex=null, 
            IDictionary<Tuple<String, String>, String> ComparisonSchedules = null)
        {

            // Assigned before InitializeComponent because the designer builds the bold banner font
            // from this.Font's family and size.
            this.Font = parentFont;

            InitializeComponent();
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);

            // View-only forces read-only, so the read-only block further down also runs for the
            // viewer.
            if (isViewOnly) 
            {
                Text = "Schedule Viewer";
                isReadOnly = true;
                ShowInTaskbar = true;
            }

            _propName = propName;
            _comparisonSchedules = ComparisonSchedules;
            // Taken from the designer size before any ForceSize is applied, so the form cannot be
            // dragged smaller than its laid-out controls.
            MinimumSize = new Size(Width, Height);


            // "NA", in any letter case, becomes an empty string. Splitting "" yields one element,
            // so numValues is 1, which selects the fallback layout and gives each tab an empty
            // value string.
            if (value.ToUpper() == "NA") value = string.Empty;

            // The units checks run in order and the first match wins. For example, a units text
            // containing both "DEGREE" and "0/1" is treated as Temperature.
            if (units.ToUpper().Contains("DEGREE"))
            {
                lblInstructions.Text = "Schedule values must be entered as " + units + ".";
                _scheduleUnitsType = ScheduleUnitsType.Temperature;
            }
            else if (units.ToUpper().Contains("0/1"))
            {
                _scheduleUnitsType = ScheduleUnitsType.OnOff;
                lblInstructions.Text = "Schedule values must be entered as either 0 or 1.";
            }
            else if (units.ToUpper().Contains("-1 TO 1"))
            {
                _scheduleUnitsType = ScheduleUnitsType.Battery;
                lblInstructions.Text = "Schedule values must be entered between -1 (discharging) and 1 (charging).";
            } 
            else if (units.ToUpper().Contains("0 TO 1"))
            {
                _scheduleUnitsType = ScheduleUnitsType.VSHPPowerRatio;
                lblInstructions.Text = "Schedule values must be entered between 0 and 1.";
            }
            else
            {
                _scheduleUnitsType = ScheduleUnitsType.Generic;
                lblInstructions.Text = "Schedule values can be entered in any units (e.g. fractions, percentages, multipliers, absolute values). BEopt will apply the schedule profile to the energy use.";
            }

            // Caller-supplied instructions replace only the label text. The units type chosen
            // above still applies.
            if (!String.IsNullOrEmpty(Instructions))
            {
                lblInstructions.Text = Instructions;
            }

            // Number of comma-separated items, for example "1,2,3" gives 3. It decides the
            // starting layout where the datatype allows more than one.
            int numValues = value.Split(',').Count();

            // The datatype text decides which layouts are offered. The first two branches add no
            // combo items, so the combo is hidden further down. A datatype matching no branch also
            // adds no items and leaves _scheduleType at its default, Hourly.
            if (datatype.ToUpper() == "VARCHAR(255)") //All hrs of day
            {
                _scheduleType = ScheduleType.Hourly;
            }
            else if (datatype.ToUpper() == "VARCHAR(127)") //Months in year
            {
                _scheduleType = ScheduleType.Monthly;
            }
            else if (datatype.ToUpper() == "VARCHAR(510)") //Data is either 24 (all days) or 48 hrs (W/E) 
            {
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.Hourly].Item1);
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.TwoHourly].Item1);
                if (numValues == 48) //Weekday/weekend
                {
                    _scheduleType = ScheduleType.TwoHourly;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.TwoHourly].Item1;
                }
                else //all days
                {
                    _scheduleType = ScheduleType.Hourly;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.Hourly].Item1;
                }
            }
            else if (datatype.ToUpper() == "VARCHAR(8760)")
            {
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.AnnualDetailed_8760].Item1);

                _scheduleType = ScheduleType.AnnualDetailed_8760;
                cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.AnnualDetailed_8760].Item1;
            }
            else if (datatype.ToUpper() == "VARCHAR(8761)")
            {
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.Hourly].Item1);
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.TwoHourly].Item1);
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.AnnualDetailed_8760].Item1);

                if (numValues == 8760)
                {
                    _scheduleType = ScheduleType.AnnualDetailed_8760;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.AnnualDetailed_8760].Item1;
                }
                else if (numValues == 48)
                {
                    _scheduleType = ScheduleType.TwoHourly;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.TwoHourly].Item1;
                }
                else
                {
                    _scheduleType = ScheduleType.Hourly;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.Hourly].Item1;
                }
            }
            else if (datatype.ToUpper() == "VARCHAR(MAX)") //can be daily, monthly, or detailed
            {
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.AnnualSimplified_DayMonth].Item1);
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.AnnualSimplified_WeekdayWeekendMonth].Item1);
                cmbScheduleType.Items.Add(_scheduleDictionary[ScheduleType.AnnualDetailed_8760].Item1);

                if (numValues == 8760)
                {
                    _scheduleType = ScheduleType.AnnualDetailed_8760;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.AnnualDetailed_8760].Item1;
                }
                else if (numValues == 60)
                {
                    _scheduleType = ScheduleType.AnnualSimplified_WeekdayWeekendMonth;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.AnnualSimplified_WeekdayWeekendMonth].Item1;
                }
                else
                {
                    _scheduleType = ScheduleType.AnnualSimplified_DayMonth;
                    cmbScheduleType.SelectedItem = _scheduleDictionary[ScheduleType.AnnualSimplified_DayMonth].Item1;
                }
            }

            // Moves the tab control up into the instructions area and adds the same distance to
            // its height, so its bottom edge stays in place. With the designer positions, Top goes
            // from 95 to 27 and Height grows by 68.
            if (isViewOnly)
            {
                var Shift = tabControl1.Top;

                if (isReadOnly)
                {
                    tabControl1.Top = lblInstructions.Top;
                }
                else
                {
                    tabControl1.Top = lblInstructions.Top - txtBanner.Height;
                }
                tabControl1.Height += Shift - tabControl1.Top;

                // The comparison controls move to the top row, because the banner, instructions
                // and schedule-type row are hidden in the viewer.
                lblComparison.Top = (8);
                cmbComparison.Top = (5);
                cmbOptionComparison.Top = (5);

                lblInstructions.Visible = false;
                cmbScheduleType.Visible = false;
                lblScheduleType.Visible = false;
            }
            else if (cmbScheduleType.Items.Count == 0)
            {
                var shift = tabControl1.Top;
                tabControl1.Top = lblScheduleType.Top;
                tabControl1.Height += shift - tabControl1.Top;

                cmbScheduleType.Visible = false;
                lblScheduleType.Visible = false;
            }

            // Builds the tabs from the starting value. This must come before the read-only loop
            // and the forced tab index, because both act on the tabs created here.
            UpdateDisplayedTabs(value);

            if (isReadOnly)
            {
                foreach (var wizardControl in _scheduleWizardTabs)
                {
                    wizardControl.SetReadOnly();
                }
                txtBanner.Text = "The wizard is read-only.  Values can't be changed.";
                // In the viewer the banner stays hidden, since the title and the missing OK button
                // already show that nothing can be changed.
                txtBanner.Visible = !isViewOnly;
                btnOK.Visible = false;
                btnCancel.Text = "Close";
            }

            if (ForceSize.HasValue)
            {
                this.Size = ForceSize.Value;
            }

            if (ForceLocation.HasValue) {
                this.StartPosition = FormStartPosition.Manual;
                this.Location = ForceLocation.Value;
            }
            else {
                this.StartPosition = FormStartPosition.CenterParent;
            }

            // An index beyond the tabs that were built, such as 2 when only two tabs exist, is
            // ignored and the first tab stays selected.
            if (ForceSelectedTabIndex.HasValue)
            {
                if (ForceSelectedTabIndex.Value < tabControl1.TabCount)
                {
                    tabControl1.SelectedIndex = ForceSelectedTabIndex.Value;
                }
            }

            // Fills the comparison combos only after _scheduleType is final, because
            // AllowComparison filters the entries by the current layout's value count.
            PopulateOptionComparisonCombo();
            // Replaces any title set above, including the viewer title.
            Text = "Schedule Wizard - " + optionName + " - " + propName;

            cmbScheduleType.SelectedIndexChanged -= new System.EventHandler(this.CmbScheduleType_SelectedIndexChanged);
            // Attached only after the constructor has set SelectedItem, so those initial
            // selections do not run the layout-change logic. The -= first prevents the handler
            // from being attached twice.
            cmbScheduleType.SelectedIndexChanged += new System.EventHandler(this.CmbScheduleType_SelectedIndexChanged);
        }

        /// <summary>
        /// Lists each option name once, but only if it has at least one compatible schedule, then
        /// fills the schedule combo. Both change handlers are detached while the items are cleared
        /// and selected, so those changes do not fire the handlers, and they are reattached at the
        /// end.
        /// </summary>
        private void PopulateOptionComparisonCombo()
        {
            cmbOptionComparison.SelectedIndexChanged -= new System.EventHandler(this.CmbOptionComparison_SelectedIndexChanged);
            cmbComparison.SelectedIndexChanged -= new System.EventHandler(this.CmbComparison_SelectedIndexChanged);

            // Populate Combobox and handle events
            cmbOptionComparison.Items.Clear();
            if (_comparisonSchedules == null) return;
            foreach (var key in _comparisonSchedules.Keys)
            {
                var optionName = key.Item1;
                var scheduleName = key.Item2;
                if (scheduleName.StartsWith("<") && optionName != _currentOptionName) continue;  // No empty Systems

                if (!cmbOptionComparison.Items.Contains(optionName))
                {
                    // Check if Schedule Type is compatable
                    if (scheduleName.StartsWith("<") || AllowComparison(_comparisonSchedules[key])) cmbOptionComparison.Items.Add(optionName);
                }
            }
            cmbOptionComparison.SetDropDownWidth();

            // Make Visible
            lblComparison.Visible = cmbOptionComparison.Items.Count > 1;
            cmbComparison.Visible = cmbOptionComparison.Items.Count > 1;
            cmbOptionComparison.Visible = cmbOptionComparison.Items.Count > 1;
            
            // Select current values, if available
            foreach (string item in cmbOptionComparison.Items) 
            {
                if (item == _currentOptionName)
                {
                    cmbOptionComparison.SelectedItem = item;
                }
            }
            // Runs while the handlers are still detached, so the default schedule chosen inside
            // does not trigger UpdateComparisonSchedule.
            PopulateComparisonCombo(); 

            cmbOptionComparison.SelectedIndexChanged += new System.EventHandler(this.CmbOptionComparison_SelectedIndexChanged);
            cmbComparison.SelectedIndexChanged += new System.EventHandler(this.CmbComparison_SelectedIndexChanged);

        }

        /// <summary>
        /// Lists the selected option's schedules that are "&lt;"-prefixed or compatible. The
        /// previous selection is kept if the same name is still listed. Otherwise a "&lt;" entry is
        /// selected, and with several such entries the loop leaves the last one selected.
        /// </summary>
        private void PopulateComparisonCombo() 
        {

            // Save prior selection
            String SelectedSchedule = String.Empty;
            if (cmbComparison.SelectedItem != null) SelectedSchedule = cmbComparison.SelectedItem.ToString();

            // Populate comboBox based on selected ModelOption
            cmbComparison.Items.Clear();
            if (_comparisonSchedules == null) return;

            foreach (var key in _comparisonSchedules.Keys)
            {
                var optionName = key.Item1;
                var scheduleName = key.Item2;

                if (cmbOptionComparison.SelectedItem != null && optionName == cmbOptionComparison.SelectedItem.ToString()) {
                    if (scheduleName.StartsWith("<") || AllowComparison(_comparisonSchedules[key])) {
                        cmbComparison.Items.Add(scheduleName);
                    }
                }
            }
            cmbComparison.SetDropDownWidth();

            // Select current values, if available
            foreach (string item in cmbComparison.Items)
            {
                if (item == SelectedSchedule)
                {
                    cmbComparison.SelectedItem = item;
                }
            }

            // Select first help item, if available
            if (cmbComparison.SelectedIndex == -1){
                foreach (string item in cmbComparison.Items)
                {
                    if (item.StartsWith("<"))
                    {
                        cmbComparison.SelectedItem = item;
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when the comparison string has the same item count as the current layout,
        /// or when the two counts form the 36/60 or 24/48 pair that the GetValues helpers can
        /// convert. For example, Hourly (24) against a 48-value string gives true, and Monthly (12)
        /// against 24 gives false.
        /// </summary>
        private bool AllowComparison(String comparisonSchedule) 
        {  
            var mainValueCount = _scheduleDictionary[_scheduleType].Item2;
            var comparisonValueCount = comparisonSchedule.Split(',').Count();
            if (mainValueCount == comparisonValueCount) return true;

            if (mainValueCount == _scheduleDictionary[ScheduleType.AnnualSimplified_DayMonth].Item2
                && comparisonValueCount == _scheduleDictionary[ScheduleType.AnnualSimplified_WeekdayWeekendMonth].Item2
                || mainValueCount == _scheduleDictionary[ScheduleType.AnnualSimplified_WeekdayWeekendMonth].Item2
                && comparisonValueCount == _scheduleDictionary[ScheduleType.AnnualSimplified_DayMonth].Item2) return true;

            if (mainValueCount == _scheduleDictionary[ScheduleType.Hourly].Item2
                && comparisonValueCount == _scheduleDictionary[ScheduleType.TwoHourly].Item2
                || mainValueCount == _scheduleDictionary[ScheduleType.TwoHourly].Item2
                && comparisonValueCount == _scheduleDictionary[ScheduleType.Hourly].Item2) return true;

            return false;
        }

        /// <summary>
        /// Logs the event, then redraws the comparison values. Any exception is shown in the error
        /// dialog rather than escaping the event handler.
        /// </summary>
        private void CmbComparison_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                UpdateComparisonSchedule();
            }
            catch (System.Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// A new option changes which schedules are listed, so the schedule combo is rebuilt and
        /// its selection restored where possible.
        /// </summary>
        private void CmbOptionComparison_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                PopulateComparisonCombo();
            }
            catch (System.Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
       
        /// <summary>
        /// Needs a selection in both combos. Every tab is first told the comparison name, then
        /// given the values. The dictionary lookup cannot miss because both combo lists are filled
        /// from its keys.
        /// </summary>
        private void UpdateComparisonSchedule()
        {
            if (cmbComparison.SelectedItem == null || cmbOptionComparison.SelectedItem == null) return;

            // Set Compare Text Box Name
            foreach (var wizardControl in _scheduleWizardTabs) wizardControl.ComparisonChanged(cmbComparison.SelectedItem.ToString());
            
            // Set compare values (Tabs must be set prior to Compare Box)
            var compareValue = _comparisonSchedules[Tuple.Create(cmbOptionComparison.SelectedItem.ToString(), cmbComparison.SelectedItem.ToString())];
            MapCompareValues(compareValue);
        }

        /// <summary>
        /// Saves the current text under the old layout, finds the new layout from the combo label,
        /// and picks saved or converted text. It then rebuilds the tabs and refreshes the
        /// comparison lists, because compatibility depends on the layout.
        /// </summary>
        private void CmbScheduleType_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                // Determine Schedule Type
                var origScheduleType = _scheduleType;
                // Must happen before _scheduleType changes, so the text is stored under the layout
                // it was entered in.
                _lastValues[_scheduleType] = GetScheduleText();

                // Matches the selected label against the dictionary. If no label matches,
                // _scheduleType keeps its old value.
                foreach (ScheduleType st in Enum.GetValues(typeof(ScheduleType))) 
                {
                    if (_scheduleDictionary.ContainsKey(st) && (_scheduleDictionary[st].Item1 == cmbScheduleType.SelectedItem.ToString()))
                    {
                        _scheduleType = st;
                    }
                }
                string value = String.Empty;

                //If new schedule, use the last value stored for this schedule type. If empty, map to new schedule type as best as possible
                if (_lastValues.ContainsKey(_scheduleType)) value = _lastValues[_scheduleType];
                // Converts only when the target layout has no saved text, or its saved text is
                // empty. Layout pairs not handled below leave value empty, so the new tabs start
                // blank.
                if (value == String.Empty)
                {
                    if (origScheduleType == ScheduleType.AnnualSimplified_DayMonth
                        && _scheduleType == ScheduleType.AnnualSimplified_WeekdayWeekendMonth) //expand daily schedule to weekend/weekday
                    {
                        value = _lastValues[origScheduleType];
                        // Changes 36 values into 60. Items 0 to 23 fill both the weekday and
                        // weekend days, followed by the months at items 24 to 35.
                        value = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24)) + ","
                              + String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24)) + ","
                              + String.Join(",", new ArraySegment<String>(value.Split(','), 24, 12));
                    }
                    else if (origScheduleType == ScheduleType.AnnualSimplified_WeekdayWeekendMonth
                            && _scheduleType == ScheduleType.AnnualSimplified_DayMonth) //use only weekday data
                    {
                        value = _lastValues[origScheduleType];
                        // Changes 60 values into 36. It keeps the weekday hours (items 0 to 23)
                        // and the months (items 48 to 59) and drops the weekend hours (items 24 to
                        // 47).
                        value = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24)) + ","
                              + String.Join(",", new ArraySegment<String>(value.Split(','), 48, 12));
                    }
                    else if (origScheduleType == ScheduleType.Hourly 
                            && _scheduleType == ScheduleType.TwoHourly) //double daily schedule
                    {
                        value = _lastValues[origScheduleType];
                        // Repeats the 24 daily values so they fill both the weekday and weekend
                        // halves of 48.
                        value = value + "," + value;
                    }
                    else if (origScheduleType == ScheduleType.TwoHourly
                            && _scheduleType == ScheduleType.Hourly) //use only weekday schedule
                    {
                        value = _lastValues[origScheduleType];
                        // Keeps the first 24 values, the weekday half.
                        value = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                    }
                }

                UpdateDisplayedTabs(value);
                PopulateOptionComparisonCombo();
                UpdateComparisonSchedule();
            }
            catch (System.Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Each GetValues helper slices a value string for one layout, given its item count. Counts
        /// the helper does not handle return empty strings, which show as empty tabs. In this
        /// helper, 24 values pass through unchanged and 48 values return the weekday half.
        /// </summary>
        private String GetValuesForScheduleTypeHourly(int numValues, String value)
        {
            var values = String.Empty;
            if (numValues == 24)
            {
                values = value;
            }
            else if (numValues == 48)
            {
                values = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
            }
            return values;
        }

        /// <summary>
        /// Splits 48 values into halves of 24 each. With 24 values, the weekday list is reused as
        /// the weekend list.
        /// </summary>
        private Tuple<String, String> GetValuesForScheduleTypeTwoHourly(int numValues, String value)
        {
            var valuesWeek = String.Empty;
            var valuesWknd = String.Empty;
            if (numValues == 48)
            {
                valuesWeek = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                valuesWknd = String.Join(",", new ArraySegment<String>(value.Split(','), 24, 24));
            }
            else if (numValues == 24)
            {
                valuesWeek = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                valuesWknd = valuesWeek;
            }
            return Tuple.Create(valuesWeek, valuesWknd);
        }

        /// <summary>
        /// Accepts exactly 12 values. Any other count gives an empty string.
        /// </summary>
        private String GetValuesForScheduleTypeMonthly(int numValues, String value)
        {
            var values = String.Empty;
            if (numValues == 12)
            {
                values = value;
            }
            return values;
        }

        /// <summary>
        /// For 60 values, returns the weekday hours (0 to 23) and the months (48 to 59). For 36
        /// values, returns hours 0 to 23 and months 24 to 35.
        /// </summary>
        private Tuple<String, String> GetValuesForScheduleTypeAnnualSimpleDayMonth(int numValues, String value)
        {
            var valuesAllDays = String.Empty;
            var valuesMonth = String.Empty;
            if (numValues == 60)
            {
                valuesAllDays = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                valuesMonth = String.Join(",", new ArraySegment<String>(value.Split(','), 48, 12));
            }
            else if (numValues == 36)
            {
                valuesAllDays = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                valuesMonth = String.Join(",", new ArraySegment<String>(value.Split(','), 24, 12));
            }
            return Tuple.Create(valuesAllDays, valuesMonth);
        }

        /// <summary>
        /// For 60 values, returns the three consecutive blocks. For 36 values, the one daily block
        /// is used for both weekday and weekend.
        /// </summary>
        private Tuple<String, String, String> GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(int numValues, String value)
        {
            var valuesWeek = String.Empty;
            var valuesWknd = String.Empty;
            var valuesMonth = String.Empty;
            if (numValues == 60)
            {
                valuesWeek = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                valuesWknd = String.Join(",", new ArraySegment<String>(value.Split(','), 24, 24));
                valuesMonth = String.Join(",", new ArraySegment<String>(value.Split(','), 48, 12));
            }
            else if (numValues == 36)
            {
                valuesWeek = String.Join(",", new ArraySegment<String>(value.Split(','), 0, 24));
                valuesWknd = valuesWeek;
                valuesMonth = String.Join(",", new ArraySegment<String>(value.Split(','), 24, 12));
            }
            return Tuple.Create(valuesWeek, valuesWknd, valuesMonth);
        }
        /// <summary>
        /// Accepts exactly 8760 values. Any other count gives an empty string.
        /// </summary>
        private String GetValuesForScheduleTypeAnnualDetailed8760(int numValues, String value)
        {
            var values = String.Empty;
            if (numValues == 8760)
            {
                values = value;
            }
            return values;
        }

        /// <summary>
        /// Removes every page from the end, clears the editor list, then builds the pages for
        /// _scheduleType. Each editor gets a constructor index (0, 1, 2) that matches both its page
        /// position and its block in the value string.
        /// </summary>
        private void UpdateDisplayedTabs(String value)
        {
            //Remove all tabs and existing tab controls
            while (tabControl1.TabPages.Count > 0)
            {
                tabControl1.TabPages.RemoveAt(tabControl1.TabPages.Count - 1);
            }
            _scheduleWizardTabs.Clear();

            //Add tabs according to the selected schedule type
            var numValues = value.Split(',').Count();
            if (_scheduleType == ScheduleType.Hourly)
            {
                var tabPage = new TabPage("Daily Profile");
                var scheduleTabControl = new ScheduleWizardTabControl(0,_propName) { Dock = DockStyle.Fill };

                tabPage.Controls.Add(scheduleTabControl);
                _scheduleWizardTabs.Add(scheduleTabControl);
                tabControl1.TabPages.Add(tabPage);

                // For example, a 48-value string shown in the daily layout gives this tab the
                // first 24 values.
                scheduleTabControl.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeHourly(numValues,value));
            }
            else if (_scheduleType == ScheduleType.TwoHourly)
            {
                var tabPageWeekday = new TabPage("Weekday Profile");
                var tabPageWeekend = new TabPage("Weekend Profile");
                var scheduleTabControlWeekday = new ScheduleWizardTabControl(0,_propName);
                var scheduleTabControlWeekend = new ScheduleWizardTabControl(1,_propName);
                scheduleTabControlWeekday.Dock = DockStyle.Fill;
                scheduleTabControlWeekend.Dock = DockStyle.Fill;

                tabPageWeekday.Controls.Add(scheduleTabControlWeekday);
                tabPageWeekend.Controls.Add(scheduleTabControlWeekend);

                _scheduleWizardTabs.Add(scheduleTabControlWeekday);
                _scheduleWizardTabs.Add(scheduleTabControlWeekend);

                tabControl1.TabPages.Add(tabPageWeekday);
                tabControl1.TabPages.Add(tabPageWeekend);

                // The helper runs once per tab, and each call splits the string again.
                scheduleTabControlWeekday.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeTwoHourly(numValues, value).Item1);
                scheduleTabControlWeekend.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeTwoHourly(numValues, value).Item2);
                
            }
            else if (_scheduleType == ScheduleType.Monthly)
            {
                var tabPage = new TabPage("Monthly Profile");
                var scheduleTabControl = new ScheduleWizardTabControl(0,_propName) { Dock = DockStyle.Fill };

                tabPage.Controls.Add(scheduleTabControl);
                _scheduleWizardTabs.Add(scheduleTabControl);
                tabControl1.TabPages.Add(tabPage);

                scheduleTabControl.MapValues(_scheduleUnitsType,ScheduleWizardTabControl.TabType.Monthly, GetValuesForScheduleTypeMonthly(numValues, value));
            }
            else if (_scheduleType == ScheduleType.AnnualSimplified_DayMonth)
            {
                var tabPageHourly = new TabPage("Daily Profile");
                var tabPageMonthly = new TabPage("Monthly Profile");
                var scheduleTabControlHourly = new ScheduleWizardTabControl(0,_propName);
                var scheduleTabControlMonthly = new ScheduleWizardTabControl(1,_propName);
                scheduleTabControlHourly.Dock = DockStyle.Fill;
                scheduleTabControlMonthly.Dock = DockStyle.Fill;

                tabPageHourly.Controls.Add(scheduleTabControlHourly);
                tabPageMonthly.Controls.Add(scheduleTabControlMonthly);

                _scheduleWizardTabs.Add(scheduleTabControlHourly);
                _scheduleWizardTabs.Add(scheduleTabControlMonthly);

                tabControl1.TabPages.Add(tabPageHourly);
                tabControl1.TabPages.Add(tabPageMonthly);

                scheduleTabControlHourly.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeAnnualSimpleDayMonth(numValues, value).Item1);
                scheduleTabControlMonthly.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Monthly, GetValuesForScheduleTypeAnnualSimpleDayMonth(numValues, value).Item2);
                
            }
            else if (_scheduleType == ScheduleType.AnnualSimplified_WeekdayWeekendMonth)
            {
                var tabPageWeekday = new TabPage("Weekday Profile");
                var tabPageWeekend = new TabPage("Weekend Profile");
                var tabPageMonth = new TabPage("Monthly Profile");
                var scheduleTabControlWeekday = new ScheduleWizardTabControl(0,_propName);
                var scheduleTabControlWeekend = new ScheduleWizardTabControl(1,_propName);
                var scheduleTabControlMonth = new ScheduleWizardTabControl(2,_propName);
                scheduleTabControlWeekday.Dock = DockStyle.Fill;
                scheduleTabControlWeekend.Dock = DockStyle.Fill;
                scheduleTabControlMonth.Dock = DockStyle.Fill;

                tabPageWeekday.Controls.Add(scheduleTabControlWeekday);
                tabPageWeekend.Controls.Add(scheduleTabControlWeekend);
                tabPageMonth.Controls.Add(scheduleTabControlMonth);

                _scheduleWizardTabs.Add(scheduleTabControlWeekday);
                _scheduleWizardTabs.Add(scheduleTabControlWeekend);
                _scheduleWizardTabs.Add(scheduleTabControlMonth);

                tabControl1.TabPages.Add(tabPageWeekday);
                tabControl1.TabPages.Add(tabPageWeekend);
                tabControl1.TabPages.Add(tabPageMonth);

                scheduleTabControlWeekday.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(numValues, value).Item1);
                scheduleTabControlWeekend.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(numValues, value).Item2);
                scheduleTabControlMonth.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Monthly, GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(numValues, value).Item3);
            }
            else if (_scheduleType == ScheduleType.AnnualDetailed_8760)
            {
                var tabPage = new TabPage("Annual");
                var scheduleTabControl = new ScheduleWizardTabControl(0,_propName) { Dock = DockStyle.Fill };

                tabPage.Controls.Add(scheduleTabControl);
                _scheduleWizardTabs.Add(scheduleTabControl);
                tabControl1.TabPages.Add(tabPage);

                scheduleTabControl.MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Annual, GetValuesForScheduleTypeAnnualDetailed8760(numValues, value));
            }
        }

        /// <summary>
        /// Uses the same slicing as UpdateDisplayedTabs, but passes true to MapValues and addresses
        /// the existing tabs by index. It therefore needs the tabs to match the current
        /// _scheduleType, which holds after UpdateDisplayedTabs.
        /// </summary>
        private void MapCompareValues(String compareValue)
        {
            var numCompareValues = compareValue.Split(',').Count();
            if (_scheduleType == ScheduleType.Hourly)
            {
                _scheduleWizardTabs[0].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeHourly(numCompareValues, compareValue), true);
            } else if (_scheduleType == ScheduleType.TwoHourly)
            {
                _scheduleWizardTabs[0].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeTwoHourly(numCompareValues, compareValue).Item1, true);
                _scheduleWizardTabs[1].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeTwoHourly(numCompareValues, compareValue).Item2, true);
            } else if (_scheduleType == ScheduleType.Monthly)
            {
                _scheduleWizardTabs[0].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Monthly, GetValuesForScheduleTypeMonthly(numCompareValues, compareValue), true);
            } else if (_scheduleType == ScheduleType.AnnualSimplified_DayMonth)
            {
                _scheduleWizardTabs[0].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeAnnualSimpleDayMonth(numCompareValues, compareValue).Item1, true);
                _scheduleWizardTabs[1].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Monthly, GetValuesForScheduleTypeAnnualSimpleDayMonth(numCompareValues, compareValue).Item2, true);
            }  else if (_scheduleType == ScheduleType.AnnualSimplified_WeekdayWeekendMonth)
            {
                _scheduleWizardTabs[0].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(numCompareValues, compareValue).Item1, true);
                _scheduleWizardTabs[1].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Hourly, GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(numCompareValues, compareValue).Item2, true);
                _scheduleWizardTabs[2].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Monthly, GetValuesForScheduleTypeAnnualSimpleWeekdayWeekendMonth(numCompareValues, compareValue).Item3, true);
            } else if (_scheduleType == ScheduleType.AnnualDetailed_8760)
            {
                _scheduleWizardTabs[0].MapValues(_scheduleUnitsType, ScheduleWizardTabControl.TabType.Annual, GetValuesForScheduleTypeAnnualDetailed8760(numCompareValues, compareValue), true);
            }
        }

        /// <summary>
        /// Stops at the first tab whose ValidateInputs returns false and leaves the dialog open.
        /// The tab control is passed in so ValidateInputs has it available.
        /// </summary>
        private void BtnOK_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                foreach (var wizardControl in _scheduleWizardTabs)
                {
                    if (!wizardControl.ValidateInputs(true, tabControl1))
                    {
                        return;
                    }
                }
 
                DialogResult = DialogResult.OK;
                Close();
            }
            catch (System.Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());

                DialogResult = DialogResult.Cancel;
                Close();
            }
            catch (System.Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }


        /// <summary>
        /// Joins each tab's text with commas in tab order, then removes the trailing comma. For
        /// example, weekday, weekend and month tabs yield one string ordered as a 60-value
        /// schedule.
        /// </summary>
        public String GetScheduleText()
        {
            String value = String.Empty;
            foreach (var wizardControl in _scheduleWizardTabs)
            {
                value = value + wizardControl.GetScheduleText() + ",";
            }
            value = value.Substring(0, value.Length - 1);
            return value;
        }

        /// <summary>
        /// Lets a caller reopen the wizard on the same tab through ForceSelectedTabIndex.
        /// </summary>
        public int GetSelectedTabIndex()
        {
            return tabControl1.SelectedIndex;
        }

        /// <summary>
        /// Owner-draw handler. An index of -1, passed when there is no current item, draws item 0
        /// instead. Selected rows get white text on the highlight background.
        /// </summary>
        private void CmbComparison_DrawItem(object sender, DrawItemEventArgs e)
        {
            var index = e.Index >= 0 ? e.Index : 0;
            e.DrawBackground();
            Brush myBrush = Brushes.Black;
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {
                myBrush = Brushes.White;
            }
            e.Graphics.DrawString(cmbComparison.Items[index].ToString(), e.Font, myBrush, e.Bounds, StringFormat.GenericDefault);
            e.DrawFocusRectangle();
        }

        /// <summary>
        /// Same drawing as CmbComparison_DrawItem, applied to the option list.
        /// </summary>
        private void CmbOptionComparison_DrawItem(object sender, DrawItemEventArgs e)
        {
            var index = e.Index >= 0 ? e.Index : 0;
            e.DrawBackground();
            Brush myBrush = Brushes.Black;
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {
                myBrush = Brushes.White;
            }
            e.Graphics.DrawString(cmbOptionComparison.Items[index].ToString(), e.Font, myBrush, e.Bounds, StringFormat.GenericDefault);
            e.DrawFocusRectangle();
        }

        /// <summary>
        /// Opens the help page at the schedule wizard section. Any exception is shown in the error
        /// dialog.
        /// </summary>
        private void BtnHelp_Click(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                CommonMethods.GoToHelp("inputs.html#schedule-wizard");
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
