/*
 * Builds the creditor-registry section of a procedure report. Some values come from the row's
 * registry_report_data JSON, read into RegistryReportData. The rest come from database lookups:
 * publication details, notification text, the registry closing date, the count of included
 * creditors and the total of claims. Numeric fields use -1 when no value can be found. The private
 * helpers each read the procedure row, and the creditor-count helper is also reused when
 * notification text is missing.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Web.Script.Serialization;

namespace BuildingData
{
    /// <summary>
	/// формирование реестра требований кредиторов
	/// </summary>
    internal class RegistryReportBuilder
    {
        public static GARTARO.Data.CS.ManagerProcedure.Report.Models.ФормированиеРеестра BuildRegistryReport(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // When data is null, each field below falls back to a lookup or to -1.
            var data = new JavaScriptSerializer().Deserialize<RegistryReportData>(manProcRow.registry_report_data);
            var fr = new GARTARO.Data.CS.ManagerProcedure.Report.Models.ФормированиеРеестра();
            fr.Публикация_о_введении = ПолучитьПубликацию(manProcRow);
            // Stored notification text is used whenever data exists, even if that text is empty.
            // Only missing data triggers ПолучитьУведомление.
            fr.Уведомление_кредиторов = data != null ? data.NotificationCreditorsText : ПолучитьУведомление(manProcRow);
            fr.Дата_закрытия_реестра = ПолучитьДату0Закрытия(manProcRow);
            // The JSON holds these counts as strings, and a null or empty string gives -1.
            fr.Заявлено_и_рассмотрено_возражений = data != null && !string.IsNullOrEmpty(data.DeclaredAndReviewed) ? Convert.ToInt64(data.DeclaredAndReviewed) : -1;
            fr.Принято_решений_о_включении = data != null && !string.IsNullOrEmpty(data.DecisionsWereMadeToInclude) ? Convert.ToInt64(data.DecisionsWereMadeToInclude) : -1;
            fr.Принято_решений_об_отказе = data != null && !string.IsNullOrEmpty(data.DecisionToRefuse) ? Convert.ToInt64(data.DecisionToRefuse) : -1;

            fr.Всего_рассмотрено_заявленных_требований = -1;
            // An explicit nonempty value wins. If data is missing or the value is null, the count
            // of included claims as of now is used. An empty string passes neither test and keeps
            // -1.
            if (data != null && !string.IsNullOrEmpty(data.TotalReviewedClaim))
            {
                fr.Всего_рассмотрено_заявленных_требований = Convert.ToInt64(data.TotalReviewedClaim);
            }
            else
            {
                if (data == null || data.TotalReviewedClaim == null)
                {
                    fr.Всего_рассмотрено_заявленных_требований = CreditorClaimBO.GetTotalIncludeClaimCountByDate(manProcRow.manproc_id, DateTime.Now);
                }
            }

            fr.Количество_кредиторов_включенных_в_реестр = ПолучитьКоличествоКредиторовВключ(manProcRow);
            fr.Общая_сумма_требований = ПолучитьОбщуюСуммуТребований(manProcRow);
            return fr;
        }
        private static Публикация ПолучитьПубликацию(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Without a newspaper contact, Guid.Empty is passed to GetContactName.
            var newspaperContact_id = Guid.Empty;
            if (!manProcRow.Isnewspaper_contact_idNull())
            {
                newspaperContact_id = manProcRow.newspaper_contact_id;
            }
            var publication = new Публикация();
            publication.Название_газеты = ContactBO.GetContactName(newspaperContact_id, true, true);
            // Every text field starts empty, so a null column shows as an empty string rather than
            // null.
            publication.Номер_газеты = string.Empty;
            publication.Номер_объявления = string.Empty;
            publication.Дата_объявлениея = string.Empty;
            publication.Номер_публикации_ЕФРСБ = string.Empty;
            publication.Дата_объявления_ЕФРСБ = string.Empty;
            if (!manProcRow.Isnewspaper_noNull())
                publication.Номер_газеты = manProcRow.newspaper_no;
            if (!manProcRow.Isposter_noNull())
                publication.Номер_объявления = manProcRow.poster_no;
            if (!manProcRow.Ispublication_dateNull())
                publication.Дата_объявлениея = manProcRow.publication_date.ToShortDateString();
            if (!manProcRow.Isfedresurs_numberNull())
                publication.Номер_публикации_ЕФРСБ = manProcRow.fedresurs_number;
            if (!manProcRow.Isfedresurs_dateNull())
                publication.Дата_объявления_ЕФРСБ = manProcRow.fedresurs_date.ToShortDateString();
            return publication;

        }
        private static string ПолучитьУведомление(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            Guid actionId = Guid.Empty;
            var message = String.Empty;
            // Each of the three procedure types maps to its own fixed action id, and every other
            // type returns an empty message. The id is then used to look up that action's status
            // for the procedure.
            switch (DBCommon.GetProcedureType(manProcRow.procedure_id))
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                    actionId = Util.ConvertLongToGuid(1146);
                    break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                    actionId = Util.ConvertLongToGuid(1162);
                    break;
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    actionId = Util.ConvertLongToGuid(1011);
                    break;
                default:
                    return message;
            }
            var actStatus = ActionStatusBO.GetByID(manProcRow.manproc_id, actionId);
            // Only the first status row is used. Text is built only if the action is done and has
            // a done date: the short date, then a space and the document body if one exists.
            if (actStatus.ActionStatus.Count > 0)
            {
                var rowAction = actStatus.ActionStatus[0];// для первой;
                if (rowAction.done_action && !rowAction.Isdone_dateNull())
                {
                    message += rowAction.done_date.ToShortDateString();
                    if (!rowAction.Isdocument_bodyNull())
                    {
                        if (!string.IsNullOrEmpty(message))
                            message += " ";    // разделяем 
                        message += rowAction.document_body;
                    }
                }
            }

            // For debt restructuring with no text, a count sentence is built, such as "Уведомлены
            // 3 кредитора", with the plural form chosen by GetNumEnding.
            if (DBCommon.GetProcedureType(manProcRow.procedure_id) == DBCommon.ManagerProcedureType.DebtRestructuring)
            {
                if (string.IsNullOrEmpty(message))
                {
                    var CreditorCount = Convert.ToInt32(ПолучитьКоличествоКредиторовВключ(manProcRow));
                    return string.Format(StringUtils.GetNumEnding(CreditorCount, new[] { "Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов" }), CreditorCount);
                }

            }

            return message;
        }
        private static string ПолучитьДату0Закрытия(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // DateTime.MinValue stands for a registry that has not been closed, and a blank line
            // is returned for filling in by hand. Any other date uses the long "D" format of the
            // current culture.
            var registryClosedDate = ManagerProcedureBO.GetRegistryDateClosed(manProcRow);
            if (DateTime.Equals(registryClosedDate, DateTime.MinValue))
                return string.Format("__________________");
            return registryClosedDate.ToString("D");
        }
        private static int ПолучитьКоличествоКредиторовВключ(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            var date = DateTime.Now;
            // The result stays -1 for procedure types not listed below, and for the first two
            // types when no creditors' assembly exists.
            var creditorCount = -1;
            switch (DBCommon.GetProcedureType(manProcRow.procedure_id))
            {
                //для этой процедуры правильно брать на дату собрания которое признанно первым
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                    // The count is taken as of the date of the first creditors' assembly that is
                    // done or incomplete.
                    var assemblyTable = AssemblyBO.GetFirstDoneOrIncompleteAssembly(manProcRow.manproc_id, AssemblyType.Creditors);
                    if (assemblyTable.Assembly.Count > 0)
                    {
                        date = assemblyTable.Assembly[0].assembly_date;
                        creditorCount = (int)CreditorRegistryBO.GetIncludedCreditorCountByDate(manProcRow.manproc_id, date);
                    }
                    break;
                //для этой процедуры правильно брать тек дату
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    // These types count the creditors included as of now.
                    creditorCount = (int)CreditorRegistryBO.GetIncludedCreditorCountByDate(manProcRow.manproc_id, date);
                    break;
            }
            return creditorCount;
        }

        private static decimal ПолучитьОбщуюСуммуТребований(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            decimal commonSum = -1;
            // If a creditors' assembly exists, the claim sum is taken as of its date, for every
            // procedure type.
            var assemblyTable = AssemblyBO.GetFirstDoneOrIncompleteAssembly(manProcRow.manproc_id, AssemblyType.Creditors);
            if (assemblyTable.Assembly.Count > 0)
            {
                var row = assemblyTable.Assembly[0];//для первой;
                commonSum = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(manProcRow.manproc_id, row.assembly_date);
            }
            else //если собрания не было ... то берём тек дату
            {
                var date = DateTime.Now;
                // Without an assembly, only DeceasedDebtor and PropertyRealization get a sum as of
                // now. Other types keep -1.
                switch (DBCommon.GetProcedureType(manProcRow.procedure_id))
                {
                    case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    case DBCommon.ManagerProcedureType.PropertyRealization:
                        commonSum = CreditorRegistryBO.GetClaimSummByDateForReport(manProcRow.manproc_id, date);
                        break;

                }
            }
            return commonSum;
        }
    }
}
