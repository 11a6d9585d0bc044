/*
 * Holds the per-credential Teldedex option, a single rotating-password flag. It offers value
 * equality, a shallow copy, and a merge that copies the flag from another instance only when a
 * multi-edit tag selects it.
 */
using CloudAdminCommon.Helper;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PlugInTeldedex.DataObjects
{
  public class TeldedexCredentialProperties : ICloneable
  {
    public bool UseRotatingPwd = false;

    public override bool Equals(object obj)
    {
      if (!(obj is TeldedexCredentialProperties)) { return false; }

      TeldedexCredentialProperties opobj = (TeldedexCredentialProperties)obj;

      return (this.UseRotatingPwd.Equals(opobj.UseRotatingPwd));
    }

    public override int GetHashCode()
    {
      return base.GetHashCode();
    }

    public object Clone()
    {
      return this.MemberwiseClone();
    }

    public void CustomizeWithMultiEditTags(object customizedProperties, List<string> multiEditTags)
    {
      if (customizedProperties is TeldedexCredentialProperties)
      {
        TeldedexCredentialProperties props = (TeldedexCredentialProperties)customizedProperties;

        // Only the "RotatingPwd" tag copies the flag. Without it the current value stays, and an
        // argument of another type changes nothing.
        if (multiEditTags.Contains("RotatingPwd")) { UseRotatingPwd = props.UseRotatingPwd; }
      }
    }
  }
}
