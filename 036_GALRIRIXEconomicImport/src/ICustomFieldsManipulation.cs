namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for ICustomFieldsManipulation.
	/// </summary>
	public interface ICustomFieldsManipulation
	{		
		/// <summary>
		/// Creates a custom field with this name and value on the item and returns it.
		/// </summary>
		ICustomField AddCustomField(IEconomicItem em, string name, string value);
	}
}
