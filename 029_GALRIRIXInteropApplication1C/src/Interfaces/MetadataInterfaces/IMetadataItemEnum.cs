namespace GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces
{
	/// <summary>
	/// Summary description for IMetadataItemEnum.
	/// </summary>
	public interface IMetadataItemEnum : IUpdate
	{
		/// <summary>
		/// Enumeration item metadata.
		/// </summary>
		string Identifier();
		string Description();
		string Present();
	}
}
