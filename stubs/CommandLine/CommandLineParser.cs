// Stand-in for the CommandLine library's 1.9-style parser: binds --long, --long=value and -s options onto fields or properties.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;

namespace CommandLine
{
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class OptionAttribute : Attribute
    {
        public OptionAttribute(string shortName, string longName) { ShortName = shortName; LongName = longName; }
        public string ShortName { get; }
        public string LongName { get; }
        public bool Required { get; set; }
        public string HelpText { get; set; }

        internal static IEnumerable<(MemberInfo member, OptionAttribute option)> Find(Type type) =>
            type.GetFields().Cast<MemberInfo>().Concat(type.GetProperties())
                .Select(m => (m, m.GetCustomAttribute<OptionAttribute>()))
                .Where(p => p.Item2 != null);
    }

    [AttributeUsage(AttributeTargets.Method)]
    public class HelpOptionAttribute : Attribute
    {
        public string HelpText { get; set; }
    }

    public class CommandLineParserSettings
    {
        public CommandLineParserSettings(TextWriter helpWriter) { HelpWriter = helpWriter; }
        public TextWriter HelpWriter { get; }
    }

    public interface ICommandLineParser
    {
        bool ParseArguments(string[] args, object options);
    }

    public class CommandLineParser : ICommandLineParser
    {
        private readonly CommandLineParserSettings settings;

        public CommandLineParser(CommandLineParserSettings settings) { this.settings = settings; }

        // Fails on an unknown option, a missing or bad value, a missing required option or --help; then writes the help text.
        public bool ParseArguments(string[] args, object options)
        {
            var known = OptionAttribute.Find(options.GetType()).ToList();
            var seen = new HashSet<OptionAttribute>();
            bool ok = true;
            for (int i = 0; ok && i < args.Length; i++)
            {
                string arg = args[i], value = null;
                (MemberInfo member, OptionAttribute option) hit = default;
                if (arg.StartsWith("--"))
                {
                    string name = arg.Substring(2);
                    int eq = name.IndexOf('=');
                    if (eq >= 0) { value = name.Substring(eq + 1); name = name.Substring(0, eq); }
                    hit = known.FirstOrDefault(p => p.option.LongName == name);
                }
                else if (arg.Length > 1 && arg[0] == '-')
                    hit = known.FirstOrDefault(p => p.option.ShortName == arg.Substring(1));
                // Grouped short switches such as -ab, and a value joined to a short name such as
                // -ofile, find no option here and so fail the parse, whereas the library's parser
                // accepts both.
                if (hit.member == null) { ok = false; break; }

                var field = hit.member as FieldInfo;
                var property = hit.member as PropertyInfo;
                Type type = field != null ? field.FieldType : property.PropertyType;
                if (value == null) value = type == typeof(bool) ? "true" : ++i < args.Length ? args[i] : null;
                try
                {
                    object converted = Convert.ChangeType(value ?? throw new FormatException(), type, CultureInfo.InvariantCulture);
                    if (field != null) field.SetValue(options, converted); else property.SetValue(options, converted);
                    seen.Add(hit.option);
                }
                catch (Exception) { ok = false; }
            }
            ok = ok && known.All(p => !p.option.Required || seen.Contains(p.option));

            var help = options.GetType().GetMethods().FirstOrDefault(m => m.IsDefined(typeof(HelpOptionAttribute), true));
            if (!ok && help != null && settings?.HelpWriter != null)
                settings.HelpWriter.WriteLine(help.Invoke(options, null));
            return ok;
        }
    }
}
