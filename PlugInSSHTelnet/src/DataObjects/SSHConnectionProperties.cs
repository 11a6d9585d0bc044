using System;
using System.Collections.Generic;
using CloudAdminAPI.Interfaces;

namespace PlugInSSHTelnet.DataObjects;
/// <summary>
/// SSH settings of a connection, handed to PuTTY when the connection opens.
/// </summary>
public class SSHConnectionProperties : ICloneable, IMultiEditCustomizeProperties
{
    public override bool Equals(object obj)
    {
        if (!(obj is SSHConnectionProperties))
        {
            return false;
        }
        SSHConnectionProperties other = (SSHConnectionProperties)obj;
        return Compression == other.Compression && Port == other.Port && PuTTYSession == other.PuTTYSession
            && AppendLogFile == other.AppendLogFile && Logfile == other.Logfile
            && RemoteCommand == other.RemoteCommand && PseudoTerminal == other.PseudoTerminal;
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    public object Clone()
    {
        return MemberwiseClone();
    }

    /// <summary>
    /// Copies only the fields whose tag is listed. The remote command and the pseudo-terminal
    /// switch share the tag SshRemoteCommand, as their two check boxes on the page do.
    /// </summary>
    public void CustomizeWithMultiEditTags(object customizedProperties, List<string> multiEditTags)
    {
        if (customizedProperties is SSHConnectionProperties)
        {
            SSHConnectionProperties source = (SSHConnectionProperties)customizedProperties;
            if (multiEditTags.Contains("SshCompression"))
            {
                Compression = source.Compression;
            }
            if (multiEditTags.Contains("SshPort"))
            {
                Port = source.Port;
            }
            if (multiEditTags.Contains("SshSession"))
            {
                PuTTYSession = source.PuTTYSession;
            }
            if (multiEditTags.Contains("SshLogfile"))
            {
                Logfile = source.Logfile;
            }
            if (multiEditTags.Contains("SshAppendLog"))
            {
                AppendLogFile = source.AppendLogFile;
            }
            if (multiEditTags.Contains("SshRemoteCommand"))
            {
                RemoteCommand = source.RemoteCommand;
                PseudoTerminal = source.PseudoTerminal;
            }
        }
    }

    public bool Compression = false;
    /// <summary>
    /// Kept as a string like the Telnet port; an empty or unreadable value means PuTTY's default.
    /// </summary>
    public string Port = "22";
    /// <summary>
    /// Stored PuTTY session loaded before the other settings; empty for none.
    /// </summary>
    public string PuTTYSession = "Default Settings";
    public bool AppendLogFile = false;
    public string Logfile = string.Empty;
    /// <summary>
    /// File whose content PuTTY sends as the remote command instead of starting a shell.
    /// </summary>
    public string RemoteCommand = string.Empty;
    /// <summary>
    /// Asks for a pseudo-terminal even when a remote command is given.
    /// </summary>
    public bool PseudoTerminal = false;
}
