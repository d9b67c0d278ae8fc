// Stand-in for the external time-series viewer program: "DView.exe [/i n] file ..." lists the columns of the weather (.epw) and CSV files it is handed and plots the selected ones.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

static class Program
{
    private class Series
    {
        public string Name;
        public double[] Values;
        public override string ToString() => Name;
    }

    // The weather fields listed from an EPW data line, by column.
    private static readonly Dictionary<int, string> EpwFields = new Dictionary<int, string>
    {
        {6, "Dry Bulb Temperature [C]"}, {7, "Dew Point Temperature [C]"}, {8, "Relative Humidity [%]"}, {9, "Atmospheric Pressure [Pa]"},
        {13, "Global Horizontal Radiation [Wh/m2]"}, {14, "Direct Normal Radiation [Wh/m2]"}, {15, "Diffuse Horizontal Radiation [Wh/m2]"},
        {20, "Wind Direction [deg]"}, {21, "Wind Speed [m/s]"}
    };
    private static readonly Color[] Colors = { Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple };

    [STAThread]
    private static void Main(string[] args)
    {
        var list = new ListBox { Dock = DockStyle.Left, Width = 320, IntegralHeight = false, SelectionMode = SelectionMode.MultiExtended };
        for (int a = 0; a < args.Length; a++)
        {
            if (args[a] == "/i")
                a++; // "/i n" is a start-up option of the viewer: no file
            else
                list.Items.AddRange(Read(args[a]).ToArray());
        }
        var plot = new Panel { Dock = DockStyle.Fill, BackColor = Color.White };
        plot.Paint += (s, e) => Draw(e.Graphics, plot, list.SelectedItems.Cast<Series>().ToList());
        plot.Resize += (s, e) => plot.Invalidate();
        list.SelectedIndexChanged += (s, e) => plot.Invalidate();
        if (list.Items.Count > 0)
            list.SelectedIndex = 0;
        var form = new Form { Text = "DView - " + string.Join(", ", args.Where(File.Exists).Select(Path.GetFileName)), ClientSize = new Size(1000, 600) };
        form.Controls.Add(plot);
        form.Controls.Add(list);
        Application.Run(form);
    }

    // A column is listed when every data line holds a number in it. CSV files name their columns in the
    // last header line (the lines before the first one with a number after its first cell).
    private static IEnumerable<Series> Read(string path)
    {
        string[] lines = File.ReadAllLines(path).Where(l => l.Trim().Length > 0).ToArray();
        bool epw = Path.GetExtension(path).Equals(".epw", StringComparison.OrdinalIgnoreCase);
        int head = epw ? 8 : lines.TakeWhile(l => !l.Split(',').Skip(1).Any(IsNumber)).Count();
        List<string[]> rows = lines.Skip(head).Select(l => l.Split(',')).ToList();
        string[] names = head > 0 ? lines[head - 1].Split(',') : new string[0];
        int columns = rows.Count > 0 ? rows[0].Length : 0;
        for (int c = 0; c < columns; c++)
        {
            string name = epw ? (EpwFields.ContainsKey(c) ? EpwFields[c] : null) : (c < names.Length ? names[c].Trim() : "Column " + (c + 1));
            if (name != null && rows.All(r => c < r.Length && IsNumber(r[c])))
                yield return new Series { Name = Path.GetFileName(path) + ": " + name, Values = rows.Select(r => double.Parse(r[c], CultureInfo.InvariantCulture)).ToArray() };
        }
    }

    private static bool IsNumber(string s) => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out _);

    // Lines of the selected series against the hour, on one value axis.
    private static void Draw(Graphics g, Control plot, List<Series> selected)
    {
        if (selected.Count == 0)
            return;
        double min = selected.Min(x => x.Values.Min()), max = selected.Max(x => x.Values.Max());
        if (max == min)
            max = min + 1;
        int n = selected.Max(x => x.Values.Length);
        Rectangle r = Rectangle.Inflate(plot.ClientRectangle, -60, -30);
        g.DrawRectangle(Pens.Gray, r);
        g.DrawString(max.ToString("G4"), plot.Font, Brushes.Black, 4, r.Top);
        g.DrawString(min.ToString("G4"), plot.Font, Brushes.Black, 4, r.Bottom - 14);
        g.DrawString("hour 1 to " + n, plot.Font, Brushes.Black, r.Left, r.Bottom + 6);
        for (int k = 0; k < selected.Count; k++)
        {
            using (var pen = new Pen(Colors[k % Colors.Length], 1.5f))
            {
                PointF[] points = selected[k].Values.Select((y, i) => new PointF(r.Left + r.Width * i / (float)Math.Max(n - 1, 1), (float)(r.Bottom - r.Height * (y - min) / (max - min)))).ToArray();
                if (points.Length > 1)
                    g.DrawLines(pen, points);
                g.DrawString(selected[k].Name, plot.Font, new SolidBrush(pen.Color), r.Left + 6, r.Top + 6 + 16 * k);
            }
        }
    }
}
