using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using NLog;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Helpers shared by every part: file operations that retry while a file is locked, input
    /// validation for text boxes, text formatting for logs and CSV files.
    /// </summary>
    public static class CommonMethods
    {
        private static readonly Logger _logger = LogManager.GetCurrentClassLogger();

        public static bool RunningOnUnix
        {
            get { return Environment.OSVersion.Platform == PlatformID.Unix || Environment.OSVersion.Platform == PlatformID.MacOSX; }
        }

        #region Text
        /// <summary>Describes an object for the UI event log.</summary>
        public static string ToBEoptString(this object obj)
        {
            if (obj == null) return "null";
            if (obj is Control c) return c.GetType().Name + "(" + c.Name + ")";
            if (obj is ToolStripItem t) return t.GetType().Name + "(" + t.Name + ")";
            if (obj is MouseEventArgs m) return "MouseEventArgs(" + m.Button + ", " + m.X + ", " + m.Y + ", " + m.Clicks + ")";
            if (obj is KeyEventArgs k) return "KeyEventArgs(" + k.KeyData + ")";
            if (obj.GetType() == typeof(EventArgs)) return string.Empty;
            return obj.ToString();
        }

        /// <summary>
        /// A Visual Basic form that imports CommonMethods calls ToBEoptString(x) unqualified, which
        /// binds as an extension call on the form itself: it describes x.
        /// </summary>
        public static string ToBEoptString(this object receiver, object obj)
        {
            return ToBEoptString(obj);
        }

        /// <summary>Quotes a CSV field when it holds a comma, a quote or a line break.</summary>
        public static string CsvFormat(this object value)
        {
            string s = value == null ? string.Empty : value.ToString();
            if (s.IndexOfAny(new[] { ',', '"', '\r', '\n' }) < 0) return s;
            return "\"" + s.Replace("\"", "\"\"") + "\"";
        }

        /// <summary>Breaks a tooltip into lines of at most maxWidth characters, at spaces.</summary>
        public static string SetToolTipTextWidth(this string text, int maxWidth)
        {
            if (string.IsNullOrEmpty(text)) return text;
            var sb = new StringBuilder();
            int lineLength = 0;
            foreach (string word in text.Split(' '))
            {
                if (lineLength > 0 && lineLength + word.Length + 1 > maxWidth) { sb.Append(Environment.NewLine); lineLength = 0; }
                else if (lineLength > 0) { sb.Append(' '); lineLength++; }
                sb.Append(word);
                lineLength += word.Length;
            }
            return sb.ToString();
        }

        /// <summary>Returns name, or name with the lowest free " (n)" suffix when it is taken.</summary>
        public static string GetNewName(string name, IList<string> existingNames)
        {
            if (!existingNames.Contains(name)) return name;
            string root = System.Text.RegularExpressions.Regex.Replace(name, @" \(\d+\)$", "");
            int i = 2;
            while (existingNames.Contains(root + " (" + i + ")")) i++;
            return root + " (" + i + ")";
        }

        /// <summary>Compares dotted version strings part by part as numbers; missing parts count as 0.</summary>
        public static int CompareVersions(string version1, string version2)
        {
            string[] a = (version1 ?? "").Split('.'), b = (version2 ?? "").Split('.');
            for (int i = 0; i < Math.Max(a.Length, b.Length); i++)
            {
                long x = 0, y = 0;
                if (i < a.Length) long.TryParse(a[i], out x);
                if (i < b.Length) long.TryParse(b[i], out y);
                if (x != y) return x < y ? -1 : 1;
            }
            return 0;
        }

        public static string CalculateHash(string text)
        {
            using (var md5 = MD5.Create())
                return BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "");
        }

        public static bool ArraysEqual<T>(T[] a, T[] b)
        {
            if (a == null || b == null) return a == b;
            return a.SequenceEqual(b);
        }

        private static readonly Color[] _endUseColors = { Color.Firebrick, Color.RoyalBlue, Color.DarkOrange, Color.Gold, Color.MediumSeaGreen, Color.MediumPurple, Color.SaddleBrown, Color.Teal, Color.HotPink, Color.SlateGray, Color.YellowGreen, Color.SteelBlue };
        private static readonly string[] _endUseKeys = { "Heating", "Cooling", "Hot Water", "Light", "PV", "Fan", "Appliance", "Pump", "Misc", "Vent", "Generat", "Battery" };

        /// <summary>A fixed colour for each end use; the fuel suffix such as " (G)" lightens it.</summary>
        public static Brush GetEndUseBrush(string endUseName)
        {
            string name = endUseName ?? string.Empty;
            int i = Array.FindIndex(_endUseKeys, k => name.IndexOf(k, StringComparison.OrdinalIgnoreCase) >= 0);
            Color c = _endUseColors[i >= 0 ? i : (name.Aggregate(0, (h, ch) => h * 31 + ch) & 0x7fffffff) % _endUseColors.Length];
            if (name.EndsWith(")") && !name.EndsWith("(E)"))
                c = ControlPaint.Light(c, 0.6f);
            return new SolidBrush(c);
        }
        #endregion

        #region Input validation
        private static bool Invalid(TextBox txt, string fieldName, string rule)
        {
            MessageBox.Show(fieldName + " must be " + rule + ".", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            txt.Focus();
            return false;
        }

        /// <summary>Reads a number from a text box; shows a message and returns false when it breaks the rules.</summary>
        public static Tuple<bool, float> ValidateTextInputFloat(TextBox txt, string fieldName, bool allowZero, bool positiveOnly)
        {
            float value;
            if (!float.TryParse(txt.Text.Trim(), out value)) return Tuple.Create(Invalid(txt, fieldName, "a number"), 0f);
            if (!allowZero && value == 0) return Tuple.Create(Invalid(txt, fieldName, "non-zero"), value);
            if (positiveOnly && value < 0) return Tuple.Create(Invalid(txt, fieldName, "positive"), value);
            return Tuple.Create(true, value);
        }

        /// <summary>As ValidateTextInputFloat, but an empty box is valid and gives null.</summary>
        public static Tuple<bool, float?> ValidateTextInputFloatOptional(TextBox txt, string fieldName, bool allowZero, bool positiveOnly)
        {
            if (string.IsNullOrWhiteSpace(txt.Text)) return Tuple.Create(true, (float?)null);
            var r = ValidateTextInputFloat(txt, fieldName, allowZero, positiveOnly);
            return Tuple.Create(r.Item1, (float?)r.Item2);
        }

        public static Tuple<bool, short> ValidateTextInputShort(TextBox txt, string fieldName, bool allowZero, bool positiveOnly)
        {
            short value;
            if (!short.TryParse(txt.Text.Trim(), out value)) return Tuple.Create(Invalid(txt, fieldName, "a whole number"), (short)0);
            if (!allowZero && value == 0) return Tuple.Create(Invalid(txt, fieldName, "non-zero"), value);
            if (positiveOnly && value < 0) return Tuple.Create(Invalid(txt, fieldName, "positive"), value);
            return Tuple.Create(true, value);
        }

        /// <summary>
        /// Reads a percentage typed as "5" or "5%" and returns it as a fraction (0.05). On a bad
        /// entry the box is reset to the current value and false is returned.
        /// </summary>
        public static Tuple<bool, float> ValidatePercentInput(float currentValue, TextBox txt, string fieldName, bool allowNegative, bool allowEmpty, bool max100)
        {
            var r = ValidatePercentInput((float?)currentValue, txt, fieldName, allowNegative, allowEmpty, max100);
            return Tuple.Create(r.Item1, r.Item2 ?? currentValue);
        }

        public static Tuple<bool, float?> ValidatePercentInput(float? currentValue, TextBox txt, string fieldName, bool allowNegative, bool allowEmpty, bool max100)
        {
            string s = txt.Text.Trim().TrimEnd('%').Trim();
            float value;
            string rule = null;
            if (s.Length == 0 && (allowEmpty || currentValue == null)) return Tuple.Create(true, (float?)null);
            if (!float.TryParse(s, out value)) rule = "a percentage";
            else if (!allowNegative && value < 0) rule = "zero or more";
            else if (max100 && value > 100) rule = "100% or less";
            if (rule == null) return Tuple.Create(true, (float?)(value / 100f));
            Invalid(txt, fieldName, rule);
            txt.Text = currentValue.HasValue ? (currentValue.Value * 100f).ToString() + "%" : string.Empty;
            return Tuple.Create(false, currentValue);
        }
        #endregion

        #region Files and folders
        /// <summary>Runs action until it succeeds, up to retries more times, waiting delay ms between tries.</summary>
        private static bool Retry(string what, Action action, int retries, int delay, Logger logger, bool showError = false)
        {
            for (int attempt = 0; ; attempt++)
            {
                try { action(); return true; }
                catch (Exception ex)
                {
                    (logger ?? _logger).Warn(what + " failed (try " + (attempt + 1) + "): " + ex.Message);
                    if (attempt >= retries)
                    {
                        if (showError) ErrorDisplayForm.ShowError(ex);
                        return false;
                    }
                    Thread.Sleep(delay);
                }
            }
        }

        private static void ReleaseConnection(SQLiteConnection connection)
        {
            if (connection != null) connection.Close();
            SQLiteConnection.ClearAllPools();
        }

        public static bool FileCopy(string source, string destination, bool overwrite = false, int retries = 5, int delay = 1000, Logger logger = null, bool showError = true)
        {
            return Retry("Copy " + source + " to " + destination, () => File.Copy(source, destination, overwrite), retries, delay, logger, showError);
        }

        /// <summary>Closes the connection (and the pooled handles) that may hold the file before copying.</summary>
        public static bool FileCopy(string source, string destination, bool overwrite, SQLiteConnection connection, int retries = 5, int delay = 1000, Logger logger = null, bool showError = true)
        {
            ReleaseConnection(connection);
            return FileCopy(source, destination, overwrite, retries, delay, logger, showError);
        }

        public static bool FileMove(string source, string destination, SQLiteConnection connection, int retries = 5, int delay = 1000, Logger logger = null)
        {
            ReleaseConnection(connection);
            return FileMove(source, destination, retries, delay, logger);
        }

        public static bool FileMove(string source, string destination, int retries = 5, int delay = 1000, Logger logger = null)
        {
            return Retry("Move " + source + " to " + destination, () => { if (File.Exists(destination)) File.Delete(destination); File.Move(source, destination); }, retries, delay, logger);
        }

        /// <summary>Returns true when the file is gone afterwards.</summary>
        public static bool FileDeleteIfExists(string path, int retries = 5, int delay = 1000, Logger logger = null)
        {
            return Retry("Delete " + path, () => { if (File.Exists(path)) File.Delete(path); }, retries, delay, logger);
        }

        public static bool FileDeleteIfExists(string path, SQLiteConnection connection, int retries = 5, int delay = 1000, Logger logger = null)
        {
            ReleaseConnection(connection);
            return FileDeleteIfExists(path, retries, delay, logger);
        }

        public static bool MkDirIfNotExists(string path, int retries = 5, int delay = 1000, Logger logger = null)
        {
            return Retry("Create " + path, () => Directory.CreateDirectory(path), retries, delay, logger);
        }

        /// <summary>Returns true when the folder is gone afterwards.</summary>
        public static bool DirDeleteIfExists(string path, bool recursive = true, int retries = 5, int delay = 1000, Logger logger = null)
        {
            return Retry("Delete " + path, () => { if (Directory.Exists(path)) Directory.Delete(path, recursive); }, retries, delay, logger);
        }

        /// <summary>Copies the files of a folder, and with copySubDirs its sub-folders, overwriting what is there.</summary>
        public static bool DirectoryCopy(string source, string destination, bool copySubDirs, int retries = 5, int delay = 1000, Logger logger = null)
        {
            if (!MkDirIfNotExists(destination, retries, delay, logger)) return false;
            bool ok = true;
            foreach (string file in Directory.GetFiles(source))
                ok &= FileCopy(file, Path.Combine(destination, Path.GetFileName(file)), true, retries, delay, logger, false);
            if (copySubDirs)
                foreach (string dir in Directory.GetDirectories(source))
                    ok &= DirectoryCopy(dir, Path.Combine(destination, Path.GetFileName(dir)), true, retries, delay, logger);
            return ok;
        }

        /// <summary>The sub-folders matching pattern, or none when the folder can't be read.</summary>
        public static string[] GetSubDirectories(string path, string searchPattern, string description)
        {
            try { return Directory.GetDirectories(path, searchPattern); }
            catch (Exception ex)
            {
                _logger.Warn("Unable to read " + description + " folder " + path + ": " + ex.Message);
                return new string[0];
            }
        }

        public static FileStream NewFileStream(string path, FileMode mode, FileAccess access, int retries = 5, int delay = 1000, Logger logger = null)
        {
            FileStream fs = null;
            if (!Retry("Open " + path, () => fs = new FileStream(path, mode, access), retries, delay, logger))
                throw new IOException("Unable to open " + path);
            return fs;
        }

        public static StreamWriter NewStreamWriter(Stream stream, int retries = 5, int delay = 1000, Logger logger = null)
        {
            return new StreamWriter(stream);
        }

        public static StreamWriter NewStreamWriter(string path, bool append, int retries = 5, int delay = 1000, Logger logger = null)
        {
            StreamWriter sw = null;
            if (!Retry("Write " + path, () => sw = new StreamWriter(path, append), retries, delay, logger))
                throw new IOException("Unable to write " + path);
            return sw;
        }

        public static StreamWriter FileCreateText(string path, int retries = 5, int delay = 1000, Logger logger = null)
        {
            return NewStreamWriter(path, false, retries, delay, logger);
        }
        #endregion

        #region Program
        /// <summary>Opens a page of the help with the shell (a local file; nothing is fetched).</summary>
        public static void GoToHelp(string page)
        {
            string helpDir = Path.GetDirectoryName(Path.Combine(ApplicationInfo.StartupPath, Settings.Default.HelpFile));
            string[] parts = page.Split('#');
            string file = Path.Combine(helpDir, parts[0]);
            try
            {
                OpenWithShell(new Uri(file).AbsoluteUri + (parts.Length > 1 ? "#" + parts[1] : ""));
            }
            catch (Exception ex)
            {
                _logger.Warn("Unable to open help " + file + ": " + ex.Message);
            }
        }

        /// <summary>
        /// Opens a file, folder or address with the desktop's program for it. Mono's shell execute
        /// opens no folder, so off Windows the desktop's opener (xdg-open) is given it.
        /// </summary>
        public static void OpenWithShell(string target)
        {
            Process.Start(RunningOnUnix ? new ProcessStartInfo("xdg-open", "\"" + target + "\"") : new ProcessStartInfo(target) { UseShellExecute = true });
        }

        /// <summary>How many copies of this program are running, this one included.</summary>
        public static int GetCurrentNumberOfBEoptApplicationInstances()
        {
            Process current = Process.GetCurrentProcess();
            string exe = Path.GetFileName(Application.ExecutablePath);
            return Process.GetProcessesByName(current.ProcessName).Count(p =>
            {
                // Under Mono every program is named "mono": its command line tells them apart.
                try { return !RunningOnUnix || p.Id == current.Id || File.ReadAllText("/proc/" + p.Id + "/cmdline").Contains(exe); }
                catch { return false; }
            });
        }
        #endregion
    }
}
