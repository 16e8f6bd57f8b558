namespace OBVEVO.Model.Base
{
	/// <summary>
	/// One address level, holding its display text and its id. Both default to empty strings, never
	/// null.
	/// </summary>
	public class AddressField
	{
		public string text = "";
		public string id = "";
	} // end of class AddressField
} // end of namespace OBVEVO.Model.Base
