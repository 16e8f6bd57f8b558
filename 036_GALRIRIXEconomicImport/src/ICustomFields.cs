using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for ICustomFields.
	/// </summary>
	public interface ICustomFields
	{
		/// <summary>
		/// The non-generic IList holds the custom fields.
		/// </summary>
		IList CustomFields {get;}
	}
}
