/*
 * Base class for the address sheets. The constructor resets the four address field codes to 0
 * before the subclasses assign theirs, and ApplyBankField copies one column of the report's first
 * main-table row into the matching address field.
 */
using Addresses;
using App.Appointments;
using App.Calendar.Refresh;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Reports;
using System.Runtime.InteropServices;

namespace App.Items;


[ComVisible(true)]
public abstract class AccountSectionBase : AddressBase
{
	public AccountSectionBase(string value, ToggleState data, string name)
		: base(value, data, name)
	{
		IndexField.SetCode((object)0);
		RegionField.SetCode((object)0);
		CityField.SetCode((object)0);
		StreetField.SetCode((object)0);
		Elements();
	}

	protected void ApplyBankField(object o, string s)
	{
		// FormatFields runs on every call, before the type check, so each of a subclass's four
		// calls repeats it.
		BaseForm.FormatFields(this, o);
		if (!(o is ReportBase))
		{
			return;
		}
		ReportBase r0 = (ReportBase)o;
		// Only row 0 is read, and an empty table or a null cell leaves the field unchanged.
		if (r0.Items().MainTable.Count <= 0 || r0.Items().MainTable[0].IsNull(s))
		{
			return;
		}
		// A column name that matches none of the eight legal or actual names sets no field but
		// still reaches Nodes().
		if (s == StringTable.LegalIndexColumn() || s == StringTable.ActualIndexColumn())
		{
			IndexField.SetText(Conversions.ToString(r0.Items().MainTable[0][s]));
		}
		else if (s == StringTable.LegalRegionColumn() || s == StringTable.ActualRegionColumn())
		{
			RegionField.SetText(Conversions.ToString(r0.Items().MainTable[0][s]));
		}
		else if (s == StringTable.LegalCityColumn() || s == StringTable.ActualCityColumn())
		{
			CityField.SetText(Conversions.ToString(r0.Items().MainTable[0][s]));
		}
		else if (s == StringTable.LegalStreetColumn() || s == StringTable.ActualStreetColumn())
		{
			StreetField.SetText(Conversions.ToString(r0.Items().MainTable[0][s]));
		}
		Nodes();
	}
}
