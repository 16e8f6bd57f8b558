/*
 * Enumeration metadata wrapper in which Count and both ItemList overloads call the host's Value
 * method. Count calls it with no argument and unboxes the result as double; ItemList passes an
 * identifier or ID to fetch one item.
 */
namespace GALRIRIX.Interop.Application1C.Objects.MetadataObject
{
	/// <summary>
	/// Summary description for MetadataEnum.
	/// </summary>
	public class MetadataEnum: BaseMetadata, Interfaces.MetadataInterfaces.IMetadataEnum
	{
		public MetadataEnum(object parent):base(parent){}
		public string Synonym()
		{
			return (string)InvokeMethod("Synonym");
		}

		public double Count()
		{
			return (double)InvokeMethod("Value");
		}
		public object ItemList(string Identifier)
		{
			return InvokeMethod("Value", Identifier);
		}
		public object ItemList(int ID)
		{
			return InvokeMethod("Value", ID);
		}
	}
}
