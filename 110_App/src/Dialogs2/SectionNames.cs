/*
 * Holds section identifiers as string constants in a sealed class that has no state. Because they
 * are const, the values are compiled into every place that reads them, so a changed value reaches
 * only code that is rebuilt. Most values match their member names exactly, but a few do not. Those
 * differences matter wherever the value is stored or compared.
 */
namespace Dialogs2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public sealed class SectionNames
	{
		public const string ActionSection = "ActionSection";
		public const string ActionNameSection = "ActionNameSection";
		public const string ActionGroupSection = "ActionGroupSection";
		public const string ContactSection = "ContactSection";
		public const string ContactSectionByType = "ContactSectionByType";
		public const string ContactSectionByProcedure = "ContactSectionByProcedure";
		public const string RegistrySection = "RegistrySection";
		public const string RegistryCurSection = "RegistryCurSection";
		public const string RegistryBuildingsSection = "RegistryBuildingsSection";
		public const string RegistryClaimSection = "RegistryClaimSection";
		public const string RegistryCreditorSection = "RegistryCreditorSection";
		public const string RegistryClaimCurSection = "RegistryClaimCurSection";
		public const string RegistryCreditorCurSection = "RegistryCreditorCurSection";
		public const string RegistryObjectBuildingsSection = "RegistryObjectBuildingsSection";
		public const string RegistryClaimBuildingsSection = "RegistryClaimBuildingsSection";
		public const string RegistryCreditorBuildingsSection = "RegistryCreditorBuildingsSection";
		public const string MailSection = "MailSection";
		public const string MailInSection = "MailInSection";
		public const string MailOutSection = "MailOutSection";
		public const string MailRegistrySection = "MailRegistrySection";
		public const string MailAgreementSection = "MailAgreementSection";
		public const string MailOrderSection = "MailOrderSection";
		public const string MailOtherSection = "MailOtherSection";
		public const string MailsSection = "MailsSection";
		public const string MassaSection = "MassaSection";
		public const string MassaAllSectionByGroup = "MassaAllSectionByGroup";
		public const string MassaAllSectionByList = "MassaAllSectionByList";
		/// <summary>
		/// The value spells Deptors, as the member name does, unlike the Debtors spelling used in
		/// GridNames.
		/// </summary>
		public const string MassaDeptorsPropertySection = "MassaDeptorsPropertySection";
		public const string FASection = "FASection";
		public const string AccountingSection = "AccountingSection";
		public const string CashOperationsSection = "CashOperationsSection";
		public const string AssemblySection = "AssemblySection";
		public const string AssemblyCreditorSection = "AssemblyCreditorSection";
		/// <summary>
		/// This value is display text in Russian within guillemets, not an identifier.
		/// </summary>
		public const string AssemblyCreditorsLinkText = "«Перейти в раздел электронных собраний кредиторов»";
		public const string AssemblyCommitteeCreditorSection = "AssemblyCommitteeCreditorSection";
		public const string AssemblyWorkerSection = "AssemblyWorkerSection";
		public const string AssemblyDevelopers = "AssemblyDevelopers";
		public const string AccountingAllSection = "AccountingAllSection";
		public const string AccountingSummarySection = "AccountingSummarySection";
		public const string AccountingIncomeSection = "AccountingIncomeSection";
		public const string AccountingOutcomeSection = "AccountingOutcomeSection";
		public const string AnalyticsSection = "AnalyticsSection";
		/// <summary>
		/// The value ends in upper-case WEB, while the member name ends in Web.
		/// </summary>
		public const string AnalyticsRequestHistoryWeb = "AnalyticsRequestHistoryWEB";
		public const string AnalyticsProfile = "AnalyticsProfile";
		public const string AnalyticsCardIndex = "AnalyticsCardIndex";
		/// <summary>
		/// PersonalItemList, Auction2, Auction and several Analytics entries lack the Section
		/// suffix that most values carry.
		/// </summary>
		public const string PersonalItemList = "PersonalItemList";
		public const string Auction2 = "Auction2";
		public const string Auction = "Auction";
		/// <summary>
		/// The value is Scheduller, spelled with a double l, and differs from the member name, so
		/// compare against the value, not the name.
		/// </summary>
		public const string SchedulerSection = "Scheduller";

		/// <summary>
		/// The public constructor creates an empty instance; the class is useful only through its
		/// constants.
		/// </summary>
		public SectionNames()
		{
		}
	}
}
