/*
 * Holds two strings for JSON. Surname is written and read under the key ID, and Patronymic under
 * the key extended, so JSON that uses the property names will not fill them. Both start null.
 */
namespace Reports2;

public class DebtorDetails
{
	private string surname;

	private string patronymic;

	[Newtonsoft.Json.JsonPropertyAttribute("ID")]
	public string Surname
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return surname;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			surname = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("extended")]
	public string Patronymic
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return patronymic;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			patronymic = value;
		}
	}
}
