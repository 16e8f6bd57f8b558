/*
 * Builds the registry header from a ClaimCard passed to ApplyValue, then adds one CreditorSection
 * for each document snapshot in the card's claim collection, numbered from 1. The procedure type
 * written out is the card id, or the parent id of the procedure type record loaded for that id
 * when the record has one. That resolved id also decides whether the close date is shown.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Data4;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using Reporting2;

namespace App.Forms;

[ComVisible(true)]
public class RegistryHeaderSection : ContainerElement
{
	[Element("registry_date", "")]
	protected XmlFieldElement RegistryDate;

	[Element("close_date", "")]
	protected XmlFieldElement CloseDate;

	[Element("manager_name", "")]
	protected XmlFieldElement ManagerName;

	[Element("old_holder_name", "________________________")]
	protected XmlFieldElement OldHolderName;

	[Element("old_holder_name_short", "")]
	protected XmlFieldElement OldHolderShortName;

	[Element("is_old_holder", "")]
	protected XmlFieldElement IsOldHolder;

	[Element("procedure_type", "")]
	protected XmlFieldElement ProcedureType;

	[Element("is_extract", "")]
	protected XmlFieldElement IsExtract;

	[Element("creditorname", "")]
	protected XmlFieldElement CreditorName;

	public RegistryHeaderSection()
		: base(StringTable.RegistryHeaderTag(), ToggleState.Off, StringTable.RegistryHeaderTitle())
	{
		SetName(StringTable.RegistryHeaderTag());
	}

	protected override void ApplyValue(object aa)
	{
		// A non-ClaimCard argument throws at this cast.
		ClaimCard card = (ClaimCard)aa;
		// DateTime.MinValue means no registration date and leaves the field unset.
		if (DateTime.Compare(card.RegistrationDate(), DateTime.MinValue) != 0)
		{
			RegistryDate.SetValue(card.RegistrationDate().ToString(StringTable.CachedString946()));
		}
		Guid guid = card.Id();
		// Only the first loaded record is examined; a non-null ParentId replaces the card id.
		RecordSet2.ProcedureTypeRecord record = RecordQueries.LoadByIdInTransaction(card.Id(), null, null).Records[0];
		if (!record.IsParentIdNull())
		{
			guid = record.ParentId;
		}
		// The close date is shown only when it is set and the resolved procedure type is neither
		// TypeA nor TypeB.
		if (!DateTime.Equals(card.CloseDate(), DateTime.MinValue) && guid != RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.TypeA) && guid != RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.TypeB))
		{
			CloseDate.SetValue(card.CloseDate().ToString(StringTable.CachedString946()));
		}
		ManagerName.SetValue(card.ManagerName());
		OldHolderName.SetValue(card.ProcedureType());
		OldHolderShortName.SetValue(card.ProcedureType());
		IsOldHolder.SetValue(Conversions.ToString(card.IsOldHolder()));
		IsExtract.SetValue(Conversions.ToString(card.HasCaseId()));
		CreditorName.SetValue(card.OldHolderName());
		ProcedureType.SetValue(guid.ToString());
		// Creditors are numbered from 1 in snapshot order, and checked makes an overflow throw.
		int num = 1;
		using List<global::Reporting.DocumentSnapshot>.Enumerator enumerator = card.Claim().Records().GetEnumerator();
		while (enumerator.MoveNext())
		{
			global::Reporting.DocumentSnapshot current = enumerator.Current;
			Merge(new CreditorSection(current, num));
			num = checked(num + 1);
		}
	}
}
