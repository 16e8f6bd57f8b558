/*
 * Report types keyed by the same codes as RegistryKind, in the same order, each with a longer
 * Russian caption. The three affiliation members share one caption, so only their codes tell them
 * apart.
 */
using App.Core2;
using System.Runtime.InteropServices;

namespace DataSync
{
	[ComVisible(true)]
	public enum ReportCategory
	{
		[EnumTitles("egrul", "Выписка ЕГРЮЛ")]
		EgrulStatement,
		[EnumTitles("egrip", "Выписка ЕГРИП")]
		EgripStatement,
		[EnumTitles("bs", "Бизнес-справка")]
		BusinessStatement,
		[EnumTitles("bbo", "Бухгалтерский баланс")]
		BalanceStatement,
		[EnumTitles("aff_fl", "Аффилированность")]
		AffiliationPersonStatement,
		[EnumTitles("vf", "Верификация данных")]
		VerificationStatement,
		[EnumTitles("aff_ul", "Аффилированность")]
		AffiliationLegalStatement,
		[EnumTitles("aff_ip", "Аффилированность")]
		AffiliationEntrepreneurStatement
	}
}
