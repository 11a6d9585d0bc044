/*
 * Parses console arguments into properties. ReadArguments maps each switch name, without regard to
 * case, to a setter that converts the value and stores it. Text values must be non-empty, flags
 * default to true, and Guids and dates are parsed; a failed conversion ends parsing with false.
 * Properties not named on the command line keep their defaults: null, false, Guid.Empty, or
 * DateTime.MaxValue for the export dates.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// The command line of the console. Every switch has the form /name:value, or /name alone for
    /// an on/off switch (/name:true and /name:false also do). Names are the member names in any
    /// case; /instance names the environment to start (StartInstance). Ids are Guids, dates are
    /// read in the invariant culture (e.g. 2024-05-31).
    /// </summary>
    public class CmdLineArguments
    {
        public string ProfileFile { get; set; }
        public string SettingsFile { get; set; }
        public string DCS { get; set; }
        public string EnvironmentName { get; set; }
        public string ConfigFile { get; set; }
        public string StartInstance { get; set; }
        public string TraceFile { get; set; }
        public string PassThrough { get; set; }
        public bool NoEnvironmentSwitch { get; set; }
        public bool UpgradeCheckShowError { get; set; }
        public bool NoVideoRecording { get; set; }
        public bool UpgradeSilent { get; set; }
        public bool ActiveLogging { get; set; }
        public bool OnlyOneInstance { get; set; }
        public bool KillRdpDisconnect { get; set; }
        public bool DisconnectInThread { get; set; }
        public bool ResetLayout { get; set; }

        public bool LoginSubmit { get; set; }
        public string LoginUsername { get; set; }
        public string LoginPassword { get; set; }
        public string LoginDomain { get; set; }
        public bool LoginIntegrated { get; set; }
        /// <summary>"0": Windows account, "1": the program's own user.</summary>
        public string LoginMethod { get; set; }

        public string ImportLicenseFile { get; set; }
        /// <summary>
        /// Set by /rundataoptimizer; the switch name does not follow this property's spelling.
        /// </summary>
        public bool RunDataOptimzer { get; set; }

        public string SyncAction { get; set; }
        /// <summary>
        /// SyncId, ExportId and ImportId stay Guid.Empty when their switch is missing.
        /// </summary>
        public Guid SyncId { get; set; }
        public bool SyncAll { get; set; }
        public string SyncSourceFile { get; set; }
        public string SyncDeleteOption { get; set; }
        public string SyncOutputFile { get; set; }

        public string ExportAction { get; set; }
        public Guid ExportId { get; set; }
        public string ExportOutputFile { get; set; }
        /// <summary>Without /exportstartdate or /exportenddate, no bound (DateTime.MaxValue).</summary>
        public DateTime ExportStartDate { get; set; } = DateTime.MaxValue;
        public DateTime ExportEndDate { get; set; } = DateTime.MaxValue;

        public string ImportAction { get; set; }
        public Guid ImportId { get; set; }
        public string ImportSourceFile { get; set; }
        public string ImportOutputFile { get; set; }

        /// <summary>
        /// Takes the switches; false for an argument that is not a known switch or whose value
        /// does not fit it (the switches before it are kept).
        /// </summary>
        public bool ReadArguments(string[] args)
        {
            // Each key is the switch name without the slash. Besides /rundataoptimizer, /instance
            // is the only key that differs from its property's name: it fills StartInstance.
            Dictionary<string, Action<string>> switches = new Dictionary<string, Action<string>>(StringComparer.OrdinalIgnoreCase)
            {
                { "profilefile", v => ProfileFile = Text(v) },
                { "settingsfile", v => SettingsFile = Text(v) },
                { "dcs", v => DCS = Text(v) },
                { "environmentname", v => EnvironmentName = Text(v) },
                { "configfile", v => ConfigFile = Text(v) },
                { "instance", v => StartInstance = Text(v) },
                { "tracefile", v => TraceFile = Text(v) },
                { "passthrough", v => PassThrough = Text(v) },
                { "noenvironmentswitch", v => NoEnvironmentSwitch = Flag(v) },
                { "upgradecheckshowerror", v => UpgradeCheckShowError = Flag(v) },
                { "novideorecording", v => NoVideoRecording = Flag(v) },
                { "upgradesilent", v => UpgradeSilent = Flag(v) },
                { "activelogging", v => ActiveLogging = Flag(v) },
                { "onlyoneinstance", v => OnlyOneInstance = Flag(v) },
                { "killrdpdisconnect", v => KillRdpDisconnect = Flag(v) },
                { "disconnectinthread", v => DisconnectInThread = Flag(v) },
                { "resetlayout", v => ResetLayout = Flag(v) },
                { "loginsubmit", v => LoginSubmit = Flag(v) },
                { "loginusername", v => LoginUsername = Text(v) },
                { "loginpassword", v => LoginPassword = Text(v) },
                { "logindomain", v => LoginDomain = Text(v) },
                { "loginintegrated", v => LoginIntegrated = Flag(v) },
                { "loginmethod", v => LoginMethod = Text(v) },
                { "importlicensefile", v => ImportLicenseFile = Text(v) },
                { "rundataoptimizer", v => RunDataOptimzer = Flag(v) },
                { "syncaction", v => SyncAction = Text(v) },
                { "syncid", v => SyncId = Guid.Parse(Text(v)) },
                { "syncall", v => SyncAll = Flag(v) },
                { "syncsourcefile", v => SyncSourceFile = Text(v) },
                { "syncdeleteoption", v => SyncDeleteOption = Text(v) },
                { "syncoutputfile", v => SyncOutputFile = Text(v) },
                { "exportaction", v => ExportAction = Text(v) },
                { "exportid", v => ExportId = Guid.Parse(Text(v)) },
                { "exportoutputfile", v => ExportOutputFile = Text(v) },
                { "exportstartdate", v => ExportStartDate = DateTime.Parse(Text(v), CultureInfo.InvariantCulture) },
                { "exportenddate", v => ExportEndDate = DateTime.Parse(Text(v), CultureInfo.InvariantCulture) },
                { "importaction", v => ImportAction = Text(v) },
                { "importid", v => ImportId = Guid.Parse(Text(v)) },
                { "importsourcefile", v => ImportSourceFile = Text(v) },
                { "importoutputfile", v => ImportOutputFile = Text(v) }
            };

            // A null array is read as empty and returns true. Arguments are handled in order, and
            // a repeated switch keeps its last value.
            foreach (string arg in args ?? new string[0])
            {
                // Any argument not starting with "/", such as a bare file path, stops parsing with
                // false.
                if (!arg.StartsWith("/"))
                    return false;
                // Only the first colon splits the argument: /configfile:C:\a.cfg gives the name
                // "configfile" and the value "C:\a.cfg". /name with no colon passes a null value,
                // and /name: passes an empty one.
                int colon = arg.IndexOf(':');
                string name = colon < 0 ? arg.Substring(1) : arg.Substring(1, colon - 1);
                string value = colon < 0 ? null : arg.Substring(colon + 1);

                Action<string> set;
                // An unknown name, including the empty name from "/" or "/:x", returns false.
                if (!switches.TryGetValue(name, out set))
                    return false;
                // Text, Guid.Parse, DateTime.Parse and bool.Parse all signal a bad value with
                // FormatException, so each of them fails here with false.
                try
                {
                    set(value);
                }
                catch (FormatException)
                {
                    return false;
                }
            }
            // True means every argument was a known switch with a fitting value; it does not check
            // which switches were given.
            return true;
        }

        /// <summary>
        /// Rejects both /name and /name: for a value switch, so /syncid alone makes ReadArguments
        /// return false.
        /// </summary>
        private static string Text(string value)
        {
            if (string.IsNullOrEmpty(value))
                throw new FormatException("The switch needs a value.");
            return value;
        }

        /// <summary>
        /// /name and /name:true give true, and /name:False gives false because bool.Parse ignores
        /// case. /name:yes and /name: throw FormatException.
        /// </summary>
        private static bool Flag(string value)
        {
            return value == null || bool.Parse(value);
        }
    }
}
