using System;

namespace PlugInVMware.DataObjects
{
	/// <summary>
	/// ESX access properties, saved in Database
	/// </summary>
	[Serializable()]
	public class EsxAccessProperties : ICloneable
	{
		#region Access properties

		/// <summary>
		/// Use credentials specified in Sync settings
		/// </summary>
		public bool UseSyncCreds = true;

		/// <summary>
		/// Credentials for this connection
		/// </summary>
		public Guid CredId;
		#endregion

		#region Overrides
		/// <summary>
		/// Two instances are equal when both fields match; the hash is still reference-based, so
		/// this type is not fit as a dictionary key.
		/// </summary>
		public override bool Equals(object obj)
		{
			if(!(obj is EsxAccessProperties))
				return false;
			EsxAccessProperties eap = (EsxAccessProperties)obj;
			return	(UseSyncCreds.Equals(eap.UseSyncCreds) &&
				CredId.Equals(eap.CredId));
		}
		
		public override int GetHashCode()
		{
			return base.GetHashCode ();
		}
		public object Clone()
		{
			return base.MemberwiseClone();
		}
		#endregion
	}
}
