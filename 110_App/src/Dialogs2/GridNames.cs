/*
 * Holds fixed grid names as string constants, plus one label in Russian meaning By default.
 * Because they are const, each value is copied into the code that uses it at compile time, so a
 * changed value takes effect only where that code is rebuilt. The class has no state, and its
 * public constructor creates an empty instance.
 */
namespace Dialogs2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class GridNames
	{
		public const string AssemblyGrid = "Assembly grid";
		public const string MassaAllByGroupGrid = "MassaAllByGroup grid";
		public const string MassaAllByListGrid = "MassaAllByList grid";
		public const string MassaGroupsGrid = "MassaGroups grid";
		public const string DebtorsDebtGrid = "DebtorsDebt grid";
		public const string DebtorsPropertyGrid = "DebtorsProperty grid";
		public const string MailOutGrid = "MailOut grid";
		public const string MailInGrid = "MailIn grid";
		public const string MailRegistryGrid = "MailRegistry grid";
		public const string MailAgreementGrid = "MailAgreement grid";
		public const string MailOrderGrid = "MailOrder grid";
		public const string MailOtherGrid = "MailOther grid";
		public const string ProceduresTemplatesGrid = "Procedures templates grid";
		public const string RegistryClaimGrid = "RegistryClaim grid";
		public const string RegistryClaimCurGrid = "RegistryClaimCur grid";
		public const string RegistryClaimBuildingsGrid = "RegistryClaimBuildings grid";
		public const string RegistryCreditorGrid = "RegistryCreditor grid";
		public const string RegistryCreditorCurGrid = "RegistryCreditorCur grid";
		public const string AnalyticsGrid = "Analytics grid";
		public const string AccountingSummaryGrid = "AccountingSummary grid";
		public const string AccountingOutcomeGrid = "AccountingOutcome grid";
		public const string AccountingIncomeGrid = "AccountingIncome grid";
		public const string AccountingAllGrid = "AccountingAll grid";
		/// <summary>
		/// Unlike the other values, this is a display text rather than a name ending in the word
		/// grid.
		/// </summary>
		public const string DefaultName = "По умолчанию";

		public GridNames()
		{
		}
	}
}
