/*
 * Loads one or more queued hourly data files and hands each column to an embedded DView ActiveX
 * control as a dataset of 8760 values. Callers queue files with add_file. When the form is first
 * shown, process_files reads them: plain files supply two header rows, and EPW files have their
 * first eight lines skipped and only mapped columns kept. The queue is then cleared. Shown and
 * FormClosed raise and lower the shared BEoptProject.numDViewDialogsOpen count.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibCS;
using AxwxDViewActiveXLib;

namespace MELTEBEX.BEopt.UICS
{
    /// <summary>
    /// DV.NET Visualization
    /// </summary>
    public class DView : Form
    {
        /// <summary>
        /// Paths queued by add_file, matched to _names by position; process_files reads and then
        /// empties both lists.
        /// </summary>
        private IList<string> _fileNames;
        /// <summary>
        /// Label for each queued file, used as the column-heading prefix for non-EPW files.
        /// </summary>
        private IList<string> _names;

		/// <summary>
		/// Created in the constructor rather than in InitializeComponent, then docked to fill the
		/// form.
		/// </summary>
		private AxwxDViewActiveXLib.AxwxDViewActiveX _dv;

        private System.ComponentModel.IContainer components = null;

        public DView()
        {
            //This call is required by the Windows Form Designer.
            InitializeComponent();
            try
            {
                //Add any initialization after the InitializeComponent() call
                _dv = new AxwxDViewActiveXLib.AxwxDViewActiveX();
                this.Controls.Add(_dv);
                _dv.Dock = DockStyle.Fill;

                _fileNames = new List<string>();
                _names = new List<string>();
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Only queues the pair; nothing is read until process_files runs, either from the Shown
        /// handler or from a later explicit call.
        /// </summary>
        public void add_file(string filename, string name)
        {
            _fileNames.Add(filename);
            _names.Add(name);
        }

        /// <summary>
        /// Loads the queued files with defaults applied, then counts this window as open;
        /// DView_FormClosed undoes the count.
        /// </summary>
        private void DView_Shown(object sender, EventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString());
                process_files(true);
                BEoptProject.numDViewDialogsOpen++;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
        }

        /// <summary>
        /// Probes the control by opening and closing an update batch; any exception is read as the
        /// window no longer being usable.
        /// </summary>
        public bool is_window_open()
        {
            try
            {
                _dv.BeginUpdate();
                _dv.EndUpdate();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Reads every queued file into a [column, hour] array sized for 8760 rows, adds one
        /// dataset per kept column inside a single BeginUpdate/EndUpdate batch, and optionally sets
        /// view defaults from the first file.
        /// </summary>
        public void process_files(bool set_defaults=false)    
        {
            //Which variables do we care about?
            bool bEPW = false;
            // Keys are zero-based positions after splitting on commas. Text before the brace
            // becomes the first AddDataset argument and text inside the braces the third, e.g.
            // "Wind Speed {m/s}" gives "Wind Speed" and "m/s".
            IDictionary<int, string> epw_vars = new Dictionary<int, string>
            {
                {6, "Dry Bulb Temperature {C}"},
                {7, "Dew Point Temperature {C}"},
                {8, "Relative Humidity {%}"},
                {9, "Atmospheric Pressure {Pa}"},
                {10, "Extraterrestrial Horizontal Radiation {Wh/m2}"},
                {11, "Extraterrestrial Direct Normal Radiation {Wh/m2}"},
                {12, "Horizontal Infrared Radiation Intensity from Sky {Wh/m2}"},
                {13, "Global Horizontal Radiation {Wh/m2}"},
                {14, "Direct Normal Radiation {Wh/m2}"},
                {15, "Diffuse Horizontal Radiation {Wh/m2}"},
                {16, "Global Horizontal Illuminance {lux}"},
                {17, "Direct Normal Illuminance {lux}"},
                {18, "Diffuse Horizontal Illuminance {lux}"},
                {19, "Zenith Luminance {Cd/m2}"},
                {20, "Wind Direction {deg}"},
                {21, "Wind Speed {m/s}"},
                {22, "Total Sky Cover {frac}"},
                {23, "Opaque Sky Cover {frac}"},
                {24, "Visibility {km}"},
                {25, "Ceiling Height {m}"},
                {28, "Precipitable Water {mm}"},
                {29, "Aerosol Optical Depth {mm}"},
                {30, "Snow Depth {cm}"},
                {31, "Days Since Last Snow {days}"},
                {33, "Liquid Precipitation Depth {mm}"},
                {34, "Liquid Precipitation Quantity {hr}"}
            };

            // Repaints before the blocking read so the form is drawn while the wait cursor shows.
            Update();
            Cursor.Current = Cursors.WaitCursor;
            
            _dv.BeginUpdate();

            // Counts files started; after the increment it is 1 for the first file, which the
            // defaults check relies on.
            int i = 0;
            foreach (string fn in _fileNames)
            {
                string name = _names[i];
                i += 1;
                
                // Uppercasing makes ".epw" and ".Epw" match as well.
                bEPW = Path.GetExtension(fn).ToUpper() == ".EPW";
                StreamReader sr = new StreamReader(fn);
                double[,] data = null;
                string[] header1 = null;
                string[] header2 = null;
                string line;
                int nlines = 0;
                int ndata = 0;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] dataLine = line.Split(new char[] { ',' });
                    nlines += 1;
                    // For EPW, the ninth line is the first data row and is the line whose width
                    // sizes the arrays.
                    if (bEPW && nlines <= 8)
                        continue; //skip header lines
                    if (!bEPW && nlines == 1)
                    {
                        // dimArrays allocates only on its first call for this file, so the first
                        // line read fixes the column count.
                        dimArrays(ref data, ref header1, ref header2, dataLine);
                        for (int j = 0; j < dataLine.Length; j++)
                        {
                            header1[j] = dataLine[j];
                        }
                    }
                    else if (!bEPW && nlines == 2)
                    {
                        dimArrays(ref data, ref header1, ref header2, dataLine);
                        for (int j = 0; j < dataLine.Length; j++)
                        {
                            header2[j] = dataLine[j];
                        }
                    }
                    else
                    {
                        dimArrays(ref data, ref header1, ref header2, dataLine);
                        for (int j = 0; j < dataLine.Length; j++)
                        {
                            if ((!bEPW || (bEPW && epw_vars.ContainsKey(j))))
                            {
                                // A field that fails to parse leaves 0, since TryParse writes 0 on
                                // failure; EPW columns outside the map are never parsed and stay
                                // 0.
                                double.TryParse(dataLine[j], out data[j, ndata]);
                            }
                        }
                        // ndata is the hour row being filled, starting at 0 for the first data
                        // line.
                        ndata += 1;
                    }
                }
                sr.Close();

                // The loop runs downward so each row is copied before it is overwritten.
                // Afterwards rows 2305 and 2306 both hold the old row 2305, and the old row 7177
                // is replaced by row 7176.
                if (bEPW) //shift hours 2305 through 7176 forward by one hour
                {
                    for (int j = 7176; j >= 2305; j--)
                    {
                        for (int i2 = 0; i2 <= data.GetUpperBound(0); i2++)
                        {
                            data[i2, j+1] = data[i2, j];
                        }
                    }
                }

                for (int i2 = 0; i2 <= data.GetUpperBound(0); i2++)
                {
                    if (!bEPW || (bEPW && epw_vars.ContainsKey(i2)))
                    {
                        // Takes the first 8760 rows whatever was read; hours past the end of a
                        // short file stay 0.
                        double[] dataCopy = new double[8760];
                        for (int j = 0; j < 8760; j++)
                        {
                            dataCopy[j] = data[i2, j];
                        }
                        string units = string.Empty;
                        string states = string.Empty;
                        string displayname = string.Empty;
                        //Header 1: Units, Header 2: String/State
                        if (!bEPW)
                        {
                            // Expects "heading|units" in the first header row, e.g. "Temp|F" with
                            // name "Base" gives heading "Base: Temp" and units "F".
                            string[] arr = header1[i2].Split(new char[] { '|' });
                            displayname = name + ": " + arr[0]; //For column heading in DView
                            units = arr[1];
                            states = header2[i2];
                        }
                        else
                        {
                            // Every EPW column shares the file name as its display name and is
                            // told apart by its label.
                            displayname = Path.GetFileName(fn);
                            int beginBrace = epw_vars[i2].IndexOf("{");
                            int endBrace = epw_vars[i2].IndexOf("}");
                            if (beginBrace > -1 && endBrace > -1)
                            {
                                units = epw_vars[i2].Substring(0, beginBrace).Trim();
                                states = epw_vars[i2].Substring(beginBrace + 1, endBrace - beginBrace - 1).Trim();
                            }
                            else
                            {
                                units = epw_vars[i2];
                            }
                        }
                        _dv.AddDataset(units, displayname, states, 0.0, 1.0, dataCopy);
                    }
                }

                // Defaults are applied only for the first file, and only when set_defaults is
                // true, which the Shown handler passes.
                if (i == 1 && set_defaults) //Set some defaults
                {
                    string[] dvars = { "tsTopSelectedNames", "dmapCurrentName", "profileSelectedNames", "pnCdfCurrentName", "dcSelectedNames" };
                    string sDefault = string.Empty;
                    if (!bEPW) //Default to the first var, e.g. Outdoor Air Drybulb Temperature
                    {
                        // E.g. header1[0] "Temp|F" with header2[0] "Outdoor" gives "F (Outdoor)".
                        sDefault = header1[0].Split(new char[] { '|' })[1] + " (" + header2[0] + ")";
                    }
                    else //Default to Dry Bulb Temperature
                    {
                        // Built from the column 6 label the same way as the datasets, giving "Dry
                        // Bulb Temperature (C)".
                        int beginBrace = epw_vars[6].IndexOf("{");
                        int endBrace = epw_vars[6].IndexOf("}");
                        string units = epw_vars[6].Substring(0, beginBrace).Trim();
                        string states = epw_vars[6].Substring(beginBrace + 1, endBrace - beginBrace - 1).Trim();
                        sDefault = units + " (" + states + ")";
                    }
                    foreach (string dvar in dvars)
                    {
                        if (dvar.EndsWith("s"))
                            _dv.SetDViewCtrlProperty(dvar, sDefault + ";"); //The last character is used to decide Selected or Current
                        else
                            _dv.SetDViewCtrlProperty(dvar, sDefault);
                    }
                    // Matches the 8760 rows given to every dataset.
                    _dv.SetDViewCtrlProperty("tsAxisMax", "8760");
                }
            }
            _dv.EndUpdate();
            Cursor.Current = Cursors.Default;
            // Emptying the queue means a later call loads only files added since this one.
            _fileNames.Clear();
            _names.Clear();
        }

        /// <summary>
        /// Allocates only while data is null; process_files resets data per file, so the width
        /// comes from each file's first processed line.
        /// </summary>
        private void dimArrays(ref double[,] data, ref string[] header1, ref string[] header2, string[] dataLine)
        {
            if (data == null)
            {
                header1 = new string[dataLine.Length];
                header2 = new string[dataLine.Length];
                const int nrows = 8760;
                data = new double[dataLine.Length, nrows];
                for (int j = 0; j < dataLine.Length; j++)
                {
                    // Starts header cells as empty strings so columns missing from a shorter
                    // header line are not null.
                    header1[j] = "";
                    header2[j] = "";
                }
            }
        }

        private void DView_FormClosed(object sender, FormClosedEventArgs e)
        {
            try
            {
                UIEventLogger.LogUIEvent("sender: " + sender.ToBEoptString() + e.ToBEoptString());
                // Pairs with the increment in DView_Shown.
                BEoptProject.numDViewDialogsOpen--;
            }
            catch (Exception ex)
            {
                ErrorDisplayForm.ShowError(ex);
            }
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
        /// Wires the Shown and FormClosed handlers; the DView control itself is added afterwards in
        /// the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DView));
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(840, 520);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.Name = "DView";
            this.Text = "DView";
            this.WindowState = FormWindowState.Maximized;
            this.FormClosed += new FormClosedEventHandler(DView_FormClosed);
            this.Shown += new EventHandler(DView_Shown);
            this.ResumeLayout(false);
        }
    }
}
