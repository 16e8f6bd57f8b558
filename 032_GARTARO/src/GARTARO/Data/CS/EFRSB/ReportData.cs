/*
 * Builds one report model for a manager procedure from database rows and from JSON stored in their
 * columns. GetReportData loads the procedure, its debtor, its manager and its creditor registry,
 * then fills each section through the private static helpers. The isPhysical flag chooses the
 * company path (GetDebtorInfo, GetItemList, GetSubsidiaries) or the individual path
 * (PhysicalDebtor, PhysicalItemList and the helpers it calls). Creditor claims are split by queue
 * into registry claims and current obligations, and their paid sums are added up from claim
 * history rows. Notes are built part by part, with " \n" written only between filled parts.
 */
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.FA;
using OBVEVO.Domain.ManagerProcedure;
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using static OBVEVO.Data.CreditorRegistryDS;
using static OBVEVO.Data.DBCommon;
using ManagerProcedureBO = OBVEVO.Data.BO.ManagerProcedureBO;

namespace GARTARO.Data.CS.EFRSB
{
    public class ReportData
    {
        private const int MANAGER_OFFICE_TYPE = 0;
        private const int SRO_TYPE = 1;
        /// <summary>
        /// Lower-case currency name that marks an amount as held in the base currency. GetSums puts
        /// such amounts into ResidualSum, while GetPhysicalItemInfo writes the amount and name of
        /// any other currency into the note instead. Callers lower-case the stored currency before
        /// comparing, so "Рубль" also matches.
        /// </summary>
        private const string ProfitCurrencyName = "рубль";

        /// <summary>
        /// Entry point: reads everything for manProcId and returns a filled model. Each lookup by
        /// id is indexed at [0], so a procedure, debtor or manager that is not found throws instead
        /// of yielding a partial model. When isPhysical is true, EntityDebtor, ItemList and
        /// Subsidiaries stay unset; when it is false, the physical fields stay unset.
        /// </summary>
        public static ReportModelEFRSB GetReportData(Guid manProcId, bool isPhysical = false)
        {
            ReportModelEFRSB model = new ReportModelEFRSB();
            ManagerProcedureDS.ManagerProcedureRow manProc = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
            DeptorDS.DeptorRow debtor = DeptorBO.GetById(manProc.deptor_id).Deptor[0];
            ManagerDS.ManagerRow manager = ManagerBO.GetById(manProc.manager_id).Manager[0];
            // The registry is loaded once here and filtered twice below, first for registry claims
            // and then for current obligations. Each claim helper loads the claim history again on
            // its own.
            CreditorRegistryDS creditorRegistry = CreditorClaimBO.GetAllByManProcId(manProcId);
            List<CreditorClaimRow> claims = new List<CreditorClaimRow>();
            if (isPhysical)
            {
                model.PhysicalDebtor = ReportData.PhysicalDebtor(debtor);
                model.PhysicalItemList = ReportData.PhysicalItemList(manProc.manproc_id);
            }
            else
            {
                model.EntityDebtor = GetDebtorInfo(debtor);
                model.ItemList = GetItemList(manProc.manproc_id);
            }
            model.Manager = GetManagerInfo(manager, manProc);
            model.Procedure = GetProcedure(manProc);
            model.ProcedureFinish = ProcedureFinish(manProc);
            // A null appeals column is replaced by an empty JSON array, so GetComplaints
            // deserializes an empty list and returns no complaints.
            string appealsJson = manProc.IsappealsNull() ? "[]" : manProc.appeals;
            model.Complaints = GetComplaints(appealsJson);
            if (!isPhysical)
            {
                model.Subsidiaries = GetSubsidiaries(manProc);
            }
            //Реестр требований
            claims = creditorRegistry.CreditorClaim.Where(claim => claim.include && claim.Isexclude_dateNull() && claim.Isnext_idNull() && claim._queue <= 10).ToList();
            // The list filtered just above holds only claims that are included, have no exclusion
            // date, have no later version (next_id is null) and sit in queue 10 or below. Queues
            // 11 and up belong to the current obligations handled next.
            model.CreditorClaims = GetCreditorClaims(claims, manProc.manproc_id);
            //Текущие обязательства
            if (isPhysical)
            {
                // For an individual, current obligations cover queues 11 through 14. Claims with
                // status 1 are left out here, while status-1 claims in the registry queues receive
                // the history-based totals computed in GetCreditorClaims.
                claims = creditorRegistry.CreditorClaim.Where(claim => claim.include && claim.Isexclude_dateNull() && claim.Isnext_idNull() && (claim.IsstatusNull() || claim.status != 1) && (claim._queue >= 11 && claim._queue <= 14)).ToList();
            }
            else
            {
                // For a company, only queues 11 and 13 count as current obligations, so a company
                // claim in queue 12 or 14 appears in neither list.
                claims = creditorRegistry.CreditorClaim.Where(claim => claim.include && claim.Isexclude_dateNull() && claim.Isnext_idNull() && (claim.IsstatusNull() || claim.status != 1) && (claim._queue == 11 || claim._queue == 13)).ToList();
            }
            // model.Procedure must already be set, which happens a few lines up, because
            // GetCurrentClaims drops claims dated before Procedure.StartDate.
            model.CurrentClaims = GetCurrentClaims(claims, manProc.manproc_id, model.Procedure);
            return model;
        }

        /// <summary>
        /// Maps a company debtor row. The address is built from the first set of address columns,
        /// and the second set is tried only when the first gives an empty string.
        /// </summary>
        private static EntityDebtorInfo GetDebtorInfo(DeptorDS.DeptorRow row)
        {
            EntityDebtorInfo info = new EntityDebtorInfo();

            info.ShortName = row.name;
            string address = OBVEVO.Common.StringUtils.Address(row.post_index, row.region1, row.city, row.a_address, OBVEVO.Common.StringUtils.AddressForm.Y);
            if (string.IsNullOrEmpty(address))
            {
                address = OBVEVO.Common.StringUtils.Address(row.post_index2, row.region2, row.city2, row.a_address2, OBVEVO.Common.StringUtils.AddressForm.Y);
            }
            info.Address = address;
            // Null OGRN, INN and category become empty strings, so the model does not carry null
            // for these fields.
            info.OGRN = row.IsogrnNull() ? "" : row.ogrn;
            info.INN = row.IsinnNull() ? "" : row.inn;
            info.DebtorCategory = row.IscategoryNull() ? "" : row.category;
            // IsBuilder is set only on an exact, case-sensitive match with this category text. Any
            // other category, including an empty one, leaves it false.
            if (!string.IsNullOrEmpty(info.DebtorCategory) && info.DebtorCategory == "застройщик")
            {
                info.IsBuilder = true;
            }
            return info;
        }

        /// <summary>
        /// Maps an individual debtor row, using the same two-step address fallback as
        /// GetDebtorInfo.
        /// </summary>
        private static PhysicalDebtorInfo PhysicalDebtor(DeptorDS.DeptorRow row)
        {
            // A missing birth date becomes DateTime.MinValue and a missing birth place becomes an
            // empty string, so MinValue stands for an absent date.
            PhysicalDebtorInfo physicalDebtorInfo = new PhysicalDebtorInfo()
            {
                FIO = OBVEVO.Common.StringUtils.FullName(row.first_name, row.middle_name, row.last_name),
                DateOfBirth = (row.Isdate_birthNull() ? DateTime.MinValue : row.date_birth),
                PlaceOfBirth = row.Isplace_birthNull() ? "" : row.place_birth
            };
            string address = OBVEVO.Common.StringUtils.Address(row.post_index, row.region1, row.city, row.a_address, OBVEVO.Common.StringUtils.AddressForm.Y);
            if (string.IsNullOrEmpty(address))
            {
                address = OBVEVO.Common.StringUtils.Address(row.post_index2, row.region2, row.city2, row.a_address2, OBVEVO.Common.StringUtils.AddressForm.Y);
            }
            physicalDebtorInfo.Address = address;
            physicalDebtorInfo.Deregistred = row.deregistred;
            physicalDebtorInfo.INN = row.IsinnNull() ? "" : row.inn;
            physicalDebtorInfo.SNILS = row.IssnilsNull() ? "" : row.snils;
            // OGRNIP is read from the same ogrn column that GetDebtorInfo uses for a company's
            // OGRN.
            physicalDebtorInfo.OGRNIP = row.IsogrnNull() ? "" : row.ogrn;
            return physicalDebtorInfo;
        }

        /// <summary>
        /// Builds the manager block from the manager row, letting the procedure row override the
        /// email.
        /// </summary>
        private static ManagerInfo GetManagerInfo(ManagerDS.ManagerRow manager, ManagerProcedureDS.ManagerProcedureRow procedure)
        {
            ManagerInfo info = new ManagerInfo();
            info.FullName = string.Format("{0} {1} {2}", manager.lastname, manager.firstname, manager.middlename);

            // The correspondence address JSON is parsed first. Only when its full-address text is
            // empty is the postal address built from the manager's own address columns instead.
            var correspAddress = new OBVEVO.Domain.Address.AddressModel(manager.corresp_address_json);
            if (string.IsNullOrEmpty(correspAddress.полныйАдрес))
            {
                info.PostAddress = OBVEVO.Common.StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, OBVEVO.Common.StringUtils.AddressForm.Y);
            }
            else
            {
                info.PostAddress = correspAddress.полныйАдрес;
            }
            info.SRO = manager.IsshortsroNull() ? "" : manager.shortsro;
            info.AddressSRO = manager.Issro_addressNull() ? "" : manager.sro_address;
            // An email set on the procedure takes precedence over the manager's own email.
            // Whitespace-only values count as missing, and when both are missing Email keeps its
            // default.
            if (!procedure.Ismanager_emailNull() && !string.IsNullOrWhiteSpace(procedure.manager_email))
            {
                info.Email = procedure.manager_email;
            }
            else if (!manager.IsemailNull() && !string.IsNullOrWhiteSpace(manager.email))
            {
                info.Email = manager.email;
            }

            return info;
        }

        /// <summary>
        /// Collects the procedure's dates, court, publication, financial-analysis figures and
        /// extension history. Each date pair prefers the court resolution value when it is present;
        /// for example, a set proc_start_resolute replaces procedure_start as StartDate.
        /// </summary>
        private static ProcedureInfo GetProcedure(ManagerProcedureDS.ManagerProcedureRow procedure)
        {
            ProcedureInfo info = new ProcedureInfo();
            info.ProcedureType = DBCommon.GetProcedureType(procedure.procedure_id, null);
            info.ProcedureName = GetProcedureName(info.ProcedureType);
            info.StartDate = procedure.Isproc_start_resoluteNull() ?  procedure.procedure_start : procedure.proc_start_resolute;
            info.ManagerAssignDate = procedure.Isassigned_manager_resoluteNull() ? procedure.assigned_manager_date : procedure.assigned_manager_resolute;
            // When the procedure has been extended, FinishDate is the extension date rather than
            // the original finish date. The same null check later decides whether extension
            // history is read.
            info.FinishDate = procedure.Isprocedure_continueNull() ? procedure.procedure_finish : procedure.procedure_continue;
            info.PublicationNumber = procedure.Isfedresurs_numberNull() ? "" : procedure.fedresurs_number;
            info.PublicationDate = procedure.Isfedresurs_dateNull() ? DateTime.MinValue : procedure.fedresurs_date;

            // The court is stored as a contact, and its name is taken from the lastname column. A
            // contact that is not found throws because of the [0] index.
            ContactDS.ContactRow court = ContactBO.GetById(procedure.contact_id).Contact[0];
            info.Court = court.lastname;
            info.CaseNumber = procedure.verdict_def_id;

            // Only the newest financial analysis by date_created is used, and within it only the
            // data row with the latest date_pick. When there is no analysis or no data row,
            // FinanalizEndDate and FinanalizTotalSum keep their defaults.
            var finanalizes = FinanalizBO.GetList(procedure.manproc_id);
            if (finanalizes.Finanaliz.Count > 0)
            {
                var lastFinanalixe = finanalizes.Finanaliz.OrderByDescending(g => g.date_created).FirstOrDefault();

                var finanalizData = FinanalizDataBO.GetList(lastFinanalixe.finanaliz_id);
                if (finanalizData.FinanalizDataNb.Count > 0)
                {
                    var lastFinanalixeData = finanalizData.FinanalizDataNb.OrderByDescending(g => g.date_pick).FirstOrDefault();
                    info.FinanalizEndDate = lastFinanalixeData.date_pick;
                    // A null b1600 is reported as 0.
                    info.FinanalizTotalSum = lastFinanalixeData.Isb1600Null() ? 0 : lastFinanalixeData.b1600;
                }
            }
            info.InventoryData = procedure.Isinventory_dataNull() ? "" : procedure.inventory_data;
            info.EstimateDate = procedure.Isestimate_dataNull() ? "" : procedure.estimate_data;
            // Extension history is built only for extended procedures. info.FinishDate, which here
            // equals procedure_continue, becomes the single fallback entry when no JSON history
            // exists.
            if (!procedure.Isprocedure_continueNull())
            {
                info.ProcedureContinueHistory = GetProcedureContinue(info.FinishDate, procedure.procedure_continue_history_json);
            }
            return info;
        }


        /// <summary>
        /// Delegates to a newly created ProcedureStatusDAO; nothing is kept between calls.
        /// </summary>
        private static ManagerProcedureFinishModel ProcedureFinish(ManagerProcedureDS.ManagerProcedureRow manProc)
        {
            var procedureStatusDAO = new GARTARO.ProcedureStatus.Data.ProcedureStatusDAO();

            return procedureStatusDAO.GetManagerProcedureFinishById(manProc.manproc_id);
        }

        //История удлиннений
        private static IEnumerable<ProcedureContinueInfo> GetProcedureContinue(DateTime procedure_finish, string json)
        {
            // Orders the stored extension history. If any entry has neither a court document date
            // nor a resolution date, the whole list is ordered by ProcedureContinueDate. Otherwise
            // each entry is ordered by ResoluteDate, falling back to CourtDocDate. An empty string
            // or "[]" yields a one-item list whose ProcedureContinueDate is procedure_finish.
            var history = new List<ProcedureContinueInfo>();

            if (!string.IsNullOrEmpty(json))
            {
                IEnumerable<ProcedureContinueInfo> erInfo = JsonConvert.DeserializeObject<IEnumerable<ProcedureContinueInfo>>(json);
                if (erInfo.Any(model => model.CourtDocDate == null && model.ResoluteDate == null))
                {
                    return erInfo.OrderBy(model => model.ProcedureContinueDate);
                }
                if (erInfo.Any())
                {
                    return erInfo.OrderBy(o => o.ResoluteDate ?? o.CourtDocDate);
                }
            }
            var res = new ProcedureContinueInfo() { ProcedureContinueDate = procedure_finish };
            history.Add(res);
            return history;
        }

        /// <summary>
        /// Maps a procedure type to its display name. The old and new variants of a procedure share
        /// one name, deceased-debtor procedures are shown as property realization, and
        /// absent-debtor types are shown as competitive proceedings. Any unlisted type gives an
        /// empty string.
        /// </summary>
        private static string GetProcedureName(ManagerProcedureType type)
        {
            switch (type)
            {
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    return "Реализация имущества";
                case ManagerProcedureType.DebtRestructuring:
                    return "Реструктуризация долгов";
                case ManagerProcedureType.Observation:
                case ManagerProcedureType.ObservationNew:
                    return "Наблюдение";
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtor:
                case ManagerProcedureType.AbsentDebtorNew:
                    return "Конкурсное производство";
                case ManagerProcedureType.ExternalManagement:
                case ManagerProcedureType.ExternalManagementNew:
                    return "Внешнее управление";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Turns the appeals JSON, an array of string-to-string objects, into complaint records.
        /// Each object becomes one ComplaintInfo even when none of the expected keys is present.
        /// Keys are matched exactly, and a missing key leaves its property unset.
        /// </summary>
        private static List<ComplaintInfo> GetComplaints(string json)
        {
            var results = new List<ComplaintInfo>();

            // The caller passes "[]" for a null column, so the Count check below sees zero and the
            // method returns an empty list.
            List<Dictionary<string, string>> erInfo = JsonConvert.DeserializeObject<List<Dictionary<string, string>>>(json);

            if (erInfo.Count > 0)
            {
                foreach (Dictionary<string, string> dictionary in erInfo)
                {
                    ComplaintInfo info = new ComplaintInfo();
                    if (dictionary.ContainsKey("СодержаниеЖалобы"))
                    {
                        info.Content = dictionary["СодержаниеЖалобы"];
                    }
                    if (dictionary.ContainsKey("Статья"))
                    {
                        info.Qualification = dictionary["Статья"];
                    }
                    if (dictionary.ContainsKey("СведенияОРассмотрении"))
                    {
                        info.Court = dictionary["СведенияОРассмотрении"];
                    }
                    if (dictionary.ContainsKey("ПриятоеРешение"))
                    {
                        info.DecisionTaken = dictionary["ПриятоеРешение"];
                    }
                    if (dictionary.ContainsKey("СведенияОПересмотре"))
                    {
                        info.InformationRevision = dictionary["СведенияОПересмотре"];
                    }
                    if (dictionary.ContainsKey("ДатаПоступленияЖалобы"))
                    {
                        info.FilingDate = dictionary["ДатаПоступленияЖалобы"];
                    }

                    results.Add(info);
                }
            }
            return results;
        }

        /// <summary>
        /// Субсидиарная ответственность
        /// </summary>
        private static List<SubsidiaryInfo> GetSubsidiaries(ManagerProcedureDS.ManagerProcedureRow procedure)
        {
            // Combines two sources into one list: prosecutions read through ProsecutionBO come
            // first, followed by entries from the procedure's subsidiary JSON column, so the
            // prosecution records always precede the JSON ones.
            var results = new List<SubsidiaryInfo>();
            // ProsecutionBO works on the shared global connection; no connection is opened here.
            var connection = DB.g_Connection;

            var prosecutionBO = new ProsecutionBO(connection, procedure.manproc_id);
            var prosecutions = prosecutionBO.GetAllProsecutionsFull();

            foreach (var prosecution in prosecutions)
            {
                var subsidiaryInfo = new SubsidiaryInfo();
                // All controlling persons of a prosecution are joined into one name with ", ". A
                // prosecution without a send date keeps the default Date, and a missing claim sum
                // stays 0.
                subsidiaryInfo.Name = string.Join(", ", prosecution.GetControlPersonNames());
                if (prosecution.SendDate.HasValue)
                    subsidiaryInfo.Date = prosecution.SendDate.Value;
                subsidiaryInfo.ClaimSum = 0;
                if (prosecution.ClaimSum.HasValue)
                    subsidiaryInfo.ClaimSum = prosecution.ClaimSum.Value;
                subsidiaryInfo.Result = prosecution.ProsecutionResult ?? "";

                results.Add(subsidiaryInfo);
            }

            // An empty subsidiary column adds nothing. Otherwise every JSON object adds one entry,
            // even an object that has none of the expected keys.
            var subsidiaryText = procedure.subsidiary;
            if (!string.IsNullOrEmpty(subsidiaryText))
            {
                var subsidiaryJson = JsonConvert.DeserializeObject<List<Dictionary<string, string>>>(subsidiaryText);

                foreach (var jsonModel in subsidiaryJson)
                {
                    var subsidiaryInfo = new SubsidiaryInfo();
                    subsidiaryInfo.Name = jsonModel.ContainsKey("ПривлечённыеЛица") ? jsonModel["ПривлечённыеЛица"] : string.Empty;
                    // TryParse sets Date to DateTime.MinValue when the text is not a date, so a
                    // bad value does not stop the report.
                    if (jsonModel.ContainsKey("ДатаТребований"))
                        DateTime.TryParse(jsonModel["ДатаТребований"], out subsidiaryInfo.Date);
                    // Every dot is replaced with a comma before parsing with the current culture;
                    // for example, "1500.50" is parsed as "1500,50". A failed parse sets ClaimSum
                    // to 0.
                    if (jsonModel.ContainsKey("СуммаТребований"))
                        Decimal.TryParse(jsonModel["СуммаТребований"].Replace(".", ","), out subsidiaryInfo.ClaimSum);
                    subsidiaryInfo.Result = jsonModel.ContainsKey("Результат") ? jsonModel["Результат"] : string.Empty;

                    results.Add(subsidiaryInfo);
                }
            }

            return results;
        }

        /// <summary>
        /// Turns registry claims into report rows. PaidSum starts from the claim's _sum_rest and
        /// adds sum_paid from every current history row (next_id null) of that claim. For a grouped
        /// claim it also adds current history rows of other claims in the same group that are in
        /// the passed list.
        /// </summary>
        private static List<CreditorClaimInfo> GetCreditorClaims(List<CreditorClaimRow> claims, Guid procId)
        {
            List<CreditorClaimInfo> results = new List<CreditorClaimInfo>();
            // Holds the group ids already emitted. Only the first claim of a claim group produces
            // a row, and later claims of that group are skipped.
            List<Guid> creditorsIds = new List<Guid>();
            // History is loaded once per call and then scanned in full for each claim.
            CreditorRegistryDS registryHistory = CreditorClaimHistoryBO.GetAllByManProcId(procId);
            // All person-type contacts are loaded so that a second-queue creditor can be flagged
            // as an individual.
            List<ContactDS.ContactRow> creditorsPhysical = ContactBO.GetByTypeId(
                    DBCommon.GetGuid(DBCommon.ContactType.Person)).Contact.ToList();
            foreach (CreditorClaimRow claim in claims)
            {
                CreditorClaimInfo info = new CreditorClaimInfo();
                // A status-1 claim bypasses grouping and reports the total paid from its current
                // history rows as both ClaimSum and PaidSum; for example, rows paying 300 and 200
                // give 500 and 500. Without history rows it is still added, with Queue, Part and
                // both sums left at 0.
                if (!claim.IsstatusNull() && claim.status == 1)//Статус Залоговый кредитор
                {
                    List<CreditorClaimHistoryRow> histories = registryHistory.CreditorClaimHistory.Where(model => model.Isnext_idNull() && model.claim_id == claim.claim_id).ToList();
                    if (histories.Count > 0)
                    {
                        info.Queue = claim.Is_queueNull() ? 0 : claim._queue;
                        info.Part = claim.Is_partNull() ? 0 : claim._part;
                        info.ClaimSum = info.PaidSum = histories.Sum(model => model.Issum_paidNull() ? 0 : model.sum_paid);
                    }
                    results.Add(info);
                    continue;
                }
                if (!claim.Isclaim_group_idNull())
                {
                    // FindIndex returns -1 when the group is new; any other index means the group
                    // already has a row.
                    if (creditorsIds.FindIndex(g => g == claim.claim_group_id) != -1)
                    {
                        continue;
                    }
                    creditorsIds.Add(claim.claim_group_id);
                }
                info.Queue = claim.Is_queueNull() ? 0 : claim._queue;
                // Only queue-2 claims whose contact is a person are flagged; the flag stays false
                // for every other queue.
                if (info.Queue == 2 && !claim.Is_contact_idNull() &&
                    creditorsPhysical.FindIndex(model => model.contact_id == claim._contact_id) != -1)
                {
                    info.IsPhysicalCreditor = true;
                }
                info.Part = claim.Is_partNull() ? 0 : claim._part;
                // ClaimSum comes from the first claim of a group only, while PaidSum below
                // collects history from the whole group.
                info.ClaimSum = claim.Isclaim_sumNull() ? 0 : claim.claim_sum;
                info.PaidSum = claim.Is_sum_restNull() ? 0 : claim._sum_rest;
                // Worked example: _sum_rest 100, a current history row of this claim paying 50 and
                // one of a grouped sibling paying 30 give PaidSum 180. History rows with a
                // non-null next_id have been superseded and are never counted.
                foreach (CreditorClaimHistoryRow history in registryHistory.CreditorClaimHistory)
                {
                    if (history.Isnext_idNull() && claim.claim_id == history.claim_id)
                    {
                        info.PaidSum += history.Issum_paidNull() ? 0 : history.sum_paid;
                    }
                    else if (history.Isnext_idNull() && !claim.Isclaim_group_idNull())
                    {
                        // The sibling must be in the filtered claims list, so history of a group
                        // member excluded by the caller's filter is not added.
                        CreditorClaimRow redundancy = claims.Find(model => model.claim_id == history.claim_id);
                        if (redundancy != null && !redundancy.Isclaim_group_idNull() &&
                            redundancy.claim_group_id == claim.claim_group_id)
                        {
                            info.PaidSum += history.Issum_paidNull() ? 0 : history.sum_paid;
                        }
                    }
                }
                results.Add(info);
            }

            return results;
        }

        /// <summary>
        /// Turns current-obligation claims into report rows. Only claims whose claim date is on or
        /// after the procedure start are kept, so claims with no date are dropped.
        /// </summary>
        private static List<CurrentClaimInfo> GetCurrentClaims(List<CreditorClaimRow> claims, Guid procId, ProcedureInfo procedure)
        {
            List<CurrentClaimInfo> results = new List<CurrentClaimInfo>();
            CreditorRegistryDS registryHistory = CreditorClaimHistoryBO.GetAllByManProcId(procId);
            // Reward descriptions used to flag the manager's remuneration among queue-11 claims.
            string[] rewards = GetCurrentCommitments();
            foreach (CreditorClaimRow claim in claims.Where(claim => !claim.Isclaim_dateNull() &&
            claim.claim_date >= procedure.StartDate))
            {
                CurrentClaimInfo info = new CurrentClaimInfo();
                info.Queue = claim.Is_queueNull() ? 0 : claim._queue;
                info.ClaimSum = claim.Isclaim_sumNull() ? 0 : claim.claim_sum;
                // IsRewardAU requires queue 11 and a commitment text that equals one of the reward
                // strings exactly, case included.
                if (claim._queue == 11 && !claim.IscommitmentNull() && rewards.Contains(claim.commitment))
                {
                    info.IsRewardAU = true;
                }
                // PaidSum starts at 0 and adds sum_paid from each current history row of the
                // claim. Unlike registry claims, no group totals are merged here.
                foreach (CreditorClaimHistoryRow history in registryHistory.CreditorClaimHistory)
                {
                    if (history.Isnext_idNull() && claim.claim_id == history.claim_id)
                    {
                        info.PaidSum += history.Issum_paidNull() ? 0 : history.sum_paid;
                    }
                }
                info.Commitment = claim.IscommitmentNull() ? string.Empty : claim.commitment;
                results.Add(info);
            }

            return results;
        }

        /// <summary>
        /// Returns a new array on each call, holding the exact reward descriptions matched in
        /// GetCurrentClaims.
        /// </summary>
        private static string[] GetCurrentCommitments()
        {
            return new string[] {
                "Вознаграждение финансового управляющего",
                "Вознаграждение временного управляющего",
                "Вознаграждение конкурсного управляющего",
                "Вознаграждение внешнего управляющего",
                "Вознаграждение арбитражному управляющему"
            };
        }

        /// <summary>
        /// Builds the company asset list: one entry per item row, followed by one entry per
        /// debtor-debt row of the procedure.
        /// </summary>
        private static List<ItemListInfo> GetItemList(Guid procId)
        {
            List<ItemListInfo> info = new List<ItemListInfo>();
            ItemListDS list = ItemListBO.GetItemList(procId);
            foreach (ItemListDS.ItemListRow item in list.ItemList)
            {
                ItemListInfo balance = new ItemListInfo();
                balance.Name = item.name;
                balance.ItemTypeId = item.group_id;
                // Bank deposit and cash items report their item_sum as the balance and leave
                // AssessedSum at its default. All other groups use the book price and the
                // estimated price.
                if (balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.BankDepositeAccounts) ||
                            balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets))
                {
                    balance.BalanceSum = item.item_sum;
                }
                else
                {
                    balance.BalanceSum = item.price_permanent;
                    balance.AssessedSum = item.price_estimation;
                }
                balance.IsNotIncluded = GetIsNotIncluded(item);
                balance.IsExcluded = item.item_exclude;
                // SoldSum and MortgageeSum are filled only when the item is sold or pledged;
                // otherwise they are 0.
                balance.SoldSum = item.item_sold ? item.price_sold : 0;
                balance.MortgageeSum = item.owned_by_mortgagee ? (double)item.owned_by_price : 0;
                balance.Note = string.Empty;
                // Real estate groups get a note built from their JSON: cadastral number, area,
                // address and kind of right, in that order, each added only when set. For example,
                // no cadastral number, area 45 and an address give "площадь: 45 кв.м. \nадрес:
                // ..." with no leading separator.
                if (balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.Apartment) ||
                    balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.Здание_сооружение) ||
                    balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.Земельный_участок) ||
                    balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.Жилое))
                {
                    // Real estate without JSON keeps the empty note.
                    if (!item.IsjsonNull())
                    {
                        OBVEVO.Domain.ItemInfo.RealEstateInfo real_estate_info = JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(item.json);
                        StringBuilder note = new StringBuilder();
                        if (!string.IsNullOrEmpty(real_estate_info.KadastrNumber))
                        {
                            note.Append($"кадастровый номер: {real_estate_info.KadastrNumber}");
                        }
                        if (real_estate_info.SquareObject != 0)
                        {
                            if (note.Length > 0)
                            {
                                note.Append(" \n");
                            }
                            note.Append($"площадь: {real_estate_info.SquareObject} кв.м.");
                        }
                        if (!string.IsNullOrEmpty(real_estate_info.Address))
                        {
                            if (note.Length > 0)
                            {
                                note.Append(" \n");
                            }
                            note.Append($"адрес: {real_estate_info.Address}");
                        }
                        if (!string.IsNullOrEmpty(real_estate_info.VidRight))
                        {
                            if (note.Length > 0)
                            {
                                note.Append(" \n");
                            }
                            note.Append($"вид права: {real_estate_info.VidRight}");
                        }
                        balance.Note = note.ToString();
                    }
                }
                else if (balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_легковой) ||
                         balance.ItemTypeId == DBCommon.GetGuid(DBCommon.SystemItemGroups.Vehicles))
                {
                    // Cars and other vehicles note only the year of manufacture, and only when it
                    // is present.
                    if (!item.Ismade_yearNull())
                    {
                        balance.Note = $"год выпуска: {item.made_year}";
                    }
                }
                info.Add(balance);
            }

            // Debtor debts are listed as items of the DeptorsDebt group. A null Summ or DebtValue
            // becomes 0, and MortgageeSum is not set for them.
            List<DeptorsDebtDS.DeptorsDebtRow> debts = DeptorDebtsBO.GetByManProcId(procId).DeptorsDebt.ToList();
            foreach (DeptorsDebtDS.DeptorsDebtRow debt in debts)
            {
                ItemListInfo deptorInfo = new ItemListInfo();
                deptorInfo.Name = debt.DebitorName;
                deptorInfo.ItemTypeId = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt);
                deptorInfo.BalanceSum = debt.IsSummNull() ? 0 : debt.Summ;
                deptorInfo.AssessedSum = debt.IsDebtValueNull() ? 0 : debt.DebtValue;
                deptorInfo.IsNotIncluded = debt.not_included;
                deptorInfo.IsExcluded = debt.item_exclude;
                deptorInfo.Note = string.Empty;
                deptorInfo.SoldSum = debt.item_sold ? debt.price_sold : 0;
                info.Add(deptorInfo);
            }
            return info;
        }

        //Физ лица
        private static List<PhysicalItemListInfo> PhysicalItemList(Guid procId)
        {
            // Builds the individual debtor's asset list from the rows returned by
            // GetListForKMAndIG, then appends the procedure's debtor debts. Each item's name, sums
            // and note come from the helpers below, which branch on is_personal and on the item
            // group.
            List<PhysicalItemListInfo> info = new List<PhysicalItemListInfo>();
            ItemListDS itemsDS = ItemListBO.GetListForKMAndIG(procId);
            foreach (ItemListDS.ItemListRow item in itemsDS.ItemList)
            {
                PhysicalItemListInfo balance = new PhysicalItemListInfo();
                balance.ItemTypeId = item.group_id;
                balance.IsPersonal = item.is_personal;
                balance.IsNotIncluded = GetIsNotIncluded(item);
                balance.IsExcluded = item.item_exclude;
                balance.Name = GetPhysicalItemName(item);
                // GetSums fills balance in place and reads balance.ItemTypeId and IsPersonal, so
                // both must be set before this call.
                GetSums(item, balance);
                balance.Note = GetPhysicalItemInfo(item);
                info.Add(balance);
            }
            //дебиторы
            List<DeptorsDebtDS.DeptorsDebtRow> rows = DeptorDebtsBO.GetByManProcId(procId).DeptorsDebt.ToList();
            foreach (DeptorsDebtDS.DeptorsDebtRow row in rows)
            {
                // Debts get a prefixed name. ResidualSum takes the debt's Summ, and AssessedSum
                // takes its DebtValue, or 0 when that is null.
                PhysicalItemListInfo deptorInfo = new PhysicalItemListInfo
                {
                    Name = string.Format("Дебиторская задолженность {0}", row.DebitorName),
                    ItemTypeId = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt),
                    AssessedSum = row.IsDebtValueNull() ? 0 : row.DebtValue,
                    ResidualSum = row.Summ,
                    IsNotIncluded = row.not_included,
                    IsExcluded = row.item_exclude,
                    SoldSum = row.item_sold ? row.price_sold : 0,
                    Note = string.Empty
                };
                // The note lists the document kind, number and date, with a separator only between
                // filled parts. Empty text values are skipped, and the date uses the short date
                // format of the current culture.
                if (!row.Isdebt_document_reasonNull() && !string.IsNullOrEmpty(row.debt_document_reason))
                {
                    deptorInfo.Note += string.Format("вид документа: {0}", row.debt_document_reason);
                }
                if (!row.Isdebt_number_reasonNull() && !string.IsNullOrEmpty(row.debt_number_reason))
                {
                    if (deptorInfo.Note.Length > 0)
                    {
                        deptorInfo.Note += " \n";
                    }
                    deptorInfo.Note += string.Format("номер документа: {0}", row.debt_number_reason);
                }
                if (!row.Isdebt_date_reasonNull())
                {
                    if (deptorInfo.Note.Length > 0)
                    {
                        deptorInfo.Note += " \n";
                    }
                    deptorInfo.Note += string.Format("дата документа: {0} г.", row.debt_date_reason.ToShortDateString());
                }
                info.Add(deptorInfo);
            }
            return info;
        }

        /// <summary>
        /// Only personal items of the Cash group can be marked not included, through a not_included
        /// value in their JSON. Every other item gives false, as does a Cash item without that key
        /// or with a value that is not a boolean.
        /// </summary>
        private static bool GetIsNotIncluded(ItemListDS.ItemListRow item)
        {
            if (item.is_personal)
            {
                var group = GetPersonalItemGroup(item.group_id);
                if (group == SystemPersonalItemGroups.Cash)
                {
                    // The JSON value is converted to text and then parsed, so both a JSON true
                    // (whose ToString gives "True") and the string "true" count.
                    var json = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.json);
                    if (json.ContainsKey("not_included"))
                    {
                        bool not_included;
                        bool.TryParse(json["not_included"].ToString(), out not_included);
                        return not_included;
                    }
                }
                else
                {
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Chooses the display name of an individual's item. Personal items are named by their
        /// personal group after reading the JSON. Other items use item.name, except cash assets,
        /// which are named by type6.
        /// </summary>
        private static string GetPhysicalItemName(ItemListDS.ItemListRow item)
        {
            string result = string.Empty;
            if (item.is_personal)
            {
                var personalGroup = GetPersonalItemGroup(item.group_id);
                var json = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.json);
                switch (personalGroup)
                {
                    case SystemPersonalItemGroups.Receivables:
                        // vid 0 means money on settlement accounts, and any other integer means
                        // cash. A non-integer vid falls back to g_name, while a missing vid leaves
                        // the name empty.
                        if (json.ContainsKey("vid"))
                        {
                            int vid;
                            if (int.TryParse(json["vid"].ToString(), out vid))
                            {
                                if (vid == 0)
                                {
                                    result = $"Денежные средства на расчетных счетах";
                                }
                                else
                                {
                                    result = $"Наличные денежные средства";
                                }
                            }
                            else
                            {
                                result = item.g_name;
                            }
                        }
                        break;
                    case SystemPersonalItemGroups.Shares:
                        // The company short name from the JSON is appended when present.
                        if (json.ContainsKey("short_name"))
                        {
                            result = $"Акции и иное участие в коммерческих организациях {json["short_name"].ToString()}";
                        }
                        else
                        {
                            result = $"Акции и иное участие в коммерческих организациях";
                        }
                        break;
                    case SystemPersonalItemGroups.Cash:
                        result = $"Дебиторская задолженность {item.name}";
                        break;
                    default:
                        result = item.name;
                        break;
                }
            }
            else
            {
                // type6 0 gives cash on hand, 1 gives money on accounts, and any other value gives
                // other funds.
                if (item.group_id == GetGuid(SystemItemGroups.CashAssets))
                {
                    if (item.type6 == 0)
                    {
                        result = "Денежные средства в кассе";
                    }
                    else if (item.type6 == 1)
                    {
                        result = "Денежные средства на расчетных счетах";
                    }
                    else
                    {
                        result = "Прочие денежные средства";
                    }
                }
                else
                {
                    result = item.name;
                }
            }

            return result;
        }

        /// <summary>
        /// Fills the money fields of balance in place from the item row and, for personal items,
        /// from its JSON. Fields it does not set keep their earlier values; for example, a
        /// Receivables item leaves DeterminedByAUSum and AssessedSum untouched.
        /// </summary>
        private static void GetSums(ItemListDS.ItemListRow item, PhysicalItemListInfo balance)
        {
            if (balance.IsPersonal)
            {
                var personalGroup = GetPersonalItemGroup(balance.ItemTypeId);
                var json = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.json);
                switch (personalGroup)
                {
                    // Property and Cash items take the acquisition sum from the JSON cost value
                    // when it parses, plus the manager's price and the estimated price.
                    case SystemPersonalItemGroups.ImmovableProperty:
                    case SystemPersonalItemGroups.MovableProperty:
                    case SystemPersonalItemGroups.Cash:
                        if (json.ContainsKey("cost"))
                            double.TryParse(json["cost"].ToString(), out balance.AcquisitionSum);
                        balance.DeterminedByAUSum = item.price_manager;
                        balance.AssessedSum = item.price_estimation;
                        break;
                    case SystemPersonalItemGroups.Receivables:
                        // A Receivables amount counts as ResidualSum only when its currency is the
                        // base one. Other currencies leave ResidualSum untouched and show the
                        // amount in the note instead.
                        if (json.ContainsKey("valuta"))
                        {
                            if (json["valuta"].ToString().ToLower() == ProfitCurrencyName)
                            {
                                balance.ResidualSum = item.price_manager;
                            }
                        }
                        break;
                    default:
                        balance.DeterminedByAUSum = item.price_manager;
                        balance.AssessedSum = item.price_estimation;
                        break;
                }
                // An item counts as sold when object_is_sale is true or accounts_receivable_status
                // equals 3. These two values are read with Parse, so a value that is not a boolean
                // or an integer throws.
                if (
                   (json.ContainsKey("object_is_sale") && bool.Parse(json["object_is_sale"].ToString())) ||
                   (json.ContainsKey("accounts_receivable_status") && int.Parse(json["accounts_receivable_status"].ToString()) == 3)
                )
                {
                    if (json.ContainsKey("object_sale_value"))
                        double.TryParse(json["object_sale_value"].ToString(), out balance.SoldSum);
                }
                // The pledge amount is read only when owned_by_mortgagee is true; a missing
                // owned_by_price leaves MortgageeSum untouched.
                if (json.ContainsKey("owned_by_mortgagee") && bool.Parse(json["owned_by_mortgagee"].ToString()))
                {
                    if (json.ContainsKey("owned_by_price"))
                        double.TryParse(json["owned_by_price"].ToString(), out balance.MortgageeSum);
                }
            }
            else
            {
                // For non-personal items, cash counts only in the base currency, bank deposits
                // always count item_sum, and other items use the book and estimated prices. Sold
                // and pledge sums come from the row columns, as in GetItemList.
                if (balance.ItemTypeId == GetGuid(SystemItemGroups.CashAssets))
                {
                    if (item.valuta.ToLower() == ProfitCurrencyName)
                    {
                        balance.ResidualSum = item.item_sum;
                    }
                }
                else if (balance.ItemTypeId == GetGuid(SystemItemGroups.BankDepositeAccounts))
                {
                    balance.ResidualSum = item.item_sum;
                }
                else
                {
                    balance.ResidualSum = item.price_permanent;
                    balance.AssessedSum = item.price_estimation;
                }
                balance.SoldSum = item.item_sold ? item.price_sold : 0;
                balance.MortgageeSum = item.owned_by_mortgagee ? (double)item.owned_by_price : 0;
            }
        }

        /// <summary>
        /// Builds the note of an individual's item. Personal items read their JSON and write
        /// group-specific fields in a fixed order; groups not listed in the switch give an empty
        /// note. Other items follow GetItemList for real estate and vehicles, and for cash assets
        /// add the name and any foreign-currency amount.
        /// </summary>
        private static string GetPhysicalItemInfo(ItemListDS.ItemListRow item)
        {
            StringBuilder info = new StringBuilder();
            if (item.is_personal)
            {
                var personalGroup = GetPersonalItemGroup(item.group_id);
                var json = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.json);
                switch (personalGroup)
                {
                    case SystemPersonalItemGroups.ImmovableProperty:
                        // The address is a nested JSON object whose text is parsed a second time.
                        // Without an address key, the empty dictionary keeps the text check below
                        // false.
                        Dictionary<string, object> address = new Dictionary<string, object>();
                        if (json.ContainsKey("address"))
                        {
                            address = JsonConvert.DeserializeObject<Dictionary<string, object>>(json["address"].ToString());
                        }

                        if (json.ContainsKey("name") && !string.IsNullOrEmpty(json["name"].ToString()))
                        {
                            info.Append($"вид имущества: {json["name"].ToString()}");
                        }
                        if (json.ContainsKey("vid") && !string.IsNullOrEmpty(json["vid"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"вид собственности: {json["vid"].ToString()}");
                        }
                        if (address.ContainsKey("text") && !string.IsNullOrEmpty(address["text"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"адрес (местонахождения): {address["text"].ToString()}");
                        }
                        if (json.ContainsKey("kadastr_number") && !string.IsNullOrEmpty(json["kadastr_number"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"кадастровый (условный) номер: {json["kadastr_number"].ToString()}");
                        }
                        if (json.ContainsKey("area") && !string.IsNullOrEmpty(json["area"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"площадь: {json["area"].ToString()} кв.м.");
                        }
                        break;
                    case SystemPersonalItemGroups.MovableProperty:
                        int type;
                        if (json.ContainsKey("type") && !string.IsNullOrEmpty(json["type"].ToString()) &&
                            int.TryParse(json["type"].ToString(), out type))
                        {
                            // The integer type is turned into a name by GetMovableItemGroupName; a
                            // missing or non-integer type adds nothing.
                            info.Append($"вид транспортного средства: {GetMovableItemGroupName(type)}");
                        }
                        if (json.ContainsKey("vid") && !string.IsNullOrEmpty(json["vid"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"вид собственности: {json["vid"].ToString()}");
                        }
                        if (json.ContainsKey("year") && !string.IsNullOrEmpty(json["year"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"год изготовления: {json["year"].ToString()}");
                        }
                        break;
                    case SystemPersonalItemGroups.Receivables:
                        int vid;
                        // vid 0 notes the account number, bank name and description, while other
                        // vid values note only the description. A missing or non-integer vid
                        // leaves the note empty, even when the currency is foreign.
                        if (json.ContainsKey("vid") && int.TryParse(json["vid"].ToString(), out vid))
                        {
                            if (vid == 0)
                            {
                                if (json.ContainsKey("account_number"))
                                {
                                    if (!string.IsNullOrEmpty(json["account_number"]?.ToString()))
                                        info.Append($"Счет: {json["account_number"].ToString()}");
                                }
                                if (json.ContainsKey("name") && !string.IsNullOrEmpty(json["name"].ToString()))
                                {
                                    if (info.Length > 0)
                                    {
                                        info.Append(" \n");
                                    }
                                    info.Append($"Наименование кредитной организации: {json["name"].ToString()}");
                                }
                                if (json.ContainsKey("description") && !string.IsNullOrEmpty(json["description"].ToString()))
                                {
                                    if (info.Length > 0)
                                    {
                                        info.Append(" \n");
                                    }
                                    info.Append(json["description"].ToString());
                                }
                            }
                            else
                            {
                                if (json.ContainsKey("description") && !string.IsNullOrEmpty(json["description"].ToString()))
                                {
                                    info.Append(json["description"].ToString());
                                }
                            }
                            // A currency other than the base one adds the manager's price with two
                            // decimals and grouped thousands, followed by the currency text as
                            // stored. For example, 1234.5 is shown as 1,234.50 when the current
                            // culture groups with commas.
                            if (json.ContainsKey("valuta") && json["valuta"].ToString().ToLower() != ProfitCurrencyName)
                            {
                                if (info.Length > 0)
                                {
                                    info.Append(" \n");
                                }
                                info.Append($"Сумма: {item.price_manager:#,0.00}, валюта: {json["valuta"].ToString()}.");
                            }
                        }
                        break;
                    case SystemPersonalItemGroups.Shares:
                        // Shares list the INN, share capital, participation share and nominal
                        // value, each only when non-empty.
                        if (json.ContainsKey("inn") && !string.IsNullOrEmpty(json["inn"].ToString()))
                        {
                            info.Append($"ИНН организации: {json["inn"].ToString()}");
                        }
                        if (json.ContainsKey("capital_sum") && !string.IsNullOrEmpty(json["capital_sum"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"Уставной капитал: {json["capital_sum"].ToString()}");
                        }
                        if (json.ContainsKey("proportion_portion") && !string.IsNullOrEmpty(json["proportion_portion"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"Доля участия: {json["proportion_portion"].ToString()}");
                        }
                        if (json.ContainsKey("proportion_nominal") && !string.IsNullOrEmpty(json["proportion_nominal"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"Номинальная стоимость: {json["proportion_nominal"].ToString()}");
                        }
                        break;
                    case SystemPersonalItemGroups.OtherSecurities:
                        if (json.ContainsKey("person_released_security") && !string.IsNullOrEmpty(json["person_released_security"].ToString()))
                        {
                            info.Append($"Лицо, выпустившее ценную бумагу: {json["person_released_security"].ToString()}");
                        }
                        if (json.ContainsKey("nominal") && !string.IsNullOrEmpty(json["nominal"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"номинальная величина обязательства: {json["nominal"].ToString()}");
                        }
                        if (json.ContainsKey("total") && !string.IsNullOrEmpty(json["total"].ToString()))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"общее количество: {json["total"].ToString()}");
                        }
                        break;
                    case SystemPersonalItemGroups.ValuableProperty:
                        int valuableType;
                        if (json.ContainsKey("type") && !string.IsNullOrEmpty(json["type"].ToString()) &&
                            int.TryParse(json["type"].ToString(), out valuableType))
                        {
                            // As with vehicles, the numeric type is turned into a name by
                            // GetValuablePropertyItemGroupName.
                            info.Append($"Вид имущества: {GetValuablePropertyItemGroupName(valuableType)}");
                        }
                        break;
                    case SystemPersonalItemGroups.Cash:
                        if (json.ContainsKey("foundation") && !string.IsNullOrEmpty(json["foundation"].ToString()))
                        {
                            info.Append($"Основания возникновения: {json["foundation"].ToString()}");
                        }
                        break;
                    case SystemPersonalItemGroups.MeansOfIndividualization:
                        // This group always gets the same fixed text and uses no JSON fields.
                        info.Append("Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации");
                        break;
                }
            }
            else
            {
                // Non-personal real estate uses the same four-part note as GetItemList.
                if (item.group_id == GetGuid(SystemItemGroups.Apartment) ||
                    item.group_id == GetGuid(SystemItemGroups.Здание_сооружение) ||
                    item.group_id == GetGuid(SystemItemGroups.Земельный_участок) ||
                    item.group_id == GetGuid(SystemItemGroups.Жилое))
                {
                    if (!item.IsjsonNull())
                    {
                        var real_estate_info = JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(item.json);
                        if (!string.IsNullOrEmpty(real_estate_info.KadastrNumber))
                        {
                            info.Append($"кадастровый номер: {real_estate_info.KadastrNumber}");
                        }
                        if (real_estate_info.SquareObject != 0)
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"площадь: {real_estate_info.SquareObject} кв.м.");
                        }
                        if (!string.IsNullOrEmpty(real_estate_info.Address))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"адрес: {real_estate_info.Address}");
                        }
                        if (!string.IsNullOrEmpty(real_estate_info.VidRight))
                        {
                            if (info.Length > 0)
                            {
                                info.Append(" \n");
                            }
                            info.Append($"вид права: {real_estate_info.VidRight}");
                        }
                    }
                }
                else if (item.group_id == GetGuid(SystemItemGroups.Транспорт_легковой) ||
                         item.group_id == GetGuid(SystemItemGroups.Vehicles))
                {
                    if (!item.Ismade_yearNull())
                    {
                        info.Append($"год выпуска: {item.made_year}");
                    }
                }
                else if(item.group_id == GetGuid(SystemItemGroups.CashAssets))
                {
                    // Cash assets start with the item name, then add the amount and currency on a
                    // new line only when the currency is not the base one.
                    info.Append(item.name);
                    if (item.valuta.ToLower() != ProfitCurrencyName)
                    {
                        if (info.Length > 0)
                        {
                            info.Append(" \n");
                        }
                        info.Append($"Сумма: {item.item_sum:#,0.00}, валюта: {item.valuta}.");
                    }
                }
                else
                {
                    // Any other group uses g_name as the note.
                    info.Append(item.g_name);
                }
            }
            return info.ToString();
        }
    }
}
