// Stand-in for the CommandLine library's 1.9-style CommandLine.Text help builder (heading, copyright, option list).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace CommandLine.Text
{
    public class HeadingInfo
    {
        private readonly string program, version;
        public HeadingInfo(string program, string version) { this.program = program; this.version = version; }
        public override string ToString() => string.IsNullOrEmpty(version) ? program : program + " " + version;
    }

    public class CopyrightInfo
    {
        private readonly string author;
        private readonly int year;
        public CopyrightInfo(string author, int year) { this.author = author; this.year = year; }
        public override string ToString() => "Copyright (C) " + year + " " + author;
    }

    public class HelpText
    {
        private readonly HeadingInfo heading;
        private readonly List<string> pre = new List<string>(), post = new List<string>();
        private readonly List<(string names, string text)> options = new List<(string, string)>();

        public HelpText(HeadingInfo heading) { this.heading = heading; }

        public bool AdditionalNewLineAfterOption { get; set; }
        public CopyrightInfo Copyright { get; set; }

        public void AddPreOptionsLine(string line) { pre.Add(line); }
        public void AddPostOptionsLine(string line) { post.Add(line); }

        public void AddOptions(object target)
        {
            foreach (var (member, o) in OptionAttribute.Find(target.GetType()))
            {
                string names = string.Join(", ", new[] { o.ShortName == null ? null : "-" + o.ShortName, o.LongName == null ? null : "--" + o.LongName }.Where(s => s != null));
                options.Add((names, (o.Required ? "Required. " : "") + o.HelpText));
            }
            var help = target.GetType().GetMethods().Select(m => m.GetCustomAttribute<HelpOptionAttribute>()).FirstOrDefault(a => a != null);
            if (help != null) options.Add(("--help", help.HelpText));
        }

        /// <summary>
        /// Option lines are never wrapped here; the library's HelpText wraps long option
        /// descriptions at its maximum display width.
        /// </summary>
        public override string ToString()
        {
            int width = options.Count == 0 ? 0 : options.Max(o => o.names.Length);
            var lines = new List<string> { heading?.ToString() };
            if (Copyright != null) lines.Add(Copyright.ToString());
            lines.AddRange(pre);
            foreach (var (names, text) in options)
            {
                lines.Add("  " + names.PadRight(width) + "    " + text);
                if (AdditionalNewLineAfterOption) lines.Add("");
            }
            lines.AddRange(post);
            return string.Join(Environment.NewLine, lines);
        }

        public static implicit operator string(HelpText help) => help.ToString();
    }
}
