namespace GALRIRIX.Interop.Application1C.Objects.MetadataObject
{
	/// <summary>
	/// Summary description for MetadataItemEnum.
	/// </summary>
	public class MetadataItemEnum : BaseMetadata, Interfaces.MetadataInterfaces.IMetadataItemEnum
	{
		/// <summary>
		/// Adds nothing beyond the base members.
		/// </summary>
		public MetadataItemEnum(object parent):base(parent){}
	}
}
