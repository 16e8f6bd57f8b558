/*
 * Assembles an OrderLinks summary of a financial-analysis result, where Header comes from
 * MapBankruptcyInfo and Items from Outcome. BuildFromRequest first turns the procedure row into an
 * InfoAboutFADebtorPhysicalModel through ProcedureDialogService. BuildFromCase instead uses the
 * context's OwnerLink and Assessment.
 */
namespace Reports2
{
	using App.Core;
	using App.Forms2;
	using CreditorRegistry;
	using Persistence;
	using OBVEVO.Domain.FA;

	internal class DebtorSummaryBuilder
	{
		public static OrderLinks BuildFromRequest(ManagerProcedureDataSet.ManagerProcedureRow request)
		{
			OrderLinks FAInfo = new OrderLinks();

			FAInfo.Header = CreateBankruptcyInfo(request);
			FAInfo.Items = Outcome.CreateFromId(request.IdentifierValue4);
			return FAInfo;
		}

		public static OrderLinks BuildFromCase(PersonalPropertyContext request)
		{
			OrderLinks FAInfo = new OrderLinks();

			FAInfo.Header = CreateBankruptcyInfo(request.OwnerLink);
			FAInfo.Items = Outcome.CreateFromResult(request.Assessment);
			return FAInfo;
		}

		private static GenericRecord CreateBankruptcyInfo(ManagerProcedureDataSet.ManagerProcedureRow request)
		{
			return MapBankruptcyInfo(ProcedureDialogService.FromRecord(request));
		}

		public static GenericRecord MapBankruptcyInfo(InfoAboutFADebtorPhysicalModel FA)
		{
			// A null model yields an empty GenericRecord. Otherwise each of the three status
			// blocks is built even when its source part is null, in which case Active is false and
			// Timestamp and Message are null.
			GenericRecord DTO = new GenericRecord();
			if (FA != null)
			{
				StatusRecord resultFA = new StatusRecord();
				resultFA.SetActive(FA.ResultFA?.IsSelected ?? false);
				resultFA.SetTimestamp(FA.ResultFA?.Date);
				resultFA.SetMessage(FA.ResultFA?.Info);
				DTO.SetPrimary(resultFA);
				// Label/Description and Notes/Code take TypeText and Info from
				// InfoAboutRestoringDebtor and InfoSufficiencyCoverPayingRemunerationAU, and each
				// is null when its part is absent.
				DTO.SetLabel(FA.InfoAboutRestoringDebtor?.TypeText);
				DTO.SetDescription(FA.InfoAboutRestoringDebtor?.Info);
				DTO.SetNotes(FA.InfoSufficiencyCoverPayingRemunerationAU?.TypeText);
				DTO.SetCode(FA.InfoSufficiencyCoverPayingRemunerationAU?.Info);
				StatusRecord deliberateBankruptcy = new StatusRecord();
				deliberateBankruptcy.SetActive(FA.IdentifyingSignsDeliberateBankruptcy?.IsSelected ?? false);
				deliberateBankruptcy.SetTimestamp(FA.IdentifyingSignsDeliberateBankruptcy?.Date);
				deliberateBankruptcy.SetMessage(FA.IdentifyingSignsDeliberateBankruptcy?.Info);
				DTO.SetSecondary(deliberateBankruptcy);
				StatusRecord fictitiousBankruptcy = new StatusRecord();
				fictitiousBankruptcy.SetActive(FA.IdentifyingSignsFictitiousBankruptcy?.IsSelected ?? false);
				fictitiousBankruptcy.SetTimestamp(FA.IdentifyingSignsFictitiousBankruptcy?.Date);
				fictitiousBankruptcy.SetMessage(FA.IdentifyingSignsFictitiousBankruptcy?.Info);
				DTO.SetTertiary(fictitiousBankruptcy);
			}
			return DTO;
		}
	}

}
