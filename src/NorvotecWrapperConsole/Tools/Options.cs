/*
 * Declares the command-line options that Plossum fills for Main: the norvotec type, the JSON input
 * and the function name in a group where all are required, plus a help switch in a group with no
 * requirement. Long Unix-style names, option grouping and option files are enabled.
 */
using System;
using Plossum.CommandLine;

namespace NorvotecWrapperConsole.Tools
{
    [CommandLineManager(ApplicationName = "Universal Wrapper Console", Copyright = "Copyright (C) Sample Author 2014", EnabledOptionStyles = OptionStyles.LongUnix | OptionStyles.Group | OptionStyles.File)]
    [CommandLineOptionGroup("commands", Name = "Commands", Require = OptionGroupRequirement.None)]
    [CommandLineOptionGroup("options", Name = "Require Options", Require = OptionGroupRequirement.All)]
    class Options
    {
        /// <summary>
        /// Each option has a one-letter name and a long alias, and leaving out any option in this
        /// group sets HasErrors.
        /// </summary>
        [CommandLineOption(Name = "t", Aliases = "type", Description = "norvotec type", GroupId = "options")]
        public String NorvotecType { get; set; }
        [CommandLineOption(Name = "j", Aliases = "json", Description = "input for function", GroupId = "options")]
        public String Json { get; set; }
        [CommandLineOption(Name = "n", Aliases = "name", Description = "function name", GroupId = "options")]
        public String FunctionName { get; set; }

        /// <summary>
        /// This option is in the group with no requirement, so it can be given alone.
        /// </summary>
        [CommandLineOption(Name = "h", Aliases = "help", Description = "Shows this help text", GroupId = "commands")]
        public Boolean Help { get; set; }
    }
}
