using System;


namespace PlugInVMware.DataObjects
{
	/// <summary>
	/// Additional ESX properties, saved in Database
	/// </summary>
	[Serializable()]
	public class EsxMachineProperties : ICloneable
	{
		#region Access properties

		/// <summary>
		/// Host to which this machine belongs
		/// </summary>
		public Guid EsxHostId = Guid.Empty;

		#endregion

		#region Overrides
		/// <summary>
		/// Equality uses only the host id; the hash stays reference-based.
		/// </summary>
		public override bool Equals(object obj)
		{
			if(!(obj is EsxMachineProperties))
				return false;
			EsxMachineProperties eap = (EsxMachineProperties)obj;
			return	EsxHostId.Equals(eap.EsxHostId);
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
