/*
 * Builds the text and structured records for a message announcing that a creditor's claims were
 * included in the creditor registry. TryGetClaims loads one creditor's root, included,
 * non-excluded claims that share the given date and reason in queues 1, 2, 3, 10, 41 to 44 and 50.
 * GetInclusionClaimMessageText turns that list into paragraphs, and BuildCreditorClaims turns it
 * into one DebtRecord per queue. CheckAndShowAlert is a separate pre-check: it warns about claims
 * without a stated amount or with denied claims, and returns whether the user chose to continue.
 * Every member is static and queries go through DB.g_Connection; the text and record builders
 * dereference the first claim, so they need a non-empty list.
 */
using Interop.Elrolor.Model.CreditorClaim;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.DAO;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Classifiers;
using Declension.Helpers;
using Hashing;

namespace Interop.Elrolor.Controller
{
    /// <summary>
    /// Stateless helper; members share only the logger, the text constants and the database
    /// connection used by the two queries.
    /// </summary>
    public class InclusionClaimMessageController
    {
        /// <summary>
        /// Used only when one of the two claim queries fails.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(InclusionClaimMessageController));

        /// <summary>
        /// Placeholder blank of eight underscores printed when the manager's phone or a claim's
        /// occurrence reason is missing.
        /// </summary>
        public const string HRULE8 = "________";

        /// <summary>
        /// Признак обнаружения, что поле размер заявленного требования указано неправильно
        /// </summary>
        private const string IncorrectStatedClaimAmountPattern = "В сообщении на ЕФРСБ поле «Сумма заявленных требований» может быть заполнено некорректно:";
        /// <summary>
        /// Alert line added by CheckAndShowAlert when any claim has no StatedClaimAmount; its
        /// asterisk points to the Note line.
        /// </summary>
        private const string ItemRequirementsWithoutDeclaredAmount = "- не у всех требований данного кредитора заполнена информация о размере заявленного требования*";
        /// <summary>
        /// Alert line added when CheckDeniedClaims finds at least one denied claim for the creditor
        /// in the procedure.
        /// </summary>
        private const string ItemRequirementsDeniedToInclusion = "- у кредитора имеются требования, по которым отказано во включении в реестр. Такие требования\nне будут учтены в сумме заявленных требований";
        /// <summary>
        /// Footnote for the asterisk above, appended only when some claim lacks a stated amount.
        /// </summary>
        private const string Note = "* Размер заявленного требования указывается в карточке требования в блоке Отзыв/Возражение.";
        /// <summary>
        /// Matches GetStatedClaimAmountSum, which falls back to the included sum when the stated
        /// amount is empty.
        /// </summary>
        private const string NoteToTheLightsTotalAmountGreater = "Если поле не заполнено для расчета учитывается размер включенного требования.";

        /// <summary>
        /// Returns one CreditorClaimInfo per matching row, or an empty list when nothing matches.
        /// claimRow supplies only date_in and reason; the creditor and procedure come from the Guid
        /// arguments. Unlike CheckDeniedClaims, a failure is not swallowed: it is logged and
        /// rethrown as BOException, so callers must handle it.
        /// </summary>
        public static IEnumerable<CreditorClaimInfo> TryGetClaims(CreditorRegistryDS.CreditorClaimRow claimRow, Guid manProcId, Guid contactId)
        {
            try
            {
                var claims = new List<CreditorClaimInfo>();
                // The command and reader are disposed by the using blocks before the list is
                // returned, so the rows are fully read first.
                using (var cmd = BaseDAO.CreateDbCommand(DB.g_Connection, SelectInclusionClaims()))
                {
                    cmd.AddParameterWithValue("@date_in", claimRow.date_in, DbType.DateTime);
                    cmd.AddParameterWithValue("@reason", claimRow.reason, DbType.String);
                    cmd.AddParameterWithValue("@contact_id", contactId, DbType.Guid);
                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            claims.Add(new CreditorClaimInfo(reader));
                        }
                    }
                    return claims;
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при получении требований кредитора", ex);
                throw new BOException("Произошла ошибка при получении требований кредитора", ex);
            }
        }

        /// <summary>
        /// Only root claims (root_id equal to claim_id) that are not excluded, have no status and
        /// are marked included qualify. Because the WHERE clause tests cr columns, claims with no
        /// matching registry row drop out despite the LEFT JOIN. The queue list matches the queues
        /// that GetQueueName and GetOrderOfExecutionType handle.
        /// </summary>
        private static string SelectInclusionClaims()
        {
            var sql = new StringBuilder();
            sql.Append("SELECT cr.queue AS queue, cr.part AS part, cr.contact_id AS contact_id, ");
            sql.Append("cc.claim_id AS claim_id, cc.date_in AS date_in, cc.claim_sum AS claim_sum, cc.claim AS claim, cc.reason AS reason, cc.commitment AS commitment, ");
            sql.Append("cc.claim_ref_id AS claim_ref_id, cc.stated_claim_amount AS stated_claim_amount ");
            sql.Append("FROM creditorclaim as cc ");
            sql.Append("LEFT JOIN CreditorRegistry AS cr ON cr.registry_id = cc.registry_id ");
            sql.Append("WHERE cc.root_id = cc.claim_id AND cc.exclude_date is null AND cc.status is null AND ");
            sql.Append("cc.include = true AND cc.date_in = @date_in AND cc.reason = @reason AND ");
            sql.Append("cr.contact_id = @contact_id AND cr.manproc_id = @manproc_id AND ");
            sql.Append("((cr.queue = 1 or cr.queue = 2 or cr.queue = 3 or cr.queue = 10) OR ");
            sql.Append("(cr.queue = 41 or cr.queue = 42 or cr.queue = 43 or cr.queue = 44) OR ");
            sql.Append("cr.queue = 50)");
            return sql.ToString();
        }

        /// <summary>
        /// Reports whether the creditor has any denied claim in this procedure; claimRow does not
        /// enter the query. A query error is logged and yields false, so CheckAndShowAlert then
        /// shows no denied-claims line.
        /// </summary>
        public static bool CheckDeniedClaims(CreditorRegistryDS.CreditorClaimRow claimRow, Guid manProcId, Guid contactId)
        {
            try
            {
                using (var cmd = BaseDAO.CreateDbCommand(DB.g_Connection, SelectDeniedClaims()))
                {
                    cmd.AddParameterWithValue("@contact_id", contactId, DbType.Guid);
                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    using (var reader = cmd.ExecuteReader())
                    {
                        // The first row read is enough; the loop returns at once and never
                        // iterates twice.
                        while (reader.Read())
                        {
                            return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при получении требований кредитора", ex);
            }
            return false;
        }

        /// <summary>
        /// Same columns and queue filter as SelectInclusionClaims, but without the date, reason,
        /// root or include conditions. Any denied claim of this creditor in the procedure therefore
        /// counts.
        /// </summary>
        private static string SelectDeniedClaims()
        {
            var sql = new StringBuilder();
            sql.Append("SELECT cr.queue AS queue, cr.part AS part, cr.contact_id AS contact_id, ");
            sql.Append("cc.claim_id AS claim_id, cc.date_in AS date_in, cc.claim_sum AS claim_sum, cc.claim AS claim, cc.reason AS reason, cc.commitment AS commitment, ");
            sql.Append("cc.claim_ref_id AS claim_ref_id, cc.stated_claim_amount AS stated_claim_amount ");
            sql.Append("FROM creditorclaim as cc ");
            sql.Append("LEFT JOIN CreditorRegistry AS cr ON cr.registry_id = cc.registry_id ");
            sql.Append("WHERE cc.is_denied = true AND ");
            sql.Append("cr.contact_id = @contact_id AND cr.manproc_id = @manproc_id AND ");
            sql.Append("((cr.queue = 1 or cr.queue = 2 or cr.queue = 3 or cr.queue = 10) OR ");
            sql.Append("(cr.queue = 41 or cr.queue = 42 or cr.queue = 43 or cr.queue = 44) OR ");
            sql.Append("cr.queue = 50)");
            return sql.ToString();
        }

        /// <summary>
        /// Builds the paragraph on where the claim documents can be reviewed, in this order:
        /// reception hours, manager address, phone, court and case number. The hours are added only
        /// when both the begin and end times are set. A missing phone prints HRULE8, and a missing
        /// court or address leaves that part empty.
        /// </summary>
        private static string makePodlezhatText(ManagerProcedureDS.ManagerProcedureRow efrsbManProcRow, ManagerDS.ManagerRow efrsbManagerRow)
        {
            var sb = new StringBuilder();
            sb.Append("Ознакомиться с требованием и приложенными к нему документами лица, участвующие в деле о банкротстве, могут");
            if (!efrsbManagerRow.Isreception_time_beginNull() && !efrsbManagerRow.Isreception_time_endNull()) sb.AppendFormat(" c {0} до {1}", efrsbManagerRow.reception_time_begin.ToShortTimeString(), efrsbManagerRow.reception_time_end.ToShortTimeString());
            sb.Append(" в рабочие дни по адресу: ");
            sb.Append(getAddressFromManager(efrsbManagerRow));
            sb.Append(", предварительно согласовав дату и время ознакомления по телефону: ");
            sb.Append(efrsbManagerRow.IsphoneNull() ? HRULE8 : efrsbManagerRow.phone);
            sb.Append(", а также в ");
            sb.Append(getShortNameCourt(efrsbManProcRow));
            sb.Append(" в рамках дела о банкротстве ");
            sb.Append(getCaseNumber(efrsbManProcRow));
            sb.Append(".");
            return sb.ToString();
        }

        /// <summary>
        /// default_post_address chooses which manager address is printed: 0 uses the a_ fields, 1
        /// uses the h_ fields, 2 uses c_address as stored. Null or any other value gives an empty
        /// string.
        /// </summary>
        private static string getAddressFromManager(ManagerDS.ManagerRow man)
        {
            if (man.Isdefault_post_addressNull())
                return string.Empty;

            if (man.default_post_address == 0)
            {
                return man.a_index.Address(man.a_region, man.a_city, man.a_address, StringUtils.AddressForm.Comma);
            }
            else if (man.default_post_address == 1)
            {
                return man.h_index.Address(man.h_region, man.h_city, man.h_address, StringUtils.AddressForm.Comma);
            }
            else if (man.default_post_address == 2)
            {
                return man.c_address;
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// The court is the contact referenced by the procedure row, and its name is kept in
        /// lastname. The name is declined into the locative case so it reads after the preposition
        /// written just before it. A missing id, missing contact or empty name gives an empty
        /// string.
        /// </summary>
        private static string getShortNameCourt(ManagerProcedureDS.ManagerProcedureRow efrsbManProcRow)
        {
            if (efrsbManProcRow.Iscontact_idNull() || efrsbManProcRow.contact_id == Guid.Empty)
                return string.Empty;
            var contactDS = ContactBO.GetById(efrsbManProcRow.contact_id);
            if (!contactDS.Contact.Any())
                return string.Empty;
            var contactRow = contactDS.Contact[0];
            if (contactRow.IslastnameNull() || string.IsNullOrEmpty(contactRow.lastname))
                return string.Empty;
            return contactRow.lastname.GetTextToPadezh(Padezh.LocationPadezh);
        }

        /// <summary>
        /// Prefers verdict_id and falls back to verdict_def_id. If both are empty only "№" is
        /// printed. Otherwise "№ " is prefixed unless the value already contains "№": "A-1" becomes
        /// "№ A-1", while "№A-1" is kept as is.
        /// </summary>
        private static string getCaseNumber(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            var verdictId = manProcRow.Isverdict_idNull() ? string.Empty : manProcRow.verdict_id;
            if (string.IsNullOrEmpty(verdictId))
                verdictId = manProcRow.Isverdict_def_idNull() ? string.Empty : manProcRow.verdict_def_id;
            if (string.IsNullOrEmpty(verdictId))
                return "№";
            return string.Format("{0}{1}", (verdictId.IndexOf("№") == -1 ? "№ " : string.Empty), verdictId);
        }

        /// <summary>
        /// Produces the sentence announcing the inclusion, so claims must be non-empty. The header
        /// uses the first claim's InclusionReason for the whole text. With one queue the claims
        /// continue the sentence directly. With several queues the sentence ends with a colon and
        /// each queue becomes its own "- ..." line ending in a period.
        /// </summary>
        private static string makeTreboavanieText(ManagerProcedureDS.ManagerProcedureRow manProcRow, IEnumerable<CreditorClaimInfo> claims)
        {
            var sb = new StringBuilder();

            CreditorClaimInfo firstClaim = claims.FirstOrDefault();
            sb.AppendFormat("Настоящим {0} уведомляет, что {1}", getManagerType(manProcRow), getHeaderText(firstClaim.InclusionReason));

            var claimList = claims.GroupBy(k => k.Queue);
            if (claimList.Count() == 1)
            {
                var included = GetOccurrenceReason(firstClaim, HRULE8);
                // hasDifferences is true when any claim's normalized occurrence reason differs
                // from the first one's. "loan" and "loan." count as equal because
                // GetOccurrenceReason strips the period. When true, includedClaims lists a reason
                // for each claim instead of one shared reason.
                var hasDifferences = !claims.All(k => GetOccurrenceReason(k, HRULE8) == included);
                sb.AppendFormat(" {0}", includedClaims(claims, hasDifferences));
            }
            else
            {
                sb.Append(":");
                foreach (var claimGroup in claimList)
                {
                    CreditorClaimInfo firstClaimChild = claimGroup.FirstOrDefault();
                    var included = GetOccurrenceReason(firstClaimChild, HRULE8);
                    var hasDifferences = !claimGroup.All(k => GetOccurrenceReason(k, HRULE8) == included);
                    sb.AppendFormat("\n- {0}.", includedClaims(claimGroup, hasDifferences));
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Builds the manager's role title. An acting manager gets "исполняющий обязанности " and
        /// genitive words, so the phrase stays grammatical. For example, Observation without acting
        /// status gives "временный управляющий". Procedure types outside the switch get no
        /// adjective, only the noun.
        /// </summary>
        private static string getManagerType(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            var procType = DBCommon.GetProcedureType(manProcRow.procedure_id);
            var roleManager = new StringBuilder();

            if (manProcRow.is_iomanager) roleManager.Append("исполняющий обязанности ");

            switch (procType)
            {
                case DBCommon.ManagerProcedureType.ObservationNew:
                case DBCommon.ManagerProcedureType.Observation:
                    roleManager.Append(manProcRow.is_iomanager ? "временного" : "временный");
                    break;
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.AbsentDebtor:
                    roleManager.Append(manProcRow.is_iomanager ? "конкурсного" : "конкурсный");
                    break;
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                case DBCommon.ManagerProcedureType.ExternalManagement:
                    roleManager.Append(manProcRow.is_iomanager ? "внешнего" : "внешний");
                    break;
                case DBCommon.ManagerProcedureType.DebtRestructuring:
                case DBCommon.ManagerProcedureType.PropertyRealization:
                case DBCommon.ManagerProcedureType.DeceasedDebtor:
                    roleManager.Append(manProcRow.is_iomanager ? "финансового" : "финансовый");
                    break;
                default:
                    break;
            }
            roleManager.Append(manProcRow.is_iomanager ? " управляющего" : " управляющий");
            return roleManager.ToString();
        }

        /// <summary>
        /// Rewrites a leading "определение", "решение" or "представление" (matched in any case)
        /// into its instrumental form so it follows the header's "что". The trimmed text is
        /// returned with that word in lowercase, e.g. "Определение суда" becomes "определением
        /// суда". Any other text, null or empty is returned unchanged and untrimmed.
        /// </summary>
        private static string getHeaderText(string text)
        {
            if (string.IsNullOrEmpty(text))
                return text;
            var restextTrim = text.Trim();
            // Text holding only whitespace trims to "", so firstWord is empty and the original
            // text is returned.
            var firstWord = restextTrim.Split(new char[] { ' ' }).FirstOrDefault();
            if (string.IsNullOrEmpty(firstWord))
                return text;
            var wordChangeList = new Dictionary<string, string>
            {
                { "определение", "определением" },
                { "решение", "решением" },
                { "представление", "представлением" },
            };

            if (wordChangeList.ContainsKey(firstWord.ToLower()))
                return ReplaceFirstWord(restextTrim, firstWord, wordChangeList[firstWord.ToLower()]);

            return text;
        }

        /// <summary>
        /// The word is used as a regex pattern and count 1 replaces only its first occurrence.
        /// Callers pass only a word whose lowercase form is one of the three letter-only keys.
        /// </summary>
        private static string ReplaceFirstWord(string text, string word, string change)
        {
            var regex = new Regex(word);
            return regex.Replace(text, change, 1);
        }

        /// <summary>
        /// Returns the opening phrase for a queue, in singular or plural according to
        /// isSingleClaim. Queue 3 reads as the fourth queue when the debtor is a builder and as the
        /// third otherwise; queue 10 also reads as the third. Queues 41 to 44 and 50 have their own
        /// wording outside the registry, and any other queue gives an empty string.
        /// </summary>
        private static string GetQueueName(int queue, bool isBuilderDebtor, bool isSingleClaim)
        {
            if (queue == 1 || queue == 2 || queue == 3 || queue == 10)
            {
                var sb = new StringBuilder();
                switch (queue)
                {
                    case 1: sb.Append("в первую"); break;
                    case 2: sb.Append("во вторую"); break;
                    case 3: sb.Append(isBuilderDebtor ? "в четвёртую" : "в третью"); break;
                    case 10: sb.Append("в третью"); break;
                }
                sb.Append(" очередь реестра требований кредиторов ");
                sb.Append(isSingleClaim ? " включено требование" : " включены требования");
                return sb.ToString();
            }
            else if (queue == 41 || queue == 42 || queue == 43 || queue == 44)
            {
                var sb = new StringBuilder();
                sb.Append(isSingleClaim ? "признано подлежащим" : "признаны подлежащими");
                sb.Append(" удовлетворению  за счет имущества должника, оставшегося после удовлетворения требований кредиторов, включенных в реестр требований кредиторов, ");
                sb.Append(isSingleClaim ? "требование" : "требования");
                return sb.ToString();
            }
            else if (queue == 50)
            {
                var sb = new StringBuilder();
                sb.Append(isSingleClaim ? "признано подлежащим" : "признаны подлежащими");
                sb.Append(" удовлетворению в очередности, предшествующей распределению ликвидационной квоты, ");
                sb.Append(isSingleClaim ? "требование" : "требования");
                return sb.ToString();
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// A person creditor's full name is declined into the genitive, passing the negation of the
        /// contact's sex flag. Other creditors use shortname, or lastname when shortname is empty.
        /// An INN is always printed, with underscores when it is missing, but ОГРН appears only
        /// when present.
        /// </summary>
        private static string GetCreditorText(CreditorClaimInfo firstClaim)
        {
            var sb = new StringBuilder();

            string nameKreditor;
            if (firstClaim.ContactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person))
            {
                nameKreditor = StringUtils.FullName(firstClaim.ContactRow.IsfirstnameNull() ? string.Empty : firstClaim.ContactRow.firstname
                                                        , firstClaim.ContactRow.IsmiddlenameNull() ? string.Empty : firstClaim.ContactRow.middlename
                                                        , firstClaim.ContactRow.IslastnameNull() ? string.Empty : firstClaim.ContactRow.lastname);
                nameKreditor = GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(nameKreditor, Padezh.RodPadezh, !firstClaim.ContactRow.sex);
            }
            else
            {
                nameKreditor = firstClaim.ContactRow.IsshortnameNull() ? string.Empty : firstClaim.ContactRow.shortname;
                if (string.IsNullOrEmpty(nameKreditor))
                    nameKreditor = firstClaim.ContactRow.IslastnameNull() ? string.Empty : firstClaim.ContactRow.lastname;
            }
            sb.Append(nameKreditor);
            sb.Append(" (");
            sb.AppendFormat("ИНН {0}", (!firstClaim.ContactRow.IsinnNull() && !string.IsNullOrEmpty(firstClaim.ContactRow.inn)) ? firstClaim.ContactRow.inn : "__________");
            if (!firstClaim.ContactRow.IsogrnNull() && !string.IsNullOrEmpty(firstClaim.ContactRow.ogrn)) sb.AppendFormat(", ОГРН {0}", firstClaim.ContactRow.ogrn);
            sb.Append(")");
            return sb.ToString();
        }

        /// <summary>
        /// One claim prints its own amount and reason. Several claims print their total, then the
        /// per-claim breakdown, and add the shared reason only when all reasons match. "#,#.00"
        /// uses current-culture separators, shows two decimals and no leading zero, so 0.5 prints
        /// as ".50" (decimal mark per culture).
        /// </summary>
        private static string includedClaims(IEnumerable<CreditorClaimInfo> claims, bool hasDifferences)
        {
            var sb = new StringBuilder();
            bool isSingleClaim = claims.Count() == 1;
            CreditorClaimInfo firstClaim = claims.FirstOrDefault();
            string included = GetOccurrenceReason(firstClaim, HRULE8);

            sb.AppendFormat("{0} ", GetQueueName(firstClaim.Queue, firstClaim.IsBuilderDebtor, isSingleClaim));
            sb.Append(GetCreditorText(firstClaim));

            if (isSingleClaim)
            {
                sb.AppendFormat(" в размере {0:#,#.00} руб. ", firstClaim.Sum);
                sb.AppendFormat("Основание возникновения требования: {0}.", included);
            }
            else
            {
                sb.AppendFormat(" на общую сумму {0:#,#.00} руб. ", claims.Sum(i => i.Sum));
                sb.AppendFormat(", из которых: {0}.", getClaimText(claims, hasDifferences));
                if (!hasDifferences)
                    sb.AppendFormat(" Основанием возникновения требований является {0}.", included);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Joins the per-claim fragments with ", " in enumeration order; an empty sequence gives an
        /// empty string.
        /// </summary>
        private static string getClaimText(IEnumerable<CreditorClaimInfo> claims, bool hasDifferences = false)
        {
            var sb = new StringBuilder();
            foreach (var claim in claims)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.Append(getClaimDif(claim, hasDifferences));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Formats one claim as "amount руб. - obligation type". Its occurrence reason is appended
        /// only when the reasons in its group differ.
        /// </summary>
        private static string getClaimDif(CreditorClaimInfo claim, bool hasDifferences = false)
        {
            var sb = new StringBuilder();
            sb.AppendFormat("{0:#,#.00} руб. - {1}", claim.Sum, claim.ObligationType);
            if (hasDifferences) sb.AppendFormat(", основание возникновения: {0}", GetOccurrenceReason(claim, HRULE8));
            return sb.ToString();
        }

        /// <summary>
        /// Uses the claim's own reason, or defaultText when it is empty, then strips one trailing
        /// period so the caller's sentence can add its own. For example, "loan." becomes "loan". An
        /// empty result stays empty instead of failing on Substring.
        /// </summary>
        private static string GetOccurrenceReason(CreditorClaimInfo claimRow, string defaultText = "")
        {
            string occurrence = defaultText;
            if (!string.IsNullOrEmpty(claimRow.OccurrenceReason))
                occurrence = claimRow.OccurrenceReason;
            if (!string.IsNullOrEmpty(occurrence) && occurrence.Substring(occurrence.Length - 1, 1) == ".")
                occurrence = occurrence.Substring(0, occurrence.Length - 1);
            return occurrence;
        }

        /// <summary>
        /// Looks up the commitment whose name equals the claim's ObligationType exactly. An empty
        /// name or no match counts as voting (false).
        /// </summary>
        private static bool isCommitmentNonVoting(CommitmentDS.CommitmentDataTable commitment, string commitmentName)
        {
            if (string.IsNullOrEmpty(commitmentName))
                return false;

            var commit = commitment.FirstOrDefault(k => k.commitment_name == commitmentName);
            if (commit == null)
                return false;

            return commit.non_voting;
        }

        /// <summary>
        /// Groups the claims by queue and returns one DebtRecord per queue. All records share a
        /// single CreditorParty built from the first claim's contact, so claims must be non-empty
        /// and belong to one creditor. The commitment table is loaded once and reused for every
        /// group's voting checks.
        /// </summary>
        internal static IEnumerable<DebtRecord> BuildCreditorClaims(IEnumerable<CreditorClaimInfo> claims)
        {
            var firstClaim = claims.FirstOrDefault();
            var creditor = new CreditorParty(firstClaim.ContactRow);
            var claimList = claims.GroupBy(k => k.Queue);
            var lstReportClaims = new List<DebtRecord>();
            var data = CommitmentBO.GetAll().Commitment;

            foreach (var claimGroup in claimList)
            {
                CreditorClaimInfo firstClaimChild = claimGroup.FirstOrDefault();
                var repClaims = new DebtRecord();

                repClaims.DateIn = firstClaimChild.DateIn;
                repClaims.Creditor = creditor;
                repClaims.PrincipalDebtSum = GetPrincipalDebtSum(claimGroup, data);
                repClaims.FinancialSanctionsSum = GetFinancialSanctionsSum(claimGroup, data);
                // This overload joins each group's distinct reasons rather than normalizing one
                // claim's reason.
                repClaims.OccurrenceReason = GetOccurrenceReason(claimGroup);
                // The wages flag is set only for queue 2 claims of a physical creditor.
                repClaims.IsArrearsWagesSeverancePay = firstClaimChild.Queue == 2 && repClaims.Creditor.IsPhysical;
                repClaims.OrderOfExecutionType = GetOrderOfExecutionType(firstClaimChild.Queue, firstClaimChild.IsBuilderDebtor);
                repClaims.SecurityCollateralType = GetSecurityCollateralType(claimGroup, firstClaimChild.Queue);
                // The secured sum is filled only for a mixed group; for Yes or No it stays at its
                // default.
                if (repClaims.SecurityCollateralType == YesNoPartial.Partially)
                    repClaims.ClaimsSecuredCollateralSum = GetClaimsSecuredCollateralSum(claimGroup);
                repClaims.StatedClaimAmountSum = GetStatedClaimAmountSum(claimGroup);
                lstReportClaims.Add(repClaims);
            }

            return lstReportClaims;
        }

        /// <summary>
        /// Example for queue 3: part 0 with 100, part 1 voting with 200, part 1 non-voting with 50
        /// and part 3 with 30 give 300. In queues 1 and 2 a non-voting part 1 claim still counts
        /// here.
        /// </summary>
        private static decimal GetPrincipalDebtSum(IEnumerable<CreditorClaimInfo> claims, CommitmentDS.CommitmentDataTable data)
        {
            decimal sum = 0;
            foreach (CreditorClaimInfo claim in claims)
            {
                // Parts 3 and 4 are never principal debt. In queues 3, 10, 41 to 44 and 50, part 1
                // claims whose commitment is non-voting are moved to sanctions instead.
                if (claim.Part == 3 || claim.Part == 4)
                    continue;
                if ((claim.Queue == 3 || claim.Queue == 10 || claim.Queue == 41 || claim.Queue == 42 || claim.Queue == 43 || claim.Queue == 44 || claim.Queue == 50) && claim.Part == 1)
                {
                    if (isCommitmentNonVoting(data, claim.ObligationType))
                        continue;
                }

                sum += claim.Sum;
            }
            return sum;
        }

        /// <summary>
        /// Complements GetPrincipalDebtSum: the same example gives 80 (the non-voting 50 plus the
        /// part 3 claim's 30). Queues 1 and 2 never contribute, so a part 3 or 4 claim there lands
        /// in neither sum.
        /// </summary>
        private static decimal GetFinancialSanctionsSum(IEnumerable<CreditorClaimInfo> claims, CommitmentDS.CommitmentDataTable data)
        {
            decimal sum = 0;
            foreach (CreditorClaimInfo claim in claims)
            {
                // Parts 0 and 2 are never sanctions. Part 1 counts only when its commitment is
                // non-voting, and every other part, such as 3 or 4, counts in full.
                if (claim.Queue == 1 || claim.Queue == 2 || claim.Part == 2 || claim.Part == 0)
                    continue;
                if (claim.Part == 1)
                {
                    if (!isCommitmentNonVoting(data, claim.ObligationType))
                        continue;
                }

                sum += claim.Sum;
            }
            return sum;
        }

        /// <summary>
        /// Collects distinct non-empty reasons in first-seen order, joined with ", ". The match is
        /// exact, so "loan" and "loan." both appear. If every reason is empty the result is an
        /// empty string.
        /// </summary>
        private static string GetOccurrenceReason(IEnumerable<CreditorClaimInfo> claims)
        {
            List<string> aCs = new List<string>();
            StringBuilder occReason = new StringBuilder();
            foreach (var claim in claims)
            {
                if (aCs.Contains(claim.OccurrenceReason) || string.IsNullOrEmpty(claim.OccurrenceReason))
                    continue;

                if (occReason.Length > 0) occReason.Append(", ");
                occReason.Append(claim.OccurrenceReason);

                aCs.Add(claim.OccurrenceReason);
            }
            return occReason.ToString();
        }

        /// <summary>
        /// Same queue mapping as GetQueueName. Queue 3 is the fourth queue for a builder debtor, 10
        /// is the third, 41 to 44 fall outside the registry, 50 is Other, and unknown queues give
        /// None.
        /// </summary>
        private static CreditorQueue GetOrderOfExecutionType(int queue, bool isBuilderDebtor)
        {
            switch (queue)
            {
                case 1:
                    return CreditorQueue.FirstQueue;
                case 2:
                    return CreditorQueue.SecondQueue;
                case 3:
                    return isBuilderDebtor ? CreditorQueue.FourthQueue : CreditorQueue.ThirdQueue;
                case 10:
                    return CreditorQueue.ThirdQueue;
                case 41:
                case 42:
                case 43:
                case 44:
                    return CreditorQueue.OutOfRegistryQueue;
                case 50:
                    return CreditorQueue.Other;
            }

            return CreditorQueue.None;
        }

        /// <summary>
        /// Part 1 marks a claim as secured by collateral. For example, parts {1, 0} give Partially,
        /// {1, 1} give Yes and {0, 2} give No. Queues 1 and 2 are always No, and an unknown queue
        /// gives None.
        /// </summary>
        private static YesNoPartial GetSecurityCollateralType(IEnumerable<CreditorClaimInfo> claims, int queue)
        {
            switch (queue)
            {
                case 1:
                case 2:
                    return YesNoPartial.No;
                case 3:
                case 10:
                case 41:
                case 42:
                case 43:
                case 44:
                case 50:
                    var doesIncludeSecCred = claims.Any(k => k.Part == 1);
                    var doesIncludeUnSecCred = claims.Any(k => k.Part != 1);
                    if (doesIncludeSecCred && doesIncludeUnSecCred)
                        return YesNoPartial.Partially;
                    if (doesIncludeSecCred && !doesIncludeUnSecCred)
                        return YesNoPartial.Yes;
                    if (!doesIncludeSecCred && doesIncludeUnSecCred)
                        return YesNoPartial.No;
                    return YesNoPartial.None;
            }
            return YesNoPartial.None;
        }

        /// <summary>
        /// Sums only the part 1 claims, the same ones GetSecurityCollateralType treats as secured.
        /// </summary>
        private static decimal GetClaimsSecuredCollateralSum(IEnumerable<CreditorClaimInfo> claims)
        {
            decimal sum = 0;
            foreach (var claim in claims.Where(k => k.Part == 1))
            {
                sum += claim.Sum;
            }
            return sum;
        }

        /// <summary>
        /// A claim without a stated amount falls back to its included Sum. For example, stated 100
        /// plus a claim without one but with Sum 40 gives 140.
        /// </summary>
        private static decimal GetStatedClaimAmountSum(IEnumerable<CreditorClaimInfo> claims)
        {
            decimal sum = 0;
            foreach (var claim in claims)
            {
                if (claim.StatedClaimAmount.HasValue)
                    sum += claim.StatedClaimAmount.Value;
                else
                    sum += claim.Sum;
            }
            return sum;
        }

        /// <summary>
        /// Joins up to four paragraphs with a blank line between each: the foundation text, the
        /// inclusion statement, the review paragraph, and the next court hearing when the settings
        /// ask for it. claims must be non-empty.
        /// </summary>
        public static string GetInclusionClaimMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, IEnumerable<CreditorClaimInfo> claims)
        {
            var sb = new StringBuilder();
            sb.Append(MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));
            sb.AppendLine().AppendLine();
            sb.Append(InclusionClaimMessageController.makeTreboavanieText(manProcRow, claims));
            sb.AppendLine().AppendLine();
            sb.Append(InclusionClaimMessageController.makePodlezhatText(manProcRow, managerRow));

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Returns true without any dialog when every claim has a stated amount and no denied claim
        /// is found. Otherwise it builds one alert with the header line printed once, then returns
        /// the user's choice. For example, all amounts stated but a denied claim present gives the
        /// header plus the denied line, with no footnotes.
        /// </summary>
        public static bool CheckAndShowAlert(IEnumerable<CreditorClaimInfo> claims, CreditorRegistryDS.CreditorClaimRow claimRow, Guid manProcId, Guid contactId, IWin32Window owner = null)
        {
            var sb = new StringBuilder();
            bool hasWithoutDeclaredAmount = claims.Any(x => !x.StatedClaimAmount.HasValue);
            if (hasWithoutDeclaredAmount)
            {
                sb.AppendLine(IncorrectStatedClaimAmountPattern);
                sb.AppendLine(ItemRequirementsWithoutDeclaredAmount);
            }
            if (CheckDeniedClaims(claimRow, manProcId, contactId))
            {
                // Writes the header only if the missing-amount branch has not already written it.
                if (sb.Length == 0)
                    sb.AppendLine(IncorrectStatedClaimAmountPattern);
                sb.AppendLine(ItemRequirementsDeniedToInclusion);
            }
            if (sb.Length > 0)
            {
                // The footnotes explain the asterisk on the missing-amount line, so they are added
                // only with that line.
                if (hasWithoutDeclaredAmount)
                {
                    sb.AppendLine();
                    sb.AppendLine(Note);
                    sb.AppendLine(NoteToTheLightsTotalAmountGreater);
                }
                return ShowAlert(sb.ToString(), owner);
            }
            return true;
        }

        private static bool ShowAlert(string message, IWin32Window owner = null)
        {
            // The dialog is modal and disposed by the using block once its result has been read.
            using (var form = new FormCustomDialog(Application.ProductName, message, "Продолжить", "Отмена", SystemIcons.Question, 760, 0, showIcon: false, showUnderline: true))
            {
                form.ShowDialog(owner);
                // Returns true only when the dialog result is OK1. The caller treats true as
                // "continue", so a closed or cancelled dialog reports false, and only OK1 lets
                // generation go on.
                return (form.CustomDialogResult == FormCustomDialog.CustomDialogResults.OK1);
            }
        }
    }
}
