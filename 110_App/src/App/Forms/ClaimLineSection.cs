/*
 * Fills one report line from a FilteredRecord given to the constructor, copying ten record values
 * into XML fields bound by their Element attributes. ApplyValue ignores its argument. The
 * timestamp and the match flag are converted with Conversions.ToString, and the other values are
 * written as they are. CreditorSection merges one instance for each line summary of a document
 * snapshot.
 */
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;

namespace App.Forms;

[ComVisible(true)]
public class ClaimLineSection : ContainerElement
{
	/// <summary>
	/// Assigned only in the constructor; it must be non-null when ApplyValue runs.
	/// </summary>
	private FilteredRecord _record;

	[Element("num_line", "")]
	protected XmlFieldElement LineNumber;

	[Element("date", "")]
	protected XmlFieldElement Date;

	[Element("number", "")]
	protected XmlFieldElement Number;

	[Element("name", "")]
	protected XmlFieldElement Name5;

	[Element("requisites", "")]
	protected XmlFieldElement Requisites;

	[Element("reg_address", "")]
	protected XmlFieldElement RegistrationAddress;

	[Element("post_address", "")]
	protected XmlFieldElement PostAddress;

	[Element("bankaccount", "")]
	protected XmlFieldElement BankAccount;

	[Element("change_grounds", "")]
	protected XmlFieldElement ChangeGrounds;

	[Element("show", "")]
	protected XmlFieldElement Show;

	public ClaimLineSection(FilteredRecord aa)
		: base(StringTable.ClaimLineTag(), ToggleState.Off)
	{
		_record = aa;
	}

	/// <summary>
	/// The number, name, address and account fields take the record's description, title, subtitle,
	/// notes, category and group in that order, as the assignments below show.
	/// </summary>
	protected override void ApplyValue(object aa)
	{
		LineNumber.SetValue(_record.TextId);
		Date.SetValue(Conversions.ToString(_record.Timestamp));
		Number.SetValue(_record.Description);
		Name5.SetValue(_record.Title);
		Requisites.SetValue(_record.Subtitle);
		RegistrationAddress.SetValue(_record.Notes);
		PostAddress.SetValue(_record.Category);
		BankAccount.SetValue(_record.Group);
		ChangeGrounds.SetValue(_record.Reference);
		Show.SetValue(Conversions.ToString(_record.HasMatch));
	}
}
