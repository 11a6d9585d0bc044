using System;

namespace PlugInVMware.DataObjects
{
	/// <summary>
	///  Defines wich field to use for comparision
	/// </summary>
	public enum HyperVSyncField
	{
		/// <summary>
		/// Use IPv4 Address
		/// </summary>
		ByIPv4,
		/// <summary>
		/// Use IPv4 and MAC Address
		/// </summary>
		ByIPv4_MAC
	}


	/// <summary>
	/// Hyper-V sync properties saved to the database
	/// </summary>
	[Serializable()]
	public class HyperVSyncProperties : ICloneable
	{
		/// <summary>
		/// Last time synchronized
		/// </summary>
		public DateTime LastSync = DateTime.MinValue;

		/// <summary>
		/// Server to get sync information from
		/// </summary>
		public string HyperVHost;

		/// <summary>
		/// Credentials for server
		/// </summary>
		public Guid CredId;

		/// <summary>
		/// Sync type
		/// </summary>
		public SyncType SyncType;

		/// <summary>
		/// Field used for compare
		/// </summary>
		public HyperVSyncField CompareField;

		/// <summary>
		/// How to handle deleted items
		/// </summary>
		public CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions DeleteOption;

		/// <summary>
		/// Sync all hosts without folder structure
		/// </summary>
		public bool FlatSync;

		/// <summary>
		/// LastSync is included, so each successful sync makes the new object unequal to the old
		/// one. A null HyperVHost compares equal only to another null HyperVHost.
		/// </summary>
		public override bool Equals(object obj)
		{
			if(!(obj is HyperVSyncProperties))
				return false;
			
			HyperVSyncProperties esp = (HyperVSyncProperties)obj;
			return	(string.Equals(HyperVHost, esp.HyperVHost) &&
				CredId.Equals(esp.CredId) && SyncType.Equals(esp.SyncType) &&
				CompareField.Equals(esp.CompareField) &&
				DeleteOption.Equals(esp.DeleteOption) &&
				FlatSync.Equals(esp.FlatSync) &&
				LastSync.Equals(esp.LastSync));
		}
		
		/// <summary>
		/// The hash stays reference-based and does not match Equals.
		/// </summary>
		public override int GetHashCode()
		{
			return base.GetHashCode ();
		}
		public object Clone()
		{
			return base.MemberwiseClone();
		}
	}
}
