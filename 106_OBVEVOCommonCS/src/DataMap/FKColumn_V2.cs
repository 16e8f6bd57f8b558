/*
 * Describes foreign-key columns that hold a GUID (SQL uniqueidentifier, 16 bytes) and record the
 * table they point to. FKGuidFieldD adds that target table to the UFieldD base and carries it
 * through custom serialization under the key "link_to". CFKGuidFieldD inherits all of this
 * unchanged. The ForeignKey interface exposes the target so callers can read it without knowing
 * the concrete field type.
 */
using System;
using System.Data;
using System.Runtime.Serialization;

namespace OBVEVO.Common.CS.DataMap
{
	/// <summary>
	/// Serializable, so the field's state can travel with a table description. The link itself
	/// is passed in, restored on deserialization, or set later through SetLinkTo.
	/// </summary>
	[Serializable]
	public class FKGuidFieldD : UFieldD, ForeignKey
	{
		ITableD link_to;

		public ITableD LinkTo
		{
			get { return link_to; }
		}

		public void SetLinkTo(ITableD link_to)
		{
			this.link_to = link_to; 
		}

		public FKGuidFieldD(TableDList list, string _SourceColumn, ITableD link_to, string description)
			: base(list, _SourceColumn, SqlDbType.UniqueIdentifier, 16, description)
		{
			this.link_to = link_to;
		}
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// This key must match the one read in the deserialization constructor, or restored
			// fields lose their target table.
			info.AddValue("link_to", this.link_to);
		}
		#region Serialization
		protected FKGuidFieldD(SerializationInfo info, StreamingContext context): base(info, context)
		{
			this.link_to = (ITableD)info.GetValue("link_to", typeof(ITableD));
		}
		#endregion
	}

	[Serializable]
	public class CFKGuidFieldD : FKGuidFieldD
	{
		public CFKGuidFieldD(TableDList list, string _SourceColumn, ITableD link_to, string description) : base(list, _SourceColumn, link_to, description)
		{
		}
		#region Serialization
		protected CFKGuidFieldD(SerializationInfo info, StreamingContext context): base(info, context) {}
		#endregion
	}

	public interface ForeignKey
	{
	  ITableD LinkTo
	  {
	    get;
	  }
	}
}
