/*
 * COM-visible list of participant roles, each tagged by EnumTitles with a code string and a
 * Russian caption.
 */
using App.Core2;
using System.Runtime.InteropServices;

namespace AppointmentSync
{
	[ComVisible(true)]
	public enum CreditorRole
	{
		/// <summary>
		/// Members have implicit values 0 to 10 with Custom at 0, so default(CreditorRole) is
		/// Custom.
		/// </summary>
		[EnumTitles("custom", "Пользовательский статус")]
		Custom,
		[EnumTitles("competitive_creditor", "Конкурсный кредитор")]
		CompetitiveCreditor,
		[EnumTitles("authorized_body", "Уполномоченный орган")]
		AuthorizedBody,
		[EnumTitles("party_debtor", "Представитель учредителей (участников) должника")]
		PartyDebtor,
		[EnumTitles("owner_debtor", "Представитель собственника имущества должника – унитарного предприятия")]
		OwnerDebtor,
		[EnumTitles("worker_debtor", "Представитель работников должника")]
		WorkerDebtor,
		/// <summary>
		/// Every other code is lowercase, but this one is uppercase SRO, so code lookups must keep
		/// its case.
		/// </summary>
		[EnumTitles("SRO", "Представитель СРО")]
		Sro,
		[EnumTitles("body_control", "Представитель органа по контролю")]
		BodyControl,
		[EnumTitles("party_building", "Участник строительства")]
		PartyBuilding,
		[EnumTitles("creditor_assembly", "Представитель собрания кредиторов")]
		CreditorAssembly,
		[EnumTitles("debtor_heir", "Наследник")]
		DebtorHeir
	}
}
