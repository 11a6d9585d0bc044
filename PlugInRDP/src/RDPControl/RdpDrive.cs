using System;

namespace PlugInRDP.RDPControl
{
    /// <summary>A local drive and whether it is redirected to the remote session; stored with the local resources.</summary>
    [Serializable]
    public class RdpDrive : ICloneable
    {
        public RdpDrive()
        {
        }

        public RdpDrive(string name, bool redirect, int index)
        {
            Name = name;
            Redirect = redirect;
            Index = index;
        }

        public string Name { get; set; }
        public bool Redirect { get; set; }
        /// <summary>The drive's place in the client's drive list.</summary>
        public int Index { get; set; }

        public object Clone()
        {
            return MemberwiseClone();
        }

        /// <summary>Equal when name, redirection and place are the same.</summary>
        public override bool Equals(object obj)
        {
            RdpDrive d = obj as RdpDrive;
            return d != null && Name == d.Name && Redirect == d.Redirect && Index == d.Index;
        }

        public override int GetHashCode()
        {
            return (Name ?? string.Empty).GetHashCode() ^ Index;
        }
    }

    /// <summary>A local device to redirect to the remote session; stored with the local resources.</summary>
    [Serializable]
    public class RdpDevice
    {
    }
}
