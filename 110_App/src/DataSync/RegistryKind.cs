/*
 * Registry data kinds, each tagged with a code and a short caption; the codes and their order
 * match ReportCategory.
 */
using App.Core2;
using System.Runtime.InteropServices;

namespace DataSync
{
	[ComVisible(true)]
	public enum RegistryKind
	{
		[EnumTitles("egrul", "ЕГРЮЛ")]
		EgrulExtract,
		[EnumTitles("egrip", "ЕГРИП")]
		EgripExtract,
		[EnumTitles("bs", "БС")]
		BusinessReference,
		[EnumTitles("bbo", "ББО")]
		BalanceSheetReport,
		/// <summary>
		/// AffiliationPerson, AffiliationLegal and AffiliationEntrepreneur share one caption and
		/// differ only by code.
		/// </summary>
		[EnumTitles("aff_fl", "АФФ")]
		AffiliationPerson,
		[EnumTitles("vf", "ВФ")]
		DataVerification,
		[EnumTitles("aff_ul", "АФФ")]
		AffiliationLegal,
		[EnumTitles("aff_ip", "АФФ")]
		AffiliationEntrepreneur
	}
}
