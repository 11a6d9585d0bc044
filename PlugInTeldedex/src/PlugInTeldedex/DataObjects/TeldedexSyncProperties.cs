/*
 * Holds the sync options stored on a sync folder: which vault kinds to import, how deletions are
 * handled and when the last sync ran. Equality compares every field, and Clone makes a shallow
 * copy.
 */
using CloudAdminCommon.Helper;
using System;
using System.Xml.Serialization;

namespace PlugInTeldedex.DataObjects
{
  public class TeldedexSyncProperties : ICloneable
  {
    public bool SyncPublicObjects = true;
    public bool SyncPrivateObjects = true;
    public bool SyncRotatingPwd = true;
    public bool FlatSync = true;
    /// <summary>
    /// Stays at DateTime.MinValue until a successful sync stamps the UTC time. Because equality
    /// includes it, two otherwise identical settings differ after a sync.
    /// </summary>
    public DateTime LastSync = DateTime.MinValue;
    /// <summary>
    /// Copied unchanged into SyncOptions.DeleteOption when SyncTeldedex runs.
    /// </summary>
    public SyncOptions.SyncDeleteOptions DeleteOption;

    public override bool Equals(object obj)
    {
      if (!(obj is TeldedexSyncProperties)) { return false; }

      TeldedexSyncProperties opobj = (TeldedexSyncProperties)obj;

      return (this.FlatSync.Equals(opobj.FlatSync) &&
              this.DeleteOption.Equals(opobj.DeleteOption) &&
              this.SyncPublicObjects.Equals(opobj.SyncPublicObjects) &&
              this.SyncPrivateObjects.Equals(opobj.SyncPrivateObjects) &&
              this.SyncRotatingPwd.Equals(opobj.SyncRotatingPwd) &&
              this.LastSync.Equals(opobj.LastSync));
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
