/*
 * Renders one creditor registry row as a detail element, then adds a PaymentRowSection for each
 * active payment. The constructor used decides where the payments come from: the first reads the
 * Payments table of the dataset it receives, and the second takes an explicit array and a compact
 * flag. ApplyValue expects a ClaimData argument and uses its start date and procedure type id to
 * choose the procedure label.
 */
using System;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Data4;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic.CompilerServices;
using Reporting2;

namespace App.Forms;

[ComVisible(true)]
public class ClaimDetailSection : ContainerElement
{
	public CreditorRegistryDataSet.CreditorRegistryRow Claim;

	/// <summary>
	/// Set only by the first constructor; when it is null, ApplyValue reads _payments instead.
	/// </summary>
	protected CreditorRegistryDataSet Batch;

	/// <summary>
	/// Set only by the second constructor and read only when Batch is null.
	/// </summary>
	protected CreditorRegistryDataSet.CreditorRow2[] _payments;

	/// <summary>
	/// Passed on to every PaymentRowSection; it stays false when the first constructor is used.
	/// </summary>
	protected bool _compact;

	[Element("queue", "")]
	protected XmlFieldElement QueueCell;

	[Element("number", "")]
	protected XmlFieldElement NumberCell;

	[Element("name_address", "")]
	protected XmlFieldElement NameAddressCell;

	[Element("date_incl", "")]
	protected XmlFieldElement DateIncludedCell;

	[Element("debt_char", "")]
	protected XmlFieldElement DebtCharCell;

	[Element("incl_found", "")]
	protected XmlFieldElement IncludedFoundCell;

	[Element("curr_debt", "")]
	protected XmlFieldElement CurrentDebtCell;

	[Element("commitment", "")]
	protected XmlFieldElement CommitmentCell;

	[Element("claim_date", "")]
	protected XmlFieldElement ClaimDateCell;

	[Element("claim_reason", "")]
	protected XmlFieldElement ClaimReasonCell;

	[Element("claim_procedure", "")]
	protected XmlFieldElement ClaimProcedureCell;

	protected override void ApplyValue(object aa)
	{
		QueueCell.SetValue(Claim.StatusCode);
		if (!Claim.IsOwnerNull())
		{
			NumberCell.SetValue(Claim.Count);
		}
		else
		{
			NumberCell.SetValue(StringTable.EmptyText());
		}
		NameAddressCell.SetValue(Claim.CreditorCode);
		// A non-empty short address is added to the creditor code after a separator string; with
		// two strings, Operators.AddObject concatenates them.
		string text = AddressRepository.GetShortAddress(Claim.ContactId);
		if (!string.IsNullOrEmpty(text))
		{
			NameAddressCell.SetValue(Operators.AddObject(NameAddressCell.GetValue(), StringTable.LocalText487() + text));
		}
		if (!Claim.IsTitleNull())
		{
			DateIncludedCell.SetValue(Claim.StartDate2.ToShortDateString());
		}
		CommitmentCell.SetValue(Claim.Title2);
		DebtCharCell.SetValue(Claim.Address);
		IncludedFoundCell.SetValue(Claim.Phone);
		CurrentDebtCell.SetValue(Claim.Fee2);
		if (!Claim.IsReferenceNull())
		{
			ClaimDateCell.SetValue(Claim.EndDate.ToShortDateString());
		}
		ClaimReasonCell.SetValue(Claim.Address);
		// A non-ClaimData argument throws at this cast, and a null argument fails at the first
		// read of a member of data.
		ClaimData data = (ClaimData)aa;
		// The rights label is chosen only when the claim has an end date and the ClaimData start
		// date is later than it. If the start date is one day after the end date, the rights label
		// is used; an equal or earlier start date, or no end date, gives the ownership label.
		if (!Claim.IsReferenceNull() && DateTime.Compare(data.StartDate, Claim.EndDate) > 0)
		{
			ClaimProcedureCell.SetValue(RecordHelper.GetRightsLabel(data.ProcedureTypeId));
		}
		else
		{
			ClaimProcedureCell.SetValue(RecordHelper.GetOwnershipLabel(data.ProcedureTypeId));
		}
		// num numbers the active payments consecutively from 0, and inactive rows use no number,
		// so rows that are active, inactive, active get 0 and 1. checked makes an overflow throw
		// instead of wrapping.
		int num = 0;
		if (Batch == null)
		{
			CreditorRegistryDataSet.CreditorRow2[] array = _payments;
			foreach (CreditorRegistryDataSet.CreditorRow2 payment in array)
			{
				if (payment.IsActive)
				{
					Merge(new PaymentRowSection(payment, num, _compact));
					num = checked(num + 1);
				}
			}
			// Returning here keeps the array path from reaching the Batch loop, since Batch is
			// null on this path.
			return;
		}
		foreach (CreditorRegistryDataSet.CreditorRow2 payment2 in Batch.Payments)
		{
			if (payment2.IsActive)
			{
				Merge(new PaymentRowSection(payment2, num, _compact));
				num = checked(num + 1);
			}
		}
	}

	public ClaimDetailSection(CreditorRegistryDataSet.CreditorRegistryRow aa, CreditorRegistryDataSet ab)
		: base(StringTable.ClaimDetailTag(), ToggleState.Off)
	{
		_compact = false;
		Claim = aa;
		Batch = ab;
	}

	public ClaimDetailSection(CreditorRegistryDataSet.CreditorRegistryRow aa, CreditorRegistryDataSet.CreditorRow2[] ab, bool ac = false)
		: base(StringTable.ClaimDetailTag(), ToggleState.Off)
	{
		_compact = false;
		Claim = aa;
		_payments = ab;
		_compact = ac;
	}
}
