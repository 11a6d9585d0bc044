/*
 * Holds one connection's VNC settings as public fields with defaults. Equals compares them field
 * by field, Clone copies them, and CustomizeWithMultiEditTags takes over from another instance
 * just the fields whose tags are listed. VncClientControl.Connect reads Port, Encoding,
 * SharedConnection and EnableAutoReconnect from this object when it builds the viewer's command
 * line.
 */
using System;
using System.Collections.Generic;
using CloudAdminAPI.Interfaces;

namespace PlugInVNC.DataObjects
{
    /// <summary>
    /// VNC settings of a connection, handed to the viewer when the connection opens.
    /// </summary>
    public class VNCConnectionProperties : ICloneable, IMultiEditCustomizeProperties
    {
        /// <summary>
        /// Kept as a string like the other connection ports; an empty or unreadable value means
        /// the VNC default 5900.
        /// </summary>
        public string Port = "5900";
        public VNCAuthenticationTypes AuthenticationMode = VNCAuthenticationTypes.VNC;
        /// <summary>
        /// Tight is one of the four encodings Connect passes to the viewer as preferred; a value
        /// such as RRE adds no encoding option, so the viewer picks its own.
        /// </summary>
        public VNCEncodingTypes Encoding = VNCEncodingTypes.Tight;
        public bool CopyRect = true;
        public bool SharedConnection = true;
        public bool EnableAutoReconnect = false;
        /// <summary>
        /// The default None goes with an empty ProxyIP, ProxyPort 0 and an empty
        /// ProxyCredentialsId.
        /// </summary>
        public VNCProxyTypes ProxyType = VNCProxyTypes.None;
        public string ProxyIP = string.Empty;
        public int ProxyPort = 0;
        public Guid ProxyCredentialsId = Guid.Empty;

        /// <summary>
        /// Any object that is not a VNCConnectionProperties, null included, is unequal. Port and
        /// ProxyIP compare as strings, so "5900" and "05900" differ even though both parse to the
        /// same port.
        /// </summary>
        public override bool Equals(object obj)
        {
            VNCConnectionProperties other = obj as VNCConnectionProperties;
            return other != null && Port == other.Port && AuthenticationMode == other.AuthenticationMode
                && Encoding == other.Encoding && CopyRect == other.CopyRect && SharedConnection == other.SharedConnection
                && EnableAutoReconnect == other.EnableAutoReconnect && ProxyType == other.ProxyType
                && ProxyIP == other.ProxyIP && ProxyPort == other.ProxyPort && ProxyCredentialsId == other.ProxyCredentialsId;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// A shallow copy is enough: every field is a value type or an immutable string, so the
        /// clone shares nothing that either side can change.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }

        /// <summary>Copies only the fields whose tag is listed (the page's "MultiEdit:" tags).</summary>
        public void CustomizeWithMultiEditTags(object customizedProperties, List<string> multiEditTags)
        {
            // Any other object, null included, leaves this instance unchanged.
            VNCConnectionProperties source = customizedProperties as VNCConnectionProperties;
            if (source == null)
                return;
            // Each known tag copies one field, and unlisted tags change nothing; for example, the
            // tags VncPort and VncProxyPort copy Port and ProxyPort and leave all other fields as
            // they are.
            if (multiEditTags.Contains("VncPort"))
                Port = source.Port;
            if (multiEditTags.Contains("VncAuthentication"))
                AuthenticationMode = source.AuthenticationMode;
            if (multiEditTags.Contains("VncEncoding"))
                Encoding = source.Encoding;
            if (multiEditTags.Contains("VncCopyRect"))
                CopyRect = source.CopyRect;
            if (multiEditTags.Contains("VncSharedConnection"))
                SharedConnection = source.SharedConnection;
            if (multiEditTags.Contains("VncEnableAutoReconnect"))
                EnableAutoReconnect = source.EnableAutoReconnect;
            if (multiEditTags.Contains("VncProxyType"))
                ProxyType = source.ProxyType;
            if (multiEditTags.Contains("VncProxyIpAddress"))
                ProxyIP = source.ProxyIP;
            if (multiEditTags.Contains("VncProxyPort"))
                ProxyPort = source.ProxyPort;
            if (multiEditTags.Contains("VncProxyCredentials"))
                ProxyCredentialsId = source.ProxyCredentialsId;
        }
    }
}
