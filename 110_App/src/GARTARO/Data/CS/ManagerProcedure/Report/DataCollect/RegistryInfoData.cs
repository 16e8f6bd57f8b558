/*
 * Builds the registry-formation part of a manager procedure report from one procedure row. Values
 * buffered as JSON in RegistryReportData take precedence. Missing ones are filled from live
 * queries keyed by IdentifierValue4 and chosen by the procedure kind that
 * RecordHelper.FindAssetType reports. Numeric fields use -1 to mean that no value could be found.
 * The publication block comes from row columns only.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain;
using AmaCore;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using System;
using System.Web.Script.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    class RegistryInfoData
    {
        public static ФормированиеРеестра Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            // regInfo can be null, and every use below checks for that before reading its
            // properties.
            RegistryReportData regInfo = new JavaScriptSerializer().Deserialize<RegistryReportData>(manProcRow.RegistryReportData);
            ФормированиеРеестра resultData = new ФормированиеРеестра();
            resultData.Публикация_о_введении = GetPublication(manProcRow);
            // A buffered notification text wins even when it is empty. The live notice lookup runs
            // only when there is no buffer at all.
            resultData.Уведомление_кредиторов = regInfo != null ? regInfo.NotificationCreditorsText : GetProcedureStartNoticeResult(manProcRow);
            resultData.Дата_закрытия_реестра = GetCloseDate(manProcRow);

            // Each count is -1 when there is no buffer or the buffered text is empty.
            // Convert.ToInt64 throws FormatException on non-numeric text such as "12a".
            resultData.Заявлено_и_рассмотрено_возражений = regInfo != null && !String.IsNullOrEmpty(regInfo.DeclaredAndReviewed) ? Convert.ToInt64(regInfo.DeclaredAndReviewed) : -1;
            resultData.Принято_решений_о_включении = regInfo != null && !String.IsNullOrEmpty(regInfo.DecisionsWereMadeToInclude) ? Convert.ToInt64(regInfo.DecisionsWereMadeToInclude) : -1;
            resultData.Принято_решений_об_отказе = regInfo != null && !String.IsNullOrEmpty(regInfo.DecisionToRefuse) ? Convert.ToInt64(regInfo.DecisionToRefuse) : -1;
            resultData.Всего_рассмотрено_заявленных_требований = -1;
            // Three outcomes for the total: a non-empty buffered value is parsed; a missing buffer
            // or a null field triggers a live count as of now; a present but empty string leaves
            // -1. For example, TotalReviewedClaim "" gives -1, while null gives the service count.
            if (regInfo != null && !String.IsNullOrEmpty(regInfo.TotalReviewedClaim))
            {

                resultData.Всего_рассмотрено_заявленных_требований = Convert.ToInt64(regInfo.TotalReviewedClaim);
            }
            else if (regInfo == null || regInfo.TotalReviewedClaim == null)
            {
                //Если на буфере нет данных
                resultData.Всего_рассмотрено_заявленных_требований = AmountQueries.CountByDateThroughService(manProcRow.IdentifierValue4, DateTime.Now);
            }
            // Creditor count and total sum always come from live queries, never from the buffer.
            resultData.Количество_кредиторов_включенных_в_реестр = GetAcceptedApplications(manProcRow);
            resultData.Общая_сумма_требований = GetCreditorRegistryTotalSum(manProcRow);

            return resultData;
        }

        /// <summary>
        /// A null IdentifierValue1 leaves Guid.Empty, which is still passed to the address lookup.
        /// Each text field starts empty and is filled only when the column its guard checks is
        /// non-null. Dates use the current culture's short format.
        /// </summary>
        private static Публикация GetPublication(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            Guid mediaGuild = Guid.Empty;

            if (!manProcRow.IsIdentifierValue1Null())
            {
                mediaGuild = manProcRow.IdentifierValue1;
            }

            Публикация publication = new Публикация();
            publication.Название_газеты = AddressRepository.GetDisplayAddress(mediaGuild, true, true);
            publication.Номер_газеты = string.Empty;
            publication.Номер_объявления = string.Empty;
            publication.Дата_объявлениея = string.Empty;
            publication.Номер_публикации_ЕФРСБ = string.Empty;
            publication.Дата_объявления_ЕФРСБ = string.Empty;
            if (!manProcRow.IsColumn01Null())
            {
                publication.Номер_газеты = manProcRow.TextValue1;
            }
            if (!manProcRow.IsColumn24Null())
            {
                publication.Номер_объявления = manProcRow.TextValue10;
            }
            if (!manProcRow.IsColumn02Null())
            {
                publication.Дата_объявлениея = manProcRow.DateValue4.ToShortDateString();
            }
            if (!manProcRow.IsColumn32Null())
            {
                publication.Номер_публикации_ЕФРСБ = manProcRow.TextValue15;
            }
            if (!manProcRow.IsColumn29Null())
            {
                publication.Дата_объявления_ЕФРСБ = manProcRow.DateValue12.ToShortDateString();
            }

            return publication;
        }

        private static string GetProcedureStartNoticeResult(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            Guid eventType = Guid.Empty;
            string result = string.Empty;

            // The notice event type depends on the debtor kind. Any other kind returns an empty
            // string at once, so it also skips the legal-entity fallback below.
            switch (RecordHelper.FindAssetType(manProcRow.ProcedureKindId, null))
            {
                case RecordHelper.OwnershipType2.Entrepreneur:
                    eventType = CommonHelpers.GuidFromLong(1146L);
                    break;
                case RecordHelper.OwnershipType2.Citizen:
                    eventType = CommonHelpers.GuidFromLong(1162L);
                    break;
                case RecordHelper.OwnershipType2.LegalEntity:
                    eventType = CommonHelpers.GuidFromLong(1011L);
                    break;
                default:
                    return result;
            }

            DataSync.ReportDataSet rcc = ActionRepository.FindAction(manProcRow.IdentifierValue4, eventType, null);
            // Only the first found item is used, and only when it has credit documents and dates.
            // The result is its start date, then a space and its notes when notes exist.
            if (rcc.ReportItems.Count > 0)
            {
                DataSync.ReportDataSet.ReportItemRow claim = rcc.ReportItems[0];
                if (claim.CreditDocsExists && !claim.IsDatesNull())
                {
                    result += claim.StartDate.ToShortDateString();
                    if (!claim.IsNotesNull())
                    {
                        if (!string.IsNullOrEmpty(result))
                            result += " ";
                        result += claim.Notes;
                    }
                }
            }
            // For a legal entity with no notice found, the text reports the accepted-creditor
            // count in one of three plural forms picked by TextUtils.SelectPluralForm.
            if (RecordHelper.FindAssetType(manProcRow.ProcedureKindId, null) == RecordHelper.OwnershipType2.LegalEntity
                && String.IsNullOrEmpty(result))
            {
                int creditorsNum = Convert.ToInt32(GetAcceptedApplications(manProcRow));
                result = string.Format(TextUtils.SelectPluralForm(creditorsNum, new string[] { "Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов" }), creditorsNum);
            }
            return result;
        }

        /// <summary>
        /// ProcedureService signals "no date" with DateTime.MinValue. In that case a blank
        /// underscore line is returned in place of a date. Otherwise the date is written in the
        /// current culture's long "D" format.
        /// </summary>
        private static string GetCloseDate(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            DateTime dtClose = ProcedureService.GetExpiryDate(manProcRow);
            if (DateTime.Equals(dtClose, DateTime.MinValue))
            {
                return string.Format("__________________");
            }
            return dtClose.ToString("D");
        }

        /// <summary>
        /// Legal entities and entrepreneurs are counted as of the date of the first stage-0
        /// creditor meeting, and stay -1 when there is none. Citizens and the Secondary, Primary,
        /// Joint and Shared kinds are counted as of now. Any other kind returns -1.
        /// </summary>
        private static int GetAcceptedApplications(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {

            DateTime calcDate = DateTime.Now;
            int result = -1;

            RecordHelper.OwnershipType2 debType = RecordHelper.FindAssetType(manProcRow.ProcedureKindId, null);
            switch (debType)
            {
                case RecordHelper.OwnershipType2.LegalEntity:
                case RecordHelper.OwnershipType2.Entrepreneur:
                    {
                        CreditorMeetingDataSet aggState = BulletinRepository.FetchWithConnection(manProcRow.IdentifierValue4, ProcedureStage.Stage0, null);
                        if (aggState.CreditorMeetings.Count > 0)
                        {
                            calcDate = aggState.CreditorMeetings[0].EventDate;
                            result = (int)DataSetLoader2.GetCountAt(manProcRow.IdentifierValue4, calcDate);
                        }
                    }
                    break;
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.Joint:
                case RecordHelper.OwnershipType2.Shared:
                case RecordHelper.OwnershipType2.Citizen:
                    result = (int)DataSetLoader2.GetCountAt(manProcRow.IdentifierValue4, calcDate);
                    break;
            }
            return result;
        }

        /// <summary>
        /// When a stage-0 creditor meeting exists, the sum is taken at its date through
        /// GetSumAtDateB whatever the debtor kind. Without a meeting, only Secondary and Joint
        /// kinds get a sum as of now through GetSumAtDate, and all other kinds return -1.
        /// </summary>
        private static decimal GetCreditorRegistryTotalSum(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            decimal result = -1;

            CreditorMeetingDataSet aggState = BulletinRepository.FetchWithConnection(manProcRow.IdentifierValue4, ProcedureStage.Stage0, null);
            if (aggState.CreditorMeetings.Count > 0)
            {
                CreditorMeetingDataSet.CreditorMeetingRow agRow = aggState.CreditorMeetings[0];
                result = DataSetLoader2.GetSumAtDateB(manProcRow.IdentifierValue4, agRow.EventDate);
            }
            else
            {
                DateTime calcDate = DateTime.Now;
                RecordHelper.OwnershipType2 debType = RecordHelper.FindAssetType(manProcRow.ProcedureKindId, null);
                if (debType == RecordHelper.OwnershipType2.Secondary || debType == RecordHelper.OwnershipType2.Joint)
                {
                    result = DataSetLoader2.GetSumAtDate(manProcRow.IdentifierValue4, calcDate);
                }
            }
            return result;
        }
    }
}
