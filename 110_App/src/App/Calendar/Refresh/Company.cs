/*
 * Describes the company form, made of its own fields, seven merged child sections (tax codes, two
 * address sheets and four bank accounts) and three separators. ApplyValue expects a
 * SubscriptionReport: it renders the bank-card and investment tables into two fields, then hands
 * the same object to BaseForm for the remaining fields. GetFieldIds assembles the list of field
 * codes the form needs, adding account codes only for the account sections found under the form.
 */
using Addresses;
using AddressSheets;
using App.Adapters;
using App.Appointments;
using App.Items;
using App.Reporting2;
using App.Resources;
using Documents;
using Reporting2;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh;


[Caption("Предприятие", "Предприятие")]
[ComVisible(true)]
public class Company : BaseForm
{
	/// <summary>
	/// Holds exactly the FormField codes of the 17 fields declared in this class, in a different
	/// order; GetFieldIds adds this array first.
	/// </summary>
	protected static long[] CompanyCodes = new long[17]
	{295L, 28L, 296L, 107L, 108L, 473L, 687L, 652L, 688L, 493L,
	494L, 495L, 496L, 581L, 620L, 686L, 756L};

	[FormField(28L, "Наименование", "____________")]
	[Caption("Наименование")]
	protected XmlFieldElement NameField;

	[FormField(295L, "Полное_наименование", "________________________")]
	[Caption("Полное наименование")]
	protected XmlFieldElement FullNameField;

	protected TaxCodes CodesSection;

	[FormField(108L, "Виды_деятельности", "________________")]
	[Caption("Виды деятельности")]
	protected XmlFieldElement ActivityTypesField;

	/// <summary>
	/// A Caption with CaptionKind.Separator marks a divider between groups of fields, and this
	/// object field is never given a value other than null in this class.
	/// </summary>
	[Caption("Sep1", "Sep1", CaptionKind.Separator)]
	private object FirstSeparator;

	protected LegalAddressSheet LegalAddressSection;

	protected ActualAddressSheet ActualAddressSection;

	[Caption("Sep2", "Sep2", CaptionKind.Separator)]
	private object SecondSeparator;

	protected MainSettlementAccount MainAccountSection;

	protected SecondarySettlementAccount SecondaryAccountSection;

	protected CurrentSettlementAccount CurrentAccountSection;

	protected DepositAccount DepositAccountSection;

	[FormField(296L, "Категория", "________________")]
	[Caption("", true)]
	protected XmlFieldElement CategoryField;

	[FormField(107L, "Численность_работников", "____")]
	[Caption("Численность работников")]
	protected XmlFieldElement EmployeeCountField;

	[FormField(473L, "Руководитель_ФИО", "____")]
	[Caption("ФИО руководителя")]
	protected XmlFieldElement HeadNameField;

	[FormField(687L, "Руководитель_ИО_Фамилия", "____")]
	[Caption("И.О. Фамилия руководителя")]
	protected XmlFieldElement HeadInitialsField;

	[FormField(652L, "Руководитель_ФИО.Род", "____")]
	[Caption("ФИО руководителя (род. пад)")]
	protected XmlFieldElement HeadNameGenitiveField;

	[FormField(688L, "Руководитель_ФИО.Дат", "____")]
	[Caption("ФИО руководителя (дат. пад)")]
	protected XmlFieldElement HeadNameDativeField;

	[FormField(493L, "Факс", "________")]
	[Caption("", true)]
	protected XmlFieldElement FaxField;

	[FormField(494L, "Телефон", "________")]
	[Caption("Телефон")]
	protected XmlFieldElement PhoneField;

	[FormField(495L, "Код", "____")]
	[Caption("Код телефона")]
	protected XmlFieldElement PhoneCodeField;

	[FormField(496L, "Сотовый", "________")]
	[Caption("Сотовый телефон")]
	protected XmlFieldElement MobileField;

	[FormField(581L, "Эл_почта", "________")]
	[Caption("Электронная почта")]
	protected XmlFieldElement EmailField;

	[FormField(620L, "Контактные_данные", "")]
	[Caption("Контактные данные")]
	protected XmlFieldElement ContactDataField;

	[Caption("Sep3", "Sep3", CaptionKind.Separator)]
	private object ThirdSeparator;

	[FormField(686L, "Таблица_банковских_карт", "________________________")]
	[Caption("Таблица банковских карт")]
	protected XmlFieldElement BankCardTableField;

	[FormField(756L, "Таблица_сведения_о_финансовых_вложениях", "________________________")]
	[Caption("Таблица сведения о финансовых вложениях")]
	protected XmlFieldElement SecuritiesTableField;

	protected override void ApplyValue(object o)
	{
		// The cast throws InvalidCastException for any other type, and a null argument throws
		// NullReferenceException at s0.BankCards.
		SubscriptionReport s0 = (SubscriptionReport)o;
		DocumentTableSheet f0 = new DocumentTableSheet(s0.BankCards);
		BankCardTableField.SetValue((object)f0.BuildSheet());
		PrimaryReport l0 = new PrimaryReport(s0.Investments);
		SecuritiesTableField.SetValue((object)l0.BuildDocument());
		// Both table fields are set before BaseForm.ApplyValue processes the remaining fields with
		// the same argument.
		base.ApplyValue(RuntimeHelpers.GetObjectValue(o));
	}

	public override long[] GetFieldIds()
	{
		// The result lists company codes, then tax codes, then legal and actual address codes,
		// then any account codes, and nothing is deduplicated.
		ArrayList arrayList = new ArrayList();
		arrayList.AddRange(CompanyCodes);
		arrayList.AddRange(TaxCodes.TaxCodeList);
		arrayList.AddRange(LegalAddressSheet.LegalAddressCodes);
		arrayList.AddRange(ActualAddressSheet.ActualAddressCodes);
		// With ChildNodes null only the fixed groups are returned; each account group is added
		// only when ContainsText returns true for that section's key.
		if (ChildNodes != null)
		{
			if (ContainsText(StringTable.MainAccountKey()))
			{
				arrayList.AddRange(MainSettlementAccount.AccountCodes);
			}
			if (ContainsText(StringTable.SecondaryAccountKey()))
			{
				arrayList.AddRange(SecondarySettlementAccount.AccountCodes);
			}
			if (ContainsText(StringTable.CurrentAccountKey()))
			{
				// The current account gives its codes through Elements(), which also appends the
				// six LegalAddressSecondary codes, so this group has 15 entries.
				arrayList.AddRange(CurrentSettlementAccount.Elements());
			}
			if (ContainsText(StringTable.DepositAccountKey()))
			{
				arrayList.AddRange(DepositAccount.AccountCodes);
			}
		}
		// ToArray(typeof(long)) succeeds because every element added is a boxed long taken from a
		// long[] source.
		return (long[])arrayList.ToArray(typeof(long));
	}

	public Company()
		: base(StringTable.CompanyKey(), ToggleState.Off, StringTable.CompanyTitle())
	{
		// The seven section fields are set to null, and the instances below are passed to Merge
		// directly.
		CodesSection = null;
		LegalAddressSection = null;
		ActualAddressSection = null;
		MainAccountSection = null;
		SecondaryAccountSection = null;
		CurrentAccountSection = null;
		DepositAccountSection = null;
		ThirdSeparator = null;
		// The Merge order fixes the child order: tax codes, legal address, actual address, then
		// the main, secondary, current and deposit accounts.
		Merge(new TaxCodes());
		Merge(new LegalAddressSheet());
		Merge(new ActualAddressSheet());
		Merge(new MainSettlementAccount());
		Merge(new SecondarySettlementAccount());
		Merge(new CurrentSettlementAccount());
		Merge(new DepositAccount());
	}
}
