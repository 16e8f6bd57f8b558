/*
 * Contract for the configuration metadata root; GetMetadataEnum looks up an entry by identifier or
 * numeric ID and returns it untyped as object.
 */
using GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IMetadata.
	/// </summary>
	public interface IMetadata
	{
		bool			Selected		();
		object			Parent			();
		string			FullIdentifier	();
		string			Present			();
		object			GetMetadataEnum		(string Identifier);
		object			GetMetadataEnum		(int ID);
	}
}
