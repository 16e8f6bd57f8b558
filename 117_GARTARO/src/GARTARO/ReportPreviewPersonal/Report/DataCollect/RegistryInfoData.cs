/*
 * Collects the figures for the "Формирование реестра" report for one manager procedure, in two
 * parallel forms: one reads through the procedure row and business-object queries, the other
 * through a preloaded report data buffer. Each Collect first deserializes the JSON snapshot kept
 * in registry_report_data; when a snapshot exists, the notification text and decision counts come
 * from it, otherwise they are computed from current claims. The publication data, registry close
 * date, count of included creditors and total claim sum are computed from current data in both
 * overloads. The buffer helpers share the two registry-kind code arrays below. A count of -1 and a
 * sum of decimal.MinusOne mark a figure that could not be obtained.
 */
using System;
using System.Linq;
using System.Web.Script.Serialization;
using GARTARO.Domain;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    /// <summary>
    /// Класс, для сбора данных по отчету "Формирование реестра"
    /// </summary>
    public class RegistryInfoData
    {
        /// <summary>
        /// Коды видов реестра для кредиторов заявивших требования
        /// </summary>
        static readonly byte[] RegistryValidForDeclared = { 1, 2, 3, 10 } ;

        /// <summary>
        /// Коды видов реестра для кредиторов включенных в реестр
        /// </summary>
        static readonly byte[] RegistryValidForIncluded = { 1, 2, 3, 4 };

        /// <summary>
        /// Заполняет данные отчета "Формирование реестра"
        /// При повторном формировании данные реестра кредиторов и требований кредиторов заполняются из "снимка" требований кредиторов реестра,
        /// который был сформирован при первом формировании отчета, в поле ManagerProcedure.registry_report_data (в формате json)
        /// Данные из сериализованного объекта "запрос на отчет" отчета "Формирование реестра" 
        /// </summary>
        /// <param name="manProcRow">Строка табл. manager_procedure</param>
        /// <param name="dateReport">Параметр "Заполнить значение параметра состав сведений за попытку и входящее в реестр на" по отчету</param>
        /// <returns></returns>
        public static ФормированиеРеестра Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            // A null result means no snapshot is stored, and every later branch keys on it to
            // choose between stored values and live queries.
            RegistryReportData data = new JavaScriptSerializer().Deserialize<RegistryReportData>(manProcRow.registry_report_data);

            var info = new ФормированиеРеестра();

            info.Публикация_о_введении = GetPublication(manProcRow);
            // With a snapshot, the stored notification text is reused as is; otherwise it is
            // rebuilt from the action status of the procedure.
            info.Уведомление_кредиторов = data != null ? data.NotificationCreditorsText : ActionDoneInfo(manProcRow);
            info.Дата_закрытия_реестра = GetRegistryDate(manProcRow);
            // The snapshot keeps numbers as strings: "12" becomes 12, while an empty string or no
            // snapshot gives -1. Convert.ToInt64 throws FormatException on text that is not a
            // number.
            info.Заявлено_и_рассмотрено_возражений = data != null && !string.IsNullOrEmpty(data.DeclaredAndReviewed) ? Convert.ToInt64(data.DeclaredAndReviewed) : -1;
            // Sentinel for a figure that is unknown; the total stays at this value unless one of
            // the branches below sets it.
            var DataNotNull = -1;
            info.Всего_рассмотрено_заявленных_требований = DataNotNull;
            if (data != null)
            {
                // Snapshot branch: each count is parsed on its own, and the total is the stored
                // figure rather than the sum of the two counts, so the report repeats what the
                // first formation recorded.
                info.Принято_решений_о_включении = string.IsNullOrEmpty(data?.DecisionsWereMadeToInclude) ? DataNotNull : Convert.ToInt64(data.DecisionsWereMadeToInclude);
                info.Принято_решений_об_отказе = string.IsNullOrEmpty(data?.DecisionToRefuse) ? DataNotNull : Convert.ToInt64(data.DecisionToRefuse);
                info.Всего_рассмотрено_заявленных_требований = string.IsNullOrEmpty(data?.TotalReviewedClaim) ? DataNotNull : Convert.ToInt64(data?.TotalReviewedClaim);
            }
            else if (data == null)
            {
                // Live branch: both counts are queried by manproc_id, and the total is their sum,
                // e.g. 5 included plus 2 refused gives 7.
                info.Принято_решений_о_включении = CreditorClaimBO.GetIncludeClaimsCount(manProcRow.manproc_id);
                info.Принято_решений_об_отказе = CreditorClaimBO.GetRefuseClaimsCount(manProcRow.manproc_id);
                info.Всего_рассмотрено_заявленных_требований = info.Принято_решений_о_включении + info.Принято_решений_об_отказе;
            }

            // Counted on the report date; when dateReport is null, the helper uses the current
            // time.
            info.Количество_кредиторов_включенных_в_реестр = GetIncludeCreditorCount(manProcRow, dateReport);
            // The claim sum is computed live from the first creditors' assembly even when a
            // snapshot exists.
            info.Общая_сумма_требований = GetSumClaim(manProcRow);
            return info;
        }

        /// <summary>
        /// Заполняет данные отчета "Формирование реестра"
        /// При повторном формировании данные реестра кредиторов и требований кредиторов заполняются из "снимка" требований кредиторов реестра,
        /// который был сформирован при первом формировании отчета, в поле ManagerProcedure.registry_report_data (в формате json)
        /// Данные из сериализованного объекта "запрос на отчет" отчета "Формирование реестра" 
        /// </summary>
        /// <param name="dataBuffer">Буфер данных по отчетам "Арбитражного управляющего"</param>
        /// <param name="dateReport">Параметр "Заполнить значение параметра состав сведений за попытку и входящее в реестр на" по отчету</param>
        /// <returns></returns> 
        public static ФормированиеРеестра Collect(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Same flow as the row overload, but every live lookup goes through the buffer, so the
            // helpers below read its preloaded tables.
            RegistryReportData data = new JavaScriptSerializer().Deserialize<RegistryReportData>(dataBuffer.ManagerProcedureRow.registry_report_data);

            var info = new ФормированиеРеестра();

            info.Публикация_о_введении = GetPublication(dataBuffer);
            info.Уведомление_кредиторов = data != null ? data.NotificationCreditorsText : ActionDoneInfo(dataBuffer);
            info.Дата_закрытия_реестра = GetRegistryDate(dataBuffer);
            info.Заявлено_и_рассмотрено_возражений = data != null && !string.IsNullOrEmpty(data.DeclaredAndReviewed) ? Convert.ToInt64(data.DeclaredAndReviewed) : -1;
            info.Принято_решений_о_включении = data != null && !string.IsNullOrEmpty(data.DecisionsWereMadeToInclude) ? Convert.ToInt64(data.DecisionsWereMadeToInclude) : -1;
            info.Принято_решений_об_отказе = data != null && !string.IsNullOrEmpty(data.DecisionToRefuse) ? Convert.ToInt64(data.DecisionToRefuse) : -1;
            var DataNotNull = -1;
            info.Всего_рассмотрено_заявленных_требований = DataNotNull;
            if (data != null)
            {
                info.Принято_решений_о_включении = string.IsNullOrEmpty(data?.DecisionsWereMadeToInclude) ? DataNotNull : Convert.ToInt64(data.DecisionsWereMadeToInclude);
                info.Принято_решений_об_отказе = string.IsNullOrEmpty(data?.DecisionToRefuse) ? DataNotNull : Convert.ToInt64(data.DecisionToRefuse);
                info.Всего_рассмотрено_заявленных_требований = string.IsNullOrEmpty(data?.TotalReviewedClaim) ? DataNotNull : Convert.ToInt64(data?.TotalReviewedClaim);
            }
            else if (data == null)
            {
                // Live branch: the buffer helpers count only root, non-archived claims with a null
                // status, counting each claim group once.
                info.Принято_решений_о_включении = GetIncludeClaimCount(dataBuffer);
                info.Принято_решений_об_отказе = GetRefuseClaimsCount(dataBuffer);
                info.Всего_рассмотрено_заявленных_требований = info.Принято_решений_о_включении + info.Принято_решений_об_отказе;
            }

            // Counted over the buffer's registry tables on the report date; a null dateReport
            // falls back to the current time.
            info.Количество_кредиторов_включенных_в_реестр = GetIncludeCreditorCount(dataBuffer, dateReport);
            // Gives decimal.MinusOne when the buffer has no first assembly row.
            info.Общая_сумма_требований = GetSumClaim(dataBuffer);
            return info;
        }

        #region Заполнение данных

        /// <summary>
        /// Заполняет данные Публикации
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <returns></returns>
        static Публикация GetPublication(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Guid.Empty stands in when the procedure has no newspaper contact; the name lookup
            // then receives that empty id.
            var newspaperContactId = Guid.Empty;
            if (!manProcRow.Isnewspaper_contact_idNull()) newspaperContactId = manProcRow.newspaper_contact_id;

            var publication = new Публикация();
            publication.Название_газеты = ContactBO.GetContactName(newspaperContactId, true, true);
            // Each text field starts empty, so a null column leaves empty text instead of reaching
            // the typed accessor, which throws on null values.
            publication.Номер_газеты = string.Empty;
            publication.Номер_объявления = string.Empty;
            publication.Дата_объявлениея = string.Empty;
            publication.Номер_публикации_ЕФРСБ = string.Empty;
            publication.Дата_объявления_ЕФРСБ = string.Empty;

            if (!manProcRow.Isnewspaper_noNull()) publication.Номер_газеты = manProcRow.newspaper_no;
            if (!manProcRow.Isposter_noNull()) publication.Номер_объявления = manProcRow.poster_no;
            // ToShortDateString formats with the current culture, so the report text follows the
            // thread's culture settings.
            if (!manProcRow.Ispublication_dateNull()) publication.Дата_объявлениея = manProcRow.publication_date.ToShortDateString();
            if (!manProcRow.Isfedresurs_numberNull())  publication.Номер_публикации_ЕФРСБ = manProcRow.fedresurs_number;
            if (!manProcRow.Isfedresurs_dateNull()) publication.Дата_объявления_ЕФРСБ = manProcRow.fedresurs_date.ToShortDateString();

            return publication;
        }

        /// <summary>
        /// Заполняет данные Публикации
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static Публикация GetPublication(ManagerReportPreviewDataBuffer dataBuffer)
        {
            var newspaperContactId = Guid.Empty;
            if (!dataBuffer.ManagerProcedureRow.Isnewspaper_contact_idNull()) newspaperContactId = dataBuffer.ManagerProcedureRow.newspaper_contact_id;

            var publication = new Публикация();
            // The contact is first resolved through the buffer and the row is passed to
            // GetContactName, where the row overload passes the id directly.
            publication.Название_газеты = ContactBO.GetContactName(dataBuffer.ContactDsGetById(newspaperContactId), true, true);
            publication.Номер_газеты = string.Empty;
            publication.Номер_объявления = string.Empty;
            publication.Дата_объявлениея = string.Empty;
            publication.Номер_публикации_ЕФРСБ = string.Empty;
            publication.Дата_объявления_ЕФРСБ = string.Empty;

            if (!dataBuffer.ManagerProcedureRow.Isnewspaper_noNull()) publication.Номер_газеты = dataBuffer.ManagerProcedureRow.newspaper_no;
            if (!dataBuffer.ManagerProcedureRow.Isposter_noNull()) publication.Номер_объявления = dataBuffer.ManagerProcedureRow.poster_no;
            if (!dataBuffer.ManagerProcedureRow.Ispublication_dateNull()) publication.Дата_объявлениея = dataBuffer.ManagerProcedureRow.publication_date.ToShortDateString();
            if (!dataBuffer.ManagerProcedureRow.Isfedresurs_numberNull()) publication.Номер_публикации_ЕФРСБ = dataBuffer.ManagerProcedureRow.fedresurs_number;
            if (!dataBuffer.ManagerProcedureRow.Isfedresurs_dateNull()) publication.Дата_объявления_ЕФРСБ = dataBuffer.ManagerProcedureRow.fedresurs_date.ToShortDateString();

            return publication;
        }

        /// <summary>
        /// Получает строку даты и описания события опубликавания о признании должника банкротом
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <returns></returns>
        static string ActionDoneInfo(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Maps the procedure type to a single action code; any other type leaves Guid.Empty
            // and returns an empty string. When the action is done and dated, the result is the
            // short date, then a space and the document body if one is present.
            var actionCode = Guid.Empty;
            var info = string.Empty;

            switch (DBCommon.GetProcedureType(manProcRow.procedure_id))
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                    actionCode = Util.ConvertLongToGuid(1146);
                    break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                    actionCode = Util.ConvertLongToGuid(1162);
                    break;
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                    actionCode = Util.ConvertLongToGuid(1342);
                    break;
            }

            if (actionCode == Guid.Empty)
                return info;

            // Only the first status row returned is used; an empty result, an action not marked
            // done, or a missing done date gives an empty string.
            var dsActionStatus = ActionStatusBO.GetByID(manProcRow.manproc_id, actionCode);

            if (dsActionStatus.ActionStatus.Count <= 0) 
                return info;

            var row = dsActionStatus.ActionStatus[0];
            if (!row.done_action || row.Isdone_dateNull()) 
                return info;

            info += row.done_date.ToShortDateString();
            if (!row.Isdocument_bodyNull())
            {
                if (!string.IsNullOrEmpty(info))
                    info += " ";

                info += row.document_body;
            }
            return info;
        }

        /// <summary>
        /// Получает строку даты и описания события опубликавания о признании должника банкротом из буфера данных
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static string ActionDoneInfo(ManagerReportPreviewDataBuffer dataBuffer)
        {
            // The default case returns at once, so actionCode is always assigned before it is used
            // below.
            Guid actionCode;
            var info = string.Empty;

            switch (dataBuffer.ManagerProcedureType)
            {
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                    actionCode = Util.ConvertLongToGuid(1146);
                    break;
                case DBCommon.ManagerProcedureType.ObservationNew:
                    actionCode = Util.ConvertLongToGuid(1162);
                    break;
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                    actionCode = Util.ConvertLongToGuid(1342);
                    break;
                default:
                    return info;
            }

            // The buffer returns null when it holds no status row for this action, which is
            // handled in the check that follows.
            var actionRow = dataBuffer.ActionStatusDsGetById(actionCode);
            if (actionRow == null || !actionRow.done_action || actionRow.Isdone_dateNull()) 
                return info;

            info += actionRow.done_date.ToShortDateString();
            if (!actionRow.Isdocument_bodyNull())
            {
                if (!string.IsNullOrEmpty(info))
                    info += " ";

                info += actionRow.document_body;
            }
            return info;
        }

        /// <summary>
        /// Получает дату закрытия реестра из данных текущей процедуры, представленных строкой manager_procedure
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <returns></returns>
        static string GetRegistryDate(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // DateTime.MinValue means no close date could be derived and is turned into an empty
            // string; otherwise the "D" long-date pattern of the current culture is used.
            var registryClosed = ManagerProcedureBO.GetRegistryDateClosed(manProcRow);

            if (registryClosed == DateTime.MinValue)
                return string.Empty;

            return registryClosed.ToString("D");
        }

        /// <summary>
        /// Получает дату закрытия реестра из данных текущей процедуры, представленных буфером даннх
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static string GetRegistryDate(ManagerReportPreviewDataBuffer dataBuffer)
        {
            var registryClosed = GetRegistryDateClosed(dataBuffer);

            if (registryClosed == DateTime.MinValue)
                return string.Empty;

            return registryClosed.ToString("D");
        }

        /// <summary>
        /// An explicit registryclose_date takes priority. Without one, a planned date is derived
        /// from publication_date, but a publication date in year 1900 or earlier is treated as
        /// absent and gives MinValue.
        /// </summary>
        static DateTime GetRegistryDateClosed(ManagerReportPreviewDataBuffer dataBuffer)
        {
            if (dataBuffer.ManagerProcedureRow.Isregistryclose_dateNull())
            {
                if (!dataBuffer.ManagerProcedureRow.Ispublication_dateNull())
                {
                    if (dataBuffer.ManagerProcedureRow.publication_date.Year > 1900)
                    {
                        return GetRegistryPlannedDateCloseAssembly(dataBuffer);
                    }
                }

                return DateTime.MinValue;
            }

            return dataBuffer.ManagerProcedureRow.registryclose_date;
        }

        /// <summary>
        /// Planned close date: one month after publication for an Observation procedure, three
        /// months for a debtor recognised as a builder, otherwise two. AddMonths clamps the day, so
        /// a publication on day 31 plus one month lands on the last day of a 30-day month.
        /// </summary>
        static DateTime GetRegistryPlannedDateCloseAssembly(ManagerReportPreviewDataBuffer dataBuffer)
        {
            if (dataBuffer.ManagerProcedureRow.procedure_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation))
            {
                return dataBuffer.ManagerProcedureRow.publication_date.AddMonths(1);
            }

            if (DeptorBO.IsBuilder(dataBuffer.DebtorRow))
            {
                return dataBuffer.ManagerProcedureRow.publication_date.AddMonths(3);
            }

            return dataBuffer.ManagerProcedureRow.publication_date.AddMonths(2);
        }

        /// <summary>
        /// Получает кол-во кредиторов включенных в реестр на указанную дату
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <param name="dateCalcReport"></param>
        /// <returns></returns>
        static int GetIncludeCreditorCount(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateCalcReport = null)
        {
            // A null report date becomes the current time, and the business-object result is
            // narrowed to int.
            return (int)CreditorRegistryBO.GetIncludedCreditorCountByDate(manProcRow.manproc_id, dateCalcReport ?? DateTime.Now);
        }

        /// <summary>
        /// Получает кол-во кредиторов включенных в реестр на указанную дату
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <param name="dateCalcReport"></param>
        /// <returns></returns>
        static long GetIncludeCreditorCount(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateCalcReport = null)
        {
            // A claim counts as paid when it is excluded but the buffer still shows a positive
            // paid sum for it; such claims can keep a registry row counted below.
            bool IsPaidClaim(CreditorRegistryDS.CreditorClaimRow claimRow)
            {
                return claimRow.status == (byte)OBVEVO.Data.DBCommon.CreditorClaimStatus.Excluded &&
                       dataBuffer.GetSumPaid(claimRow.claim_id) > decimal.Zero;
            }

            // Only root registry rows (root_id equal to registry_id) of the declared kinds entered
            // on or before the report date are candidates. With a null report date the current
            // time is used, as the row overload does.
            dateCalcReport = dateCalcReport ?? DateTime.Now;
            var query = from queue in dataBuffer.CreditorRegistryDS.CreditorRegistry
                        where queue.root_id == queue.registry_id &&
                              !queue.Isdate_inNull() && queue.date_in <= dateCalcReport &&
                              RegistryValidForDeclared.Contains(queue.queue)
                        select queue;

            // The list is edited while the loop walks a separate array copy, so removing rows does
            // not disturb the iteration.
            var queues = query.ToList();
            var queuesArr = queues.ToArray();
            for (var i = 0; i < queuesArr.Length; i++)
            {
                var queueId = queuesArr[i].root_id;

                // Claims of this registry row that are still active on the report date: no exclude
                // date, or an exclude date strictly after it. The query is deferred and runs again
                // on each Count and Any below.
                var claims = dataBuffer.CreditorRegistryDS.CreditorClaim
                    .Where(t => t.registry_id == queueId
                                && (t.Isexclude_dateNull() || (!t.Isexclude_dateNull() && t.exclude_date > dateCalcReport)));

                // A registry row with no active claims drops out.
                if (claims.Count() == 0)
                {
                    queues.Remove(queuesArr[i]);
                    continue;
                }

                // When no active root claim is outside the excluded status, the row is kept only
                // if at least one of its claims is excluded yet paid.
                if (!claims.Any(claim => claim.claim_id == claim.root_id && claim.status != (byte)OBVEVO.Data.DBCommon.CreditorClaimStatus.Excluded))
                {
                    if (!claims.Any(claim => IsPaidClaim(claim)))
                    {
                        queues.Remove(queuesArr[i]);
                        continue;
                    }
                }

                // A surviving row also needs at least one claim with the include flag set.
                if (!claims.Any(claim => claim.include))
                    queues.Remove(queuesArr[i]);
            }

            // Distinct contact_id makes a creditor with several registry rows count once: rows for
            // contacts A, A and B give 2.
            return queues.Select(sel => sel.contact_id).Distinct().Count();
        }

        /// <summary>
        /// Получает сумму всех требований кредиторов
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <returns></returns>
        static decimal GetSumClaim(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Stays at decimal.MinusOne when no creditors' assembly is found, marking the sum as
            // unavailable.
            var sum = decimal.MinusOne;

            // The date of the first done or incomplete creditors' assembly is the cut-off date for
            // the claims summed.
            var firstAssembly = AssemblyBO.GetFirstDoneOrIncompleteAssembly(manProcRow.manproc_id, AssemblyType.Creditors);
            if (firstAssembly.Assembly.Count > 0)
            {
                var firstAssemblyRow = firstAssembly.Assembly[0];
                sum = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(manProcRow.manproc_id, firstAssemblyRow.assembly_date);
            }

            return sum;
        }

        /// <summary>
        /// Получает сумму всех требований кредиторов из буффера данных по отчетам 
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static decimal GetSumClaim(ManagerReportPreviewDataBuffer dataBuffer)
        {
            // FirstAssemblyRow is read only when the predicate runs, which happens after the null
            // check below.
            bool IsIncludedOnAssemblyDate(CreditorRegistryDS.CreditorClaimRow claimRow)
            {
                return IsValidClaim(claimRow, RegistryValidForDeclared, RegistryValidForIncluded,
                    dataBuffer.FirstAssemblyRow.assembly_date, dataBuffer);
            }

            var sum = decimal.MinusOne;

            if (dataBuffer.FirstAssemblyRow != null)
            {
                // The list is shared across the whole Sum, so each claim group adds its amount
                // once: the first non-archived row of a group, in table order, supplies it and
                // later rows of the group add zero.
                var groups = new System.Collections.Generic.List<Guid>();
                sum = dataBuffer.CreditorRegistryDS.CreditorClaim
                    .Where(IsIncludedOnAssemblyDate)
                    .Sum(claimRow => GetSumClaimFromClaimRow(claimRow, groups, dataBuffer));
            }

            return sum;
        }

        /// <summary>
        /// Получает кол-во включенных требований кредиторов
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static long GetIncludeClaimCount(ManagerReportPreviewDataBuffer dataBuffer)
        {
            // Counts root, non-archived, included claims with a null status in registries of both
            // code sets.
            System.Collections.Generic.IEnumerable<Guid> regIds = dataBuffer.GetRegistryIds(RegistryValidForDeclared, RegistryValidForIncluded);
            var res = dataBuffer.CreditorRegistryDS.CreditorClaim
                .Where(claimRow => regIds.Contains(claimRow.registry_id) && claimRow.root_id == claimRow.claim_id && !claimRow.is_archive && claimRow.IsstatusNull() && claimRow.include);
            // Ungrouped claims count one each and grouped claims one per claim_group_id: 3
            // ungrouped plus 4 grouped in 2 groups gives 5.
            var ungroupedCount = res.Where(t => t.Isclaim_group_idNull()).Count();
            var groupedCount = res.Where(t => !t.Isclaim_group_idNull()).GroupBy(t => t.claim_group_id).Count();

            return ungroupedCount + groupedCount;
        }

        /// <summary>
        /// Кол-во требований кредиторов, по которым принято решение об отказе
        /// </summary>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static long GetRefuseClaimsCount(ManagerReportPreviewDataBuffer dataBuffer)
        {
            // Same selection as the include count, but for denied claims with no exclude date.
            System.Collections.Generic.IEnumerable<Guid> regIds = dataBuffer.GetRegistryIds(RegistryValidForDeclared, RegistryValidForIncluded);
            var res = dataBuffer.CreditorRegistryDS.CreditorClaim
                .Where(claimRow => regIds.Contains(claimRow.registry_id) && claimRow.root_id == claimRow.claim_id && !claimRow.is_archive && claimRow.IsstatusNull() && claimRow.is_denied && claimRow.Isexclude_dateNull());
            var ungroupedCount = res.Where(t => t.Isclaim_group_idNull()).Count();
            var groupedCount = res.Where(t => !t.Isclaim_group_idNull()).GroupBy(t => t.claim_group_id).Count();

            return ungroupedCount + groupedCount;
        }
        #endregion

        /// <summary>
        /// Проверяет должно ли требование кредитора включаться в реестр требований кредиторов должника
        /// </summary>
        /// <param name="claimRow"></param>
        /// <param name="queues"></param>
        /// <param name="regsValidCode"></param>
        /// <param name="checkDate"></param>
        /// <param name="dataBuffer"></param>
        /// <returns></returns>
        static bool IsValidClaim(CreditorRegistryDS.CreditorClaimRow claimRow, byte[] queues, byte[] regsValidCode, DateTime checkDate, ManagerReportPreviewDataBuffer dataBuffer)
        {
            // The registry id set is rebuilt from the buffer on each call, once per claim row. The
            // claim must be a root claim, be included, have date_in on or before checkDate, and
            // either have no exclude date or be excluded strictly after checkDate, so a claim
            // excluded on that very date does not count.
            return dataBuffer.GetRegistryIds(queues, regsValidCode).Contains(claimRow.registry_id) &&
                   claimRow.claim_id == claimRow.root_id &&
                   claimRow.include &&
                   claimRow.date_in <= checkDate &&
                   (claimRow.Isexclude_dateNull() || claimRow.exclude_date > checkDate);
        }

        /// <summary>
        /// Получает сумму требований кредиторов строки
        /// </summary>
        /// <param name="claimRow"></param>
        /// <param name="groups"></param>
        /// <param name="buffer"></param>
        /// <returns></returns>
        static decimal GetSumClaimFromClaimRow(CreditorRegistryDS.CreditorClaimRow claimRow, System.Collections.Generic.List<Guid> groups, ManagerReportPreviewDataBuffer buffer)
        {
            // An archived row of a group adds nothing and does not mark its group, so a later
            // non-archived row of the same group can still supply the group's amount.
            if (!claimRow.Isclaim_group_idNull())
            {
                if (claimRow.is_archive || groups.Contains(claimRow.claim_group_id))
                    return decimal.Zero;

                groups.Add(claimRow.claim_group_id);
            }

            // An excluded claim contributes the sum paid on it as held by the buffer, not its
            // claim_sum.
            if (!claimRow.IsstatusNull() && claimRow.status == (byte)OBVEVO.Data.DBCommon.CreditorClaimStatus.Excluded)
                return buffer.GetSumPaid(claimRow.claim_id);

            return claimRow.claim_sum;
        }
    }
}
