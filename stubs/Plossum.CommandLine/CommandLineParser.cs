// Stand-in for the Plossum.CommandLine library, which no package registry here serves. It holds
// only the members the wrapper console uses: options are declared with attributes on a class,
// read from the process's own arguments and written to that class's String and Boolean properties.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace Plossum.CommandLine
{
    [Flags]
    public enum OptionStyles
    {
        None = 0,
        LongUnix = 1,
        Group = 2,
        File = 4
    }

    public enum OptionGroupRequirement
    {
        None,
        All
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class CommandLineManagerAttribute : Attribute
    {
        public string ApplicationName { get; set; }
        public string Copyright { get; set; }
        public OptionStyles EnabledOptionStyles { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class CommandLineOptionGroupAttribute : Attribute
    {
        public CommandLineOptionGroupAttribute(string id)
        {
            Id = id;
        }

        public string Id { get; }
        public string Name { get; set; }
        public OptionGroupRequirement Require { get; set; }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public class CommandLineOptionAttribute : Attribute
    {
        public string Name { get; set; }
        public string Aliases { get; set; }
        public string Description { get; set; }
        public string GroupId { get; set; }
    }

    public class CommandLineParser
    {
        private readonly object options;
        private readonly CommandLineManagerAttribute manager;
        private readonly List<CommandLineOptionGroupAttribute> groups;
        private readonly List<(PropertyInfo Property, CommandLineOptionAttribute Option)> declared;
        private readonly List<string> errors = new List<string>();

        public CommandLineParser(object options)
        {
            this.options = options;
            Type type = options.GetType();
            manager = type.GetCustomAttribute<CommandLineManagerAttribute>() ?? new CommandLineManagerAttribute();
            groups = type.GetCustomAttributes<CommandLineOptionGroupAttribute>().ToList();
            declared = type.GetProperties(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance)
                .Select(p => (p, p.GetCustomAttribute<CommandLineOptionAttribute>()))
                .Where(d => d.Item2 != null)
                .ToList();
            UsageInfo = new UsageInfo(this);
        }

        public bool HasErrors => errors.Count > 0;

        public UsageInfo UsageInfo { get; }

        internal CommandLineManagerAttribute Manager => manager;
        internal IEnumerable<CommandLineOptionGroupAttribute> Groups => groups;
        internal IEnumerable<CommandLineOptionAttribute> OptionsOf(string groupId) =>
            declared.Where(d => d.Option.GroupId == groupId).Select(d => d.Option);
        internal IReadOnlyList<string> Errors => errors;

        public void Parse()
        {
            Parse(Environment.GetCommandLineArgs().Skip(1).ToArray());
        }

        private void Parse(string[] args)
        {
            errors.Clear();
            var seen = new HashSet<CommandLineOptionAttribute>();
            var queue = new Queue<string>(ExpandFiles(args));
            while (queue.Count > 0)
            {
                string arg = queue.Dequeue();
                if (arg.StartsWith("--") && Enabled(OptionStyles.LongUnix))
                {
                    Apply(Find(arg.Substring(2), true), arg, queue, seen);
                }
                else if (arg.StartsWith("-") && arg.Length > 1)
                {
                    string names = arg.Substring(1);
                    if (names.Length > 1 && Find(names, false) == null && Enabled(OptionStyles.Group))
                    {
                        foreach (char letter in names)
                            Apply(Find(letter.ToString(), false), "-" + letter, queue, seen);
                    }
                    else
                    {
                        Apply(Find(names, false), arg, queue, seen);
                    }
                }
                else
                {
                    errors.Add("Unexpected argument \"" + arg + "\"");
                }
            }

            foreach (var group in groups.Where(g => g.Require == OptionGroupRequirement.All))
            {
                foreach (var missing in OptionsOf(group.Id).Where(o => !seen.Contains(o)))
                    errors.Add("Missing required option \"" + missing.Name + "\"");
            }
        }

        private IEnumerable<string> ExpandFiles(IEnumerable<string> args)
        {
            foreach (string arg in args)
            {
                if (arg.StartsWith("@") && Enabled(OptionStyles.File))
                {
                    string path = arg.Substring(1);
                    if (!File.Exists(path))
                    {
                        errors.Add("Option file \"" + path + "\" not found");
                        continue;
                    }
                    foreach (string line in File.ReadAllLines(path).Where(l => l.Trim().Length > 0))
                        yield return line.Trim();
                }
                else
                {
                    yield return arg;
                }
            }
        }

        private bool Enabled(OptionStyles style) => (manager.EnabledOptionStyles & style) == style;

        private (PropertyInfo Property, CommandLineOptionAttribute Option)? Find(string name, bool isLong)
        {
            foreach (var d in declared)
            {
                bool matches = isLong
                    ? (d.Option.Aliases ?? "").Split(',', ' ').Contains(name)
                    : d.Option.Name == name;
                if (matches)
                    return d;
            }
            return null;
        }

        private void Apply((PropertyInfo Property, CommandLineOptionAttribute Option)? found, string arg, Queue<string> queue, HashSet<CommandLineOptionAttribute> seen)
        {
            if (found == null)
            {
                errors.Add("Unknown option \"" + arg + "\"");
                return;
            }
            PropertyInfo property = found.Value.Property;
            if (property.PropertyType == typeof(bool))
            {
                property.SetValue(options, true);
            }
            else if (queue.Count == 0 || queue.Peek().StartsWith("-"))
            {
                errors.Add("Missing value for option \"" + arg + "\"");
                return;
            }
            else
            {
                property.SetValue(options, queue.Dequeue());
            }
            seen.Add(found.Value.Option);
        }
    }

    public class UsageInfo
    {
        private readonly CommandLineParser parser;

        internal UsageInfo(CommandLineParser parser)
        {
            this.parser = parser;
        }

        public string ToString(int width, bool includeErrors)
        {
            var text = new StringBuilder();
            text.AppendLine(parser.Manager.ApplicationName);
            text.AppendLine(parser.Manager.Copyright);
            foreach (var group in parser.Groups)
            {
                text.AppendLine();
                text.AppendLine(group.Name + ":");
                foreach (var option in parser.OptionsOf(group.Id))
                {
                    string names = "  -" + option.Name + (string.IsNullOrEmpty(option.Aliases) ? "" : ", --" + option.Aliases);
                    Wrap(text, names.PadRight(16), option.Description ?? "", width);
                }
            }
            if (includeErrors && parser.Errors.Count > 0)
            {
                text.AppendLine();
                text.AppendLine("Errors:");
                foreach (string error in parser.Errors)
                    Wrap(text, "  ", error, width);
            }
            return text.ToString();
        }

        private static void Wrap(StringBuilder text, string head, string body, int width)
        {
            string line = head;
            foreach (string word in body.Split(' ', StringSplitOptions.RemoveEmptyEntries))
            {
                if (line.Length + word.Length + 1 > width && line.Length > head.Length)
                {
                    text.AppendLine(line.TrimEnd());
                    line = new string(' ', head.Length);
                }
                line += (line.Length > head.Length ? " " : "") + word;
            }
            text.AppendLine(line.TrimEnd());
        }
    }
}
