/*
 * Base for metadata wrappers. Identifier and Description read host properties and Present calls a
 * host method. Each result is cast to string, so a non-string value throws InvalidCastException.
 */
namespace GALRIRIX.Interop.Application1C.Objects.MetadataObject
{
	/// <summary>
	/// Summary description for BaseMetadata.
	/// </summary>
	public abstract class BaseMetadata:BaseObject
	{
		protected BaseMetadata(object parent):base(parent){}

		public virtual string Identifier()
		{
			return (string)GetProperty("Identifier");
		}
		public virtual string Description()
		{
			return (string)GetProperty("Description");
		}
		public virtual string Present()
		{
			return (string)InvokeMethod("Present");

		}
	}
}
