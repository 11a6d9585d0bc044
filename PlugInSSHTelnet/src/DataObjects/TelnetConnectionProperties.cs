/*
 * Holds Telnet connection settings: a port kept as text and a PuTTY session name, defaulting to
 * "23" and "Default Settings". Equality compares both fields, Clone gives an independent copy, and
 * multi-edit copies only the tagged fields from another instance.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI;
using CloudAdminAPI.Interfaces;

namespace PlugInSSHTelnet.DataObjects;
public class TelnetConnectionProperties : ICloneable, IMultiEditCustomizeProperties
{
    public override bool Equals(object obj)
    {
        if (!(obj is TelnetConnectionProperties))
        {
            return false;
        }
        TelnetConnectionProperties other = (TelnetConnectionProperties)obj;
        // Ports compare as text, so "23" and "023" differ.
        return Port.Equals(other.Port) && PuTTYSession.Equals(other.PuTTYSession);
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    public object Clone()
    {
        // A shallow copy suffices here because both fields are immutable strings.
        return MemberwiseClone();
    }

    /// <summary>
    /// With tags ["TelnetPort"], only Port is taken from the source and PuTTYSession keeps its
    /// value; a source of any other type changes nothing.
    /// </summary>
    public void CustomizeWithMultiEditTags(object customizedProperties, List<string> multiEditTags)
    {
        if (customizedProperties is TelnetConnectionProperties)
        {
            TelnetConnectionProperties source = (TelnetConnectionProperties)customizedProperties;
            if (multiEditTags.Contains("TelnetPort"))
            {
                Port = source.Port;
            }
            if (multiEditTags.Contains("TelnetSession"))
            {
                PuTTYSession = source.PuTTYSession;
            }
        }
    }

    public string Port = "23";
    public string PuTTYSession = "Default Settings";
}
