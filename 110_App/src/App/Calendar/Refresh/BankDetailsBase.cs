/*
 * Shared base for the bank-account sections. It declares nine bank fields with code 0 and a
 * placeholder, and each subclass assigns the real codes in its constructor and merges its own
 * address section.
 */
using App.Reporting2;
using Addresses;
using App.Adapters;
using App.Appointments;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh;


[ComVisible(true)]
public abstract class BankDetailsBase : BaseForm
{
	/// <summary>
	/// Every FormField code here is 0, and the concrete codes come from the subclasses' SetCode
	/// calls.
	/// </summary>
	[FormField(0L, "Номер", "________________")]
	[Caption("Номер")]
	protected XmlFieldElement AccountNumber;

	[FormField(0L, "Банк", "________________")]
	[Caption("Наименование банка")]
	protected XmlFieldElement BankName;

	[FormField(0L, "Дата_закрытия", "________________")]
	[Caption("Дата закрытия")]
	protected XmlFieldElement ClosingDate;

	[FormField(0L, "КС_банка", "________________")]
	[Caption("КС банка")]
	protected XmlFieldElement CorrespondentAccount;

	[FormField(0L, "БИК_банка", "________________")]
	[Caption("БИК банка")]
	protected XmlFieldElement Bic;

	[FormField(0L, "ИНН_банка", "________________")]
	[Caption("ИНН банка")]
	protected XmlFieldElement BankInn;

	[FormField(0L, "КПП_банка", "________________")]
	[Caption("КПП банка")]
	protected XmlFieldElement BankKpp;

	[FormField(0L, "ОГРН_банка", "________________")]
	[Caption("ОГРН банка")]
	protected XmlFieldElement BankOgrn;

	[FormField(0L, "Адрес_банка", "________________")]
	[Caption("", true)]
	protected XmlFieldElement BankAddress;

	protected LegalAddressSecondary AccountAddress;

	/// <summary>
	/// Passes the key, toggle state and title straight to BaseForm; the main account passes Off and
	/// the other three account sections pass On.
	/// </summary>
	public BankDetailsBase(string value, ToggleState data, string name)
		: base(value, data, name)
	{
		AccountAddress = null;
	}
}
