/*
 * Contract for enumeration metadata; ItemList finds an item by identifier or numeric ID and Count
 * returns a double.
 */
namespace GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces
{
	/// <summary>
	/// Summary description for IMetadataEnum.
	/// </summary>
	public interface IMetadataEnum : IUpdate
	{
		string Identifier();
		string Present();
		string Description();

		string Synonym();
		double Count();
		object ItemList(string Identifier);
		object ItemList(int ID);
	}
}
