/*
 * Wraps a metadata object and forwards its queries to InvokeMethod. The catalogs collection is
 * handed out as an Enum80 child, which is looked up by local name before one is created.
 */
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.Interop.Application1C.Objects
{
	public class Metadata:BaseMetadata,IMetadata
	{
		public Metadata(object parent):base(parent){}
		public Metadata(string localName, object parent):base(parent)
		{
			_localName=localName;
		}

		#region IMetadata Members

		/// <summary>
		/// A numeric result is turned into bool by DoubleToBool.
		/// </summary>
		public bool Selected()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Selected"));
		}
		public object Parent()
		{
			return InvokeMethod("Parent");
		}
		public string FullIdentifier()
		{
			return (string)InvokeMethod("FullIdentifier");
		}
		public object GetMetadataEnum(string Identifier)
		{
			return InvokeMethod("Enum",Identifier);
		}
		public object GetMetadataEnum(int ID)
		{
			return InvokeMethod("Enum",ID);
		}
		/// <summary>
		/// If GetChild returns an Enum80 named "Метаданные.Справочники", it is returned as is,
		/// without a new Update. A missing child, or one of another type (for which the as cast
		/// gives null), leads to a fresh Enum80 filled from the "Справочники" property.
		/// </summary>
		public Enum80 CreateReferences()
		{
			string localName = string.Format("{0}.{1}", "Метаданные", "Справочники");
			Enum80 findchild = GetChild(localName) as Enum80;
			if(findchild==null)
			{
				findchild = new Enum80(localName,this);
				findchild.Update(GetProperty("Справочники"));
			}
			return findchild;
		}
		#endregion
	}
}
