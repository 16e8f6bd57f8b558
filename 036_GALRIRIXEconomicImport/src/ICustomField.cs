namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Стандартный интерфейс для пользовательских полей
	/// </summary>
	public interface ICustomField
	{
		/// <summary>
		/// A custom field is a plain name/value pair of strings.
		/// </summary>
		string Name {get; set;}
		string Value {get; set;}
	}
}
