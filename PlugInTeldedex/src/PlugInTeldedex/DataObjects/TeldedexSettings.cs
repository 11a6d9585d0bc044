/*
 * Holds the Teldedex connection settings, namely the server address and the OAuth client id and
 * secret. They are compared field by field and copied shallowly.
 */
using CloudAdminCommon.Helper;
using System;
using System.Xml.Serialization;

namespace PlugInTeldedex.DataObjects
{
  public class TeldedexSettings : ICloneable
  {
    /// <summary>
    /// Prefixes every endpoint URL as "{0}/...". With HostIp H, the token endpoint becomes H +
    /// "/login/oauth2/token", so the value needs scheme and host but no trailing slash.
    /// </summary>
    public String HostIp = string.Empty;
    public String ClientId = string.Empty;
    public String ClientSecret = string.Empty;

    public override bool Equals(object obj)
    {
      if (!(obj is TeldedexSettings)) { return false; }

      TeldedexSettings opobj = (TeldedexSettings) obj;

      return (this.HostIp.Equals(opobj.HostIp) &&
              this.ClientId.Equals(opobj.ClientId) &&
              this.ClientSecret.Equals(opobj.ClientSecret));
    }

    public override int GetHashCode()
    {
      return base.GetHashCode();
    }

    public object Clone()
    {
      return this.MemberwiseClone();
    }
  }
}
