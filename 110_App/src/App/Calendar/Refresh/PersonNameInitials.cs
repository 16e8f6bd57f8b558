/*
 * A two-field form holding initials-plus-surname (code 19) and full name (code 40), with its key
 * and title taken from StringTable.
 */
using App.Reporting2;
using App.Adapters;
using App.Appointments;
using App.Resources;
using Addresses;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh;


[ComVisible(true)]
public class PersonNameInitials : BaseForm
{
	/// <summary>
	/// The codes appear in the same order as the two fields.
	/// </summary>
	protected internal static long[] PersonCodes = new long[2] { 19L, 40L };

	[FormField(19L, "ИО_Фамилия", "____________")]
	[Caption("И.О. Фамилия")]
	protected XmlFieldElement InitialsField;

	[FormField(40L, "ФИО", "________________________")]
	[Caption("ФИО")]
	protected XmlFieldElement FullNameField;

	public PersonNameInitials()
		: base(StringTable.PersonNameKey(), ToggleState.Off, StringTable.PersonNameTitle())
	{
	}
}
