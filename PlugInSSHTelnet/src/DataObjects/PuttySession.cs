/*
 * Holds a named group of typed registry values: a session keeps its name and a list of items, each
 * pairing a value name, a RegistryValueKind and the raw value. Sessions compare equal by Name
 * alone.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI;
using Microsoft.Win32;
using CloudAdminAPI.Interfaces;

namespace PlugInSSHTelnet.DataObjects;
public class PuttySession
{
    public override bool Equals(object obj)
    {
        if (!(obj is PuttySession))
        {
            return false;
        }
        PuttySession other = (PuttySession)obj;
        // Ordinal, case-sensitive comparison, so names differing only in letter case are unequal.
        return Name.Equals(other.Name);
    }

    public override int GetHashCode()
    {
        return base.GetHashCode();
    }

    public string Name = string.Empty;
    public List<PuttySessionItem> Items = new List<PuttySessionItem>();
}

public class PuttySessionItem
{
    public string Name = string.Empty;
    public RegistryValueKind Kind = RegistryValueKind.None;
    public object Value;
}
