/*
 * Turns a creditor's claims into the text and data of a notice that the claims were included in
 * the creditor register. It uses database rows about the claims, the procedure and the manager.
 * TryGetClaims loads one creditor's included root claims that share the receipt date and reason of
 * a chosen claim row. CheckAndShowAlert then warns about missing stated amounts or denied claims
 * and lets the user cancel. GetInclusionClaimMessageText builds the notice text from these claims,
 * grouped by queue, and BuildCreditorRegistryItems turns the same claims into one DebtRecord per
 * queue with separate sums. GetCreditorClaimModel separately groups selection rows by creditor
 * short name and receipt date.
 */
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.DAO;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using CreditorSelectForEfsrb = OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using static OBVEVO.Data.DBCommon;
using Answers;
using App.Declension.Extensions;
using GARTARO.NameDeclension.Core;

namespace Interop.Elrolor.Controller
{
    public class InclusionClaimMessageController
    {
        /// <summary>
        /// Shared logger. TryGetClaims logs here and then rethrows, while CheckDeniedClaims logs
        /// here and returns false.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(InclusionClaimMessageController));

        /// <summary>
        /// Eight-underscore blank put into the text where a value is missing, such as the manager's
        /// phone or an empty basis of occurrence, so the sentence still reads whole.
        /// </summary>
        public const string HRULE8 = "________";

        #region Специальные сообщения

        /// <summary>
        /// Parts of the warning that CheckAndShowAlert assembles. This heading is added once, then
        /// the missing-amount line, the denied-claims line or both; the two footnote lines follow
        /// only when an amount is missing.
        /// </summary>
        private const string ATTENTION_TEXT = "В сообщении на ЕФРСБ поле «Сумма заявленных требований» может быть заполнено некорректно:";
        private const string CLAIM_MISSING_TEXT = "- не у всех требований данного кредитора заполнена информация о размере заявленного требования*";
        private const string CLAIM_DENIED_TEXT = "- у кредитора имеются требования, по которым отказано во включении в реестр. Такие требования\nне будут учтены в сумме заявленных требований";
        private const string CLAIM_MISSING_ATENTION = "* Размер заявленного требования указывается в карточке требования в блоке Отзыв/Возражение.";
        private const string CLAIM_MISSING_CALCULATION = "Если поле не заполнено для расчета учитывается размер включенного требования.";

        #endregion Специальные сообщения

        /// <summary>
        /// Метод получения словаря требований кредитора
        /// </summary>
        /// <param name="creditorClaims"></param>
        /// <returns></returns>
        public static Dictionary<string, List<CreditorClaimInfo>> GetCreditorClaimModel(List<CreditorSelectForEfsrb.CreditorSelectForEfrsbInfo> creditorClaims)
        {
            // Rows with the same key share one list in input order; a list is created the first
            // time its key appears.
            Dictionary<string, List<CreditorClaimInfo>> creditorClaimModels = new Dictionary<string, List<CreditorClaimInfo>>();
            foreach (var row in creditorClaims)
            {
                // The key uses only the short name and the receipt date, so rows with different
                // ContactId but the same name and date land in one list. ClaimReceiptDate must
                // have a value, because .Value on an empty nullable throws. A null short name
                // concatenates as empty, so the key starts with the underscore.
                var key = GetKeyForClaimMap(row.Creditor.ShortName, row.Claim.ClaimReceiptDate.Value);
                if (!creditorClaimModels.ContainsKey(key))
                {
                    creditorClaimModels.Add(key, new List<CreditorClaimInfo>());
                }
                creditorClaimModels[key].Add(ConvertToCreditorClaimInfo(row));
            }
            return creditorClaimModels;
        }

        /// <summary>
        /// Создать производную модель для более удобного доступа к информации
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private static CreditorClaimInfo ConvertToCreditorClaimInfo(CreditorSelectForEfsrb.CreditorSelectForEfrsbInfo row)
        {
            // Only id, receipt date, sum, commitment, basis of occurrence and contact id are
            // copied here; queue, part, stated amount and contact row are not set by this
            // initializer.
            CreditorClaimInfo info = new CreditorClaimInfo
            {
                Id = row.Claim.ClaimId,
                ReceivingDate = row.Claim.ClaimReceiptDate,
                Sum = row.Claim.ClaimSum,
                ObligationType = row.Claim.ClaimCommitment,
                OccurrenceReason = row.Claim.ClaimBasisOfOccurrence,
                ContactId = row.Creditor.ContactId
            };
            return info;
        }

        /// <summary>
        /// Метод генерирует ключ кредитора. Кредитор с одинаковым ShortName и датой,с разными ContactId считаем одинаковым
        /// </summary>
        /// <param name="shortName"></param>
        /// <param name="date"></param>
        /// <returns></returns>
        private static string GetKeyForClaimMap(string shortName, DateTime date)
        {
            // ToShortDateString follows the current culture, so the same date gives the same key
            // only while the culture settings stay the same.
            return shortName + "_" + date.ToShortDateString();
        }

        /// <summary>
        /// Метод проверки возможности отправить пакет требований. В случае ошибки выдает описание в виде исключения
        /// </summary>
        /// <returns></returns>
        public static IEnumerable<CreditorClaimInfo> TryGetClaims(CreditorRegistryDS.CreditorClaimRow claimRow, 
            Guid manProcId, Guid contactId)
        {
            // Any failure while building, running or reading the query is logged and rethrown as
            // BOException that wraps the original, so callers catch one exception type.
            try
            {
                // Stays empty when no claim matches; an empty list is returned, not treated as an
                // error.
                var claims = new List<CreditorClaimInfo>();

                // Runs on the shared DB.g_Connection. The using blocks dispose the reader and the
                // command once reading ends.
                using (IDbCommand cmd = BaseDAO.CreateDbCommand(DB.g_Connection, GetTryGetClaimsCommandText()))
                {
                    // Date and reason come from the chosen claim row, so the result is this
                    // creditor's claims that arrived on that date with that reason. The values are
                    // bound as parameters, not pasted into the SQL.
                    cmd.AddParameterWithValue("@date_in", claimRow.date_in, DbType.DateTime);
                    cmd.AddParameterWithValue("@reason", claimRow.reason, DbType.String);
                    cmd.AddParameterWithValue("@contact_id", contactId, DbType.Guid);
                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // CreditorClaimInfo reads the current row by the column aliases set in
                            // GetTryGetClaimsCommandText, so renaming an alias there changes what
                            // is read here.
                            claims.Add(new CreditorClaimInfo(reader));
                        }
                    }
                    return claims;
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при получении требований кредитора", ex);
                throw new BOException("Произошла ошибка при получении требований кредитора", ex);
            }
        }

        /// <summary>
        /// Keeps only root versions (root_id equals claim_id) that are included, not excluded and
        /// have no status, and that match date, reason, contact and procedure. The queue filter
        /// allows 1, 2, 3, 10, 41–44 and 50, the same queues that GetQueueMessage and
        /// GetOrderOfExecutionType handle. Because WHERE tests cr columns, claims with no register
        /// row drop out despite the LEFT JOIN.
        /// </summary>
        private static string GetTryGetClaimsCommandText()
        {
            StringBuilder sql = new StringBuilder();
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
        /// Метод проверки наличия у кредитора требований, по которым отказано во включении в реестр
        /// </summary>
        /// <returns></returns>
        public static Boolean CheckDeniedClaims(CreditorRegistryDS.CreditorClaimRow claimRow, Guid manProcId, Guid contactId)
        {
            // One row is enough: the method returns true at the first row read. Errors are logged
            // and end in false, so a failed query shows no denied-claims warning instead of
            // stopping the caller.
            try
            {
                using (IDbCommand cmd = BaseDAO.CreateDbCommand(DB.g_Connection, GetCheckDeniedClaimsCommandText()))
                {
                    // Only contact and procedure are bound, so every denied claim of this creditor
                    // in the procedure counts, whatever its date or reason.
                    cmd.AddParameterWithValue("@contact_id", contactId, DbType.Guid);
                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        // The body returns on its first pass, so the loop runs at most once.
                        while (reader.Read())
                        {
                            return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при получении требований кредитора", ex);
            }
            return false;
        }

        /// <summary>
        /// Same columns, join and queue filter as the claims query, but the only claim condition is
        /// is_denied = true; root, exclusion, status and inclusion are not checked.
        /// </summary>
        private static string GetCheckDeniedClaimsCommandText()
        {
            StringBuilder sql = new StringBuilder();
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
        /// Builds the paragraph on how participants can view the claim. It joins optional reception
        /// hours, the manager's postal address, the phone or the HRULE8 blank, the name from
        /// GetTradeName and the case number from GetVerdictNumber.
        /// </summary>
        private static string GetRightOfAcquaintance(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow)
        {
            var sb = new StringBuilder();
            sb.Append("Ознакомиться с требованием и приложенными к нему документами лица, участвующие в деле о банкротстве, могут");
            // If either time is null, the whole hours clause is dropped rather than printed
            // half-filled.
            if (!managerRow.Isreception_time_beginNull() && !managerRow.Isreception_time_endNull())
            {
                sb.AppendFormat(" c {0} до {1}", managerRow.reception_time_begin.ToShortTimeString(), managerRow.reception_time_end.ToShortTimeString());
            }
            sb.Append(" в рабочие дни по адресу: ");
            sb.Append(GetManagerAddress(managerRow));
            sb.Append(", предварительно согласовав дату и время ознакомления по телефону: ");
            sb.Append(managerRow.IsphoneNull() ? HRULE8 : managerRow.phone);
            sb.Append(", а также в ");
            sb.Append(GetTradeName(manProcRow));
            sb.Append(" в рамках дела о банкротстве ");
            sb.Append(GetVerdictNumber(manProcRow));
            sb.Append(".");
            return sb.ToString();
        }

        /// <summary>
        /// default_post_address picks which stored address is printed: 0 formats the a_* fields, 1
        /// formats the h_* fields, and 2 returns c_address as it is. A null or any other value
        /// gives an empty string, which leaves nothing between "по адресу: " and the next comma.
        /// </summary>
        private static string GetManagerAddress(ManagerDS.ManagerRow managerRow)
        {
            if (managerRow.Isdefault_post_addressNull())
            {
                return string.Empty;
            }
            switch (managerRow.default_post_address)
            {
                case 0: return StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address, StringUtils.AddressForm.Full);
                case 1: return StringUtils.Address(managerRow.h_index, managerRow.h_region, managerRow.h_city, managerRow.h_address, StringUtils.AddressForm.Full);
                case 2: return managerRow.c_address;
                default: return string.Empty;
            }
        }

        /// <summary>
        /// Returns the procedure contact's last name in the accusative case. An unset or
        /// all-default contact id, a missing contact row or an empty last name each give an empty
        /// string.
        /// </summary>
        private static string GetTradeName(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            if (manProcRow.Iscontact_idNull() || manProcRow.contact_id == default(Guid))
            {
                return string.Empty;
            }
            // Each call reads the contact from the database through ContactBO.
            var ds = OBVEVO.Data.BO.ContactBO.GetById(manProcRow.contact_id);
            if (!ds.Contact.Any())
            {
                return string.Empty;
            }
            var contactRow = ds.Contact[0];
            if (contactRow.IslastnameNull() || string.IsNullOrEmpty(contactRow.lastname))
            {
                return string.Empty;
            }
            return DeclensionUtils.GetTextToPadezh(contactRow.lastname, Padezh.Accusative);
        }

        private static string GetVerdictNumber(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // verdict_id is preferred; verdict_def_id is used only when verdict_id is null or
            // empty.
            var verdict = manProcRow.Isverdict_idNull() ? string.Empty : manProcRow.verdict_id;
            if (string.IsNullOrEmpty(verdict))
            {
                verdict = manProcRow.Isverdict_def_idNull() ? string.Empty : manProcRow.verdict_def_id;
            }
            if (string.IsNullOrEmpty(verdict))
            {
                // With no number at all only the sign is printed, so the paragraph ends in
                // "банкротстве №.".
                return @"№";
            }
            // "№ " is prefixed only when the sign is absent: "А1-2/3" becomes "№ А1-2/3", while "№
            // А1-2/3" is kept as it is.
            return string.Format("{0}{1}", verdict.IndexOf("№") == -1 ? "№ " : string.Empty, verdict);
        }

        /// <summary>
        /// Получить текс о включении кредитора
        /// </summary>
        /// <param name="manProcRow"></param>
        /// <param name="claims"></param>
        /// <returns></returns>
        private static string GetDetermineOfContact(ManagerProcedureDS.ManagerProcedureRow manProcRow, IEnumerable<CreditorClaimInfo> claims)
        {
            // claims must not be empty: the first claim's InclusionReason opens the sentence after
            // the manager title, turned into the instrumental case by
            // SimplifyBasisOfClaimOccurrence.
            StringBuilder detetmineSb = new StringBuilder();
            var singleClaim = claims.FirstOrDefault();
            detetmineSb.AppendFormat("Настоящим {0} уведомляет, что {1}", GetManagerName(manProcRow), SimplifyBasisOfClaimOccurrence(singleClaim.InclusionReason));
            // Claims are grouped by Queue. With one group a single inline clause follows; with
            // several groups a colon follows and each queue gets its own dash line.
            var groupClaimByCommitment = claims.GroupBy(x => x.Queue);
            if (groupClaimByCommitment.Count() == 1)
            {
                var representFeatureOccurrenceInOneClaim = GetBasisOfClaimOccurrence(singleClaim, HRULE8);
                // This is true when any claim's basis, after the blank is substituted and a
                // trailing dot removed, differs from the first claim's basis. GetClaim then prints
                // the basis per claim instead of once at the end.
                var isCommitmentDifferent = !claims.All(x => GetBasisOfClaimOccurrence(x, HRULE8) == representFeatureOccurrenceInOneClaim);
                detetmineSb.AppendFormat(" {0}", GetClaim(claims, isCommitmentDifferent));
            }
            else
            {
                detetmineSb.Append(":");
                foreach (var claimCommitment in groupClaimByCommitment)
                {
                    var represntOfClaim = claimCommitment.FirstOrDefault();
                    var representFeatureOccurrence = GetBasisOfClaimOccurrence(represntOfClaim, HRULE8);
                    var isCommitmentDifferent = !claimCommitment.All(x => GetBasisOfClaimOccurrence(x, HRULE8) == representFeatureOccurrence);
                    // For example, claims in queues 1 and 3 give "...уведомляет, что X:" followed
                    // by a line "- в первую очередь..." and a line "- в третью очередь...".
                    detetmineSb.AppendFormat("\n- {0}.", GetClaim(claimCommitment, isCommitmentDifferent));
                }
            }
            return detetmineSb.ToString();
        }

        #region Методы получения текста решения об включении требований

        /// <summary>
        /// Получить имя конкурсного управляющего
        /// </summary>
        /// <param name="manProcRow">ManagerProcedureRow</param>
        /// <returns></returns>
        private static string GetManagerName(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Builds the manager's title from the procedure type. For an acting manager the
            // adjective and noun switch to the genitive after "исполняющий обязанности":
            // competitive proceedings give "исполняющий обязанности конкурсного управляющего"
            // instead of "конкурсный управляющий".
            var procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id, null);
            var sb = new StringBuilder();
            if (manProcRow.is_iomanager)
            {
                sb.Append("исполняющий обязанности ");
            }

            // A procedure type not listed adds no adjective, leaving only the noun.
            switch (procedureType)
            {
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                    sb.Append(manProcRow.is_iomanager ? "временного" : "временный");
                    break;

                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.AbsentDebtor:
                    sb.Append(manProcRow.is_iomanager ? "конкурсного" : "конкурсный");
                    break;

                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    sb.Append(manProcRow.is_iomanager ? "внешнего" : "внешний");
                    break;

                case ManagerProcedureType.DebtRestructuring:
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    sb.Append(manProcRow.is_iomanager ? "финансового" : "финансовый");
                    break;
            }
            sb.Append(manProcRow.is_iomanager ? " управляющего" : " управляющий");
            return sb.ToString();
        }

        /// <summary>
        /// Метод упрощает формулировку основания включения, чтобы не допустить грамматических ошибок в решении
        /// </summary>
        /// <param name="basisOfClaimOccurrence"></param>
        /// <returns></returns>
        private static string SimplifyBasisOfClaimOccurrence(string basisOfClaimOccurrence)
        {
            // A null or empty basis is returned unchanged.
            if (string.IsNullOrEmpty(basisOfClaimOccurrence))
            {
                return basisOfClaimOccurrence;
            }
            string basisOfClaimOccurrenceTrim = basisOfClaimOccurrence.Trim();

            // Only the first space-separated word of the trimmed text is checked; for "Решение
            // суда" that word is "Решение".
            var fistWord = basisOfClaimOccurrenceTrim.Split(' ').FirstOrDefault();

            if (string.IsNullOrEmpty(fistWord))
            {
                return basisOfClaimOccurrence;
            }

            // Maps nominative nouns to the instrumental so the basis fits after "что". The lookup
            // lowercases the word, so "Определение" and "определение" both match.
            var switchWords = new Dictionary<string, string>
            {
                { "определение", "определением" },
                { "решение", "решением" },
                { "представление", "представлением" }
            };

            if (switchWords.ContainsKey(fistWord.ToLower()))
            {
                // The trimmed text is used here, so a matched basis loses its outer spaces, while
                // an unmatched one is returned untrimmed. The replacement is lowercase: "Решение
                // суда" becomes "решением суда".
                return ReplaceByFormat(basisOfClaimOccurrenceTrim,
                                        fistWord,
                                        switchWords[fistWord.ToLower()]);
            }
            return basisOfClaimOccurrence;
        }

        private static string ReplaceByFormat(string basisOfClaimOccurrence, string format, string replacement)
        {
            // The word serves as a regex pattern and only its first match is replaced. It can only
            // be one of the three dictionary words in some letter case, so it holds no regex
            // special characters, and its first match is at the start of the text.
            Regex rgx = new Regex(format);
            return rgx.Replace(basisOfClaimOccurrence, replacement, 1);
        }

        /// <summary>
        /// Получить текст рекомендации в какую очередь определение
        /// </summary>
        /// <param name="queue"></param>
        /// <param name="isBuilderDebtor"></param>
        /// <param name="singleClaim"></param>
        /// <returns></returns>
        private static string GetQueueMessage(int queue, bool isBuilderDebtor, bool singleClaim)
        {
            // Returns the phrase that comes before the creditor's name. Queues 1, 2, 3 and 10 get
            // "into the Nth register queue ... included"; queues 41–44 and 50 get their
            // satisfaction wording. singleClaim picks singular or plural agreement.
            if (queue == 1
                || queue == 2
                || queue == 3
                || queue == 10)
            {
                var sb = new StringBuilder();
                switch(queue)
                {
                    case 1: sb.Append("в первую"); break;
                    case 2: sb.Append("во вторую"); break;
                    // Only queue 3 depends on the builder flag ("в четвёртую" for a builder
                    // debtor); queue 10 reads "в третью" in every case.
                    case 3: sb.Append(isBuilderDebtor ? "в четвёртую" : "в третью"); break;
                    case 10: sb.Append("в третью"); break;
                }
                sb.Append(" очередь реестра требований кредиторов ");
                sb.Append(singleClaim ? " включено требование" : " включены требования");
                return sb.ToString();
            }

            if (queue == 41
                || queue == 42
                || queue == 43
                || queue == 44)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append(singleClaim ? "признано подлежащим" : "признаны подлежащими");
                sb.Append(" удовлетворению  за счет имущества должника, оставшегося после удовлетворения требований кредиторов, включенных в реестр требований кредиторов, ");
                sb.Append(singleClaim ? "требование" : "требования");
                return sb.ToString();
            }

            if (queue == 50)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append(singleClaim ? "признано подлежащим" : "признаны подлежащими");
                sb.Append(" удовлетворению в очередности, предшествующей распределению ликвидационной квоты, ");
                sb.Append(singleClaim ? "требование" : "требования");
                return sb.ToString();
            }

            // Any other queue gives an empty phrase, and GetClaim then starts with a lone space.
            return string.Empty;
        }

        /// <summary>
        /// Получить текст кредитера
        /// </summary>
        /// <param name="claim"></param>
        /// <returns></returns>
        private static string GetCreditorMessage(CreditorClaimInfo claim)
        {
            // Produces "name (ИНН x, ОГРН y)". Claim.ContactRow must be set.
            StringBuilder builder = new StringBuilder();
            string fio;
            // Person contacts get a full name from first, middle and last name, declined to the
            // nominative using the negated sex column. Other contacts use shortname, with lastname
            // as the fallback when shortname is empty.
            if (claim.ContactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person))
            {
                fio = StringUtils.FullName(claim.ContactRow.IsfirstnameNull() ? string.Empty : claim.ContactRow.firstname,
                                                                          claim.ContactRow.IsmiddlenameNull() ? string.Empty : claim.ContactRow.middlename,
                                                                          claim.ContactRow.IslastnameNull() ? string.Empty : claim.ContactRow.lastname);
                fio = GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(fio, Padezh.Nominative, !claim.ContactRow.sex);
            }
            else
            {
                fio = claim.ContactRow.IsshortnameNull() ? string.Empty : claim.ContactRow.shortname;
                if (string.IsNullOrEmpty(fio))
                {
                    fio = claim.ContactRow.IslastnameNull() ? string.Empty : claim.ContactRow.lastname;
                }
            }
            
            builder.Append(fio);
            builder.Append(" (");
	        // A missing or empty ИНН prints a ten-underscore blank. ОГРН is added only when
	        // present and is never blanked.
	        builder.AppendFormat("ИНН {0}", claim.ContactRow.IsinnNull() || string.IsNullOrEmpty(claim.ContactRow.inn)
                                                                        ? "__________"
                                                                        : claim.ContactRow.inn);

            if (!claim.ContactRow.IsogrnNull() && !string.IsNullOrEmpty(claim.ContactRow.ogrn))
            {
                builder.AppendFormat(", ОГРН {0}", claim.ContactRow.ogrn);
            }
            builder.Append(")");
            return builder.ToString();
        }

        /// <summary>
        /// Получить сумму требований кредитора
        /// </summary>
        /// <param name="claims"></param>
        /// <param name="isCommitmentDifferent"></param>
        /// <returns></returns>
        private static string GetClaim(IEnumerable<CreditorClaimInfo> claims, bool isCommitmentDifferent)
        {
            // claims must not be empty. The first claim supplies the queue, builder flag, creditor
            // and basis. A single claim prints its own sum and basis. Several claims print a total
            // and a per-claim breakdown, plus the basis once only when all bases match.
            StringBuilder builder = new StringBuilder();
            bool singleClaim = claims.Count() == 1;
            CreditorClaimInfo representative = claims.FirstOrDefault();
            var representFeatureOccurrence = GetBasisOfClaimOccurrence(representative, HRULE8);
            builder.AppendFormat("{0} ", GetQueueMessage(representative.Queue, representative.IsBuilderDebtor, singleClaim));
            builder.Append(GetCreditorMessage(representative));

            if (singleClaim)
            {
                // "#,#.00" groups thousands with the culture's separator and keeps two decimals:
                // 1234567.5 prints as 1,234,567.50 under an invariant culture. Below 1 the integer
                // part is empty, so 0.5 prints as ".50".
                builder.AppendFormat(" в размере {0:#,#.00} руб. ", representative.Sum);
                builder.AppendFormat("Основание возникновения требования: {0}.", representFeatureOccurrence);
            }
            else
            {
                builder.AppendFormat(" на общую сумму {0:#,#.00} руб. ", claims.Sum(t => t.Sum));
                builder.AppendFormat(", из которых: {0}.", GetCommitmentMessage(claims, isCommitmentDifferent));
                if (!isCommitmentDifferent)
                {
                    builder.AppendFormat(" Основанием возникновения требований является {0}.", representFeatureOccurrence);
                }
            }
            return builder.ToString();
        }

        /// <summary>
        /// Получить текст обязательств
        /// </summary>
        /// <param name="claims"></param>
        /// <param name="isCommitmentDifferent"></param>
        /// <returns></returns>
        private static string GetCommitmentMessage(IEnumerable<CreditorClaimInfo> claims, bool isCommitmentDifferent = false)
        {
            // Joins the per-claim parts with ", ", for example "100.00 руб. - A, 50.00 руб. - B"
            // under an invariant culture.
            StringBuilder builder = new StringBuilder();
            foreach (var claim in claims)
            {
                if(builder.Length > 0)
                {
                    builder.Append(", ");
                }
                builder.Append(GetCommitmentMessage(claim, isCommitmentDifferent));
            }
            return builder.ToString();
        }

        /// <summary>
        /// Метод получения строки в формате "5.00 руб. - Денежное обязательство,неустойка, основание возникновения: @"
        /// </summary>
        /// <param name="claim"></param>
        /// <returns></returns>
        private static string GetCommitmentMessage(CreditorClaimInfo claim, bool isCommitmentDifferent = false)
        {
            // When the bases differ, each part also carries its own basis, with HRULE8 when that
            // basis is empty.
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat("{0:#,#.00} руб. - {1}", claim.Sum, claim.ObligationType);
            if (isCommitmentDifferent)
            {
                builder.AppendFormat(", основание возникновения: {0}", GetBasisOfClaimOccurrence(claim, HRULE8));
            }
            return builder.ToString();
        }

        /// <summary>
        /// Метод возвращает основание возникновения если не пустое или нужный символ с точкой
        /// </summary>
        /// <param name="claim"></param>
        /// <returns></returns>
        private static string GetBasisOfClaimOccurrence(CreditorClaimInfo claim, string replacment = "")
        {
            // Falls back to replacment when the claim has no basis. One trailing dot is removed so
            // callers can add their own: "договор." becomes "договор", and an empty basis with
            // HRULE8 becomes the underscores.
            string basisOfClaimOccurrence = replacment;
            if (!string.IsNullOrEmpty(claim.OccurrenceReason))
            {
                basisOfClaimOccurrence = claim.OccurrenceReason;
            }
            if(!string.IsNullOrEmpty(basisOfClaimOccurrence) && basisOfClaimOccurrence.Substring(basisOfClaimOccurrence.Length - 1, 1) == ".")
            {
                basisOfClaimOccurrence = basisOfClaimOccurrence.Substring(0, basisOfClaimOccurrence.Length - 1);
            }

            return basisOfClaimOccurrence;
        }

        /// <summary>
        /// Looks up the commitment by exact name. An empty or unknown name counts as voting
        /// (false); with duplicate names the first row decides.
        /// </summary>
        private static bool IsCommitmentNonVoting(CommitmentDS.CommitmentDataTable commitments, string commitmentName)
        {
            if (string.IsNullOrEmpty(commitmentName))
            {
                return false;
            }
            var commitment = commitments.FirstOrDefault(x => x.commitment_name == commitmentName);
            if (commitment == null)
            {
                return false;
            }
            return commitment.non_voting;
        }

        #endregion Методы получения текста решения об включении требований

        /// <summary>
        /// Создать модели для отправки xml (по сгруппированным требованиям)
        /// </summary>
        /// <param name="claims"></param>
        /// <returns></returns>
        internal static IEnumerable<Declension.Helpers.DebtRecord> BuildCreditorRegistryItems(IEnumerable<CreditorClaimInfo> claims)
        {
            // The creditor party is built once from the first claim's contact and shared by every
            // record, so claims must not be empty and are treated as one creditor's claims.
            var creditorModel = new Hashing.CreditorParty(claims.FirstOrDefault().ContactRow);
            // One DebtRecord per queue: a creditor with queue 3 and queue 50 claims gets two
            // records.
            var groupedClaims = claims.GroupBy(x => x.Queue);
            List<Declension.Helpers.DebtRecord> checkedCreditors = new List<Declension.Helpers.DebtRecord>();
            // The commitment table is loaded once and reused for both sum calculations of every
            // group.
            var commitments = CommitmentBO.GetAll().Commitment;
            foreach (var cg in groupedClaims)
            {
                Declension.Helpers.DebtRecord checkedCreditor = new Declension.Helpers.DebtRecord();
                var claim = cg.FirstOrDefault();
                // DateIn, queue and builder flag are taken from the group's first claim only.
                checkedCreditor.DateIn = claim.DateIn;
                checkedCreditor.Creditor = creditorModel;
                // The debt sum and the sanction sum are computed on their own. A part-1 claim with
                // a non-voting commitment in queue 3, 10, 41, 42, 43, 44 or 50 is dropped from the
                // debt sum and added to the sanction sum.
                checkedCreditor.PrincipalDebtSum = GetPrincipalDebtSum(cg, commitments);
                checkedCreditor.FinancialSanctionsSum = GetFinancialSanctionsSum(cg, commitments);
                checkedCreditor.OccurrenceReason = GetOccurrenceReason(cg);
                // Set only for a queue 2 group whose creditor party is physical.
                checkedCreditor.IsArrearsWagesSeverancePay = claim.Queue == 2 && checkedCreditor.Creditor.IsPhysical;
                checkedCreditor.OrderOfExecutionType = GetOrderOfExecutionType(claim.Queue, claim.IsBuilderDebtor);
                checkedCreditor.SecurityCollateralType = GetSecurityCollateralType(cg, claim.Queue);
                // The secured sum is filled only for mixed groups; Yes and No groups leave it at
                // its default.
                if(checkedCreditor.SecurityCollateralType == AnswerOption.Partially)
                {
                    checkedCreditor.ClaimsSecuredCollateralSum = GetClaimsSecuredCollateralSum(cg);
                }
                // Summed per group with stated amounts where present, see GetStatedClaimAmountSum.
                checkedCreditor.StatedClaimAmountSum = GetStatedClaimAmountSum(cg);
                checkedCreditors.Add(checkedCreditor);
            }

            return checkedCreditors;
        }

        #region GetCheckedCreditorModel methods

        /// <summary>
        /// Получить сумму основного долга
        /// </summary>
        /// <param name="claims"></param>
        /// <param name="commitments"></param>
        /// <returns></returns>
        private static Decimal GetPrincipalDebtSum(IEnumerable<CreditorClaimInfo> claims, CommitmentDS.CommitmentDataTable commitments)
        {
            // Example for queue 3: part 0 sum 100, part 1 voting 200, part 1 non-voting 30 and
            // part 3 sum 40 give a principal of 300. The same group gives 70 in
            // GetFinancialSanctionsSum.
            var result = 0M;
            foreach (var claim in claims)
            {
                // Parts 3 and 4 are never principal, whatever the queue.
                if (claim.Part == 3 || claim.Part == 4)
                {
                    continue;
                }
                if ((claim.Queue == 3 || claim.Queue == 10 || claim.Queue == 41 || claim.Queue == 42 || claim.Queue == 43 || claim.Queue == 44 || claim.Queue == 50)
                    && claim.Part == 1 && IsCommitmentNonVoting(commitments, claim.ObligationType))
                {
                    continue;
                }
                result += claim.Sum;
            }
            return result;
        }

        /// <summary>
        /// Получить сумму финсанкций
        /// </summary>
        /// <param name="claims"></param>
        /// <param name="commitments"></param>
        /// <returns></returns>
        private static Decimal GetFinancialSanctionsSum(IEnumerable<CreditorClaimInfo> claims, CommitmentDS.CommitmentDataTable commitments)
        {
            var result = 0M;
            foreach (var claim in claims)
            {
                // Queues 1 and 2 add nothing here, so a part 3 or 4 claim in those queues appears
                // in neither sum. In other queues parts 0 and 2 are skipped, part 1 counts only
                // when its commitment is non-voting, and every other part counts.
                if (!(claim.Queue == 1 || claim.Queue == 2 || claim.Part == 2 || claim.Part == 0))
                {
                    if (!(claim.Part == 1) || IsCommitmentNonVoting(commitments, claim.ObligationType))
                    {
                        result += claim.Sum;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Получить перечень суммы основания
        /// </summary>
        /// <param name="claims"></param>
        /// <returns></returns>
        private static string GetOccurrenceReason(IEnumerable<CreditorClaimInfo> claims)
        {
            // Collects distinct non-empty reasons in first-seen order, joined with ", ". The
            // comparison is exact, so reasons that differ only in case or a trailing dot are both
            // listed.
            List<string> reasons = new List<string>();
            StringBuilder builder = new StringBuilder();
            foreach (var claim in claims)
            {
                if(!reasons.Contains(claim.OccurrenceReason) && !string.IsNullOrEmpty(claim.OccurrenceReason))
                {
                    if (builder.Length > 0)
                    {
                        builder.Append(", ");
                    }
                    builder.Append(claim.OccurrenceReason);
                    reasons.Add(claim.OccurrenceReason);
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// Очередь требования
        /// </summary>
        /// <param name="queue"></param>
        /// <param name="isBuilderDebtor"></param>
        /// <returns></returns>
        private static CreditorQueue GetOrderOfExecutionType(int queue, bool isBuilderDebtor)
        {
            // Follows the same queue rule as GetQueueMessage: 3 becomes FourthQueue only for a
            // builder debtor, 10 is ThirdQueue, 41–44 are out of registry, 50 is Other, and any
            // other queue is None.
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
                default:
                    return CreditorQueue.None;
            }
        }

        /// <summary>
        /// Part 1 claims count as secured here, the same rule GetClaimsSecuredCollateralSum uses.
        /// Queues 1 and 2 are No whatever their parts, and an unknown queue is None.
        /// </summary>
        private static AnswerOption GetSecurityCollateralType(IEnumerable<CreditorClaimInfo> claims, int queue)
        {
            switch (queue)
            {
                case 1:
                case 2:
                    return AnswerOption.No;
                case 3:
                case 10:
                case 41:
                case 42:
                case 43:
                case 44:
                case 50:
                    // All part 1 gives Yes, no part 1 gives No, a mix gives Partially, and an
                    // empty group gives None.
                    bool hasPartOne = claims.Any(x => x.Part == 1);
                    bool hasNotPartOne = claims.Any(x => x.Part != 1);
                    if (hasPartOne & hasNotPartOne)
                    {
                        return AnswerOption.Partially;
                    }
                    else if (hasPartOne & !hasNotPartOne)
                    {
                        return AnswerOption.Yes;
                    }
                    else if (!hasPartOne & hasNotPartOne)
                    {
                        return AnswerOption.No;
                    }
                    else
                    {
                        return AnswerOption.None;
                    }
                default:
                    return AnswerOption.None;
            }
        }

        private static Decimal GetClaimsSecuredCollateralSum(IEnumerable<CreditorClaimInfo> claims)
        {
            var result = 0M;
            // Sums only part 1 claims; with parts 1 (200) and 0 (100) the secured sum is 200.
            foreach (var current in claims.Where(x => x.Part == 1))
            {
                result +=  current.Sum;
            }
            return result;
        }

        private static Decimal GetStatedClaimAmountSum(IEnumerable<CreditorClaimInfo> claims)
        {
            // Uses the stated amount where set and the claim sum otherwise: stated amounts 150 and
            // 80 plus a claim with no stated amount and a sum of 100 give 330.
            var result = 0M;
            foreach (var current in claims)
            {
                if (current.StatedClaimAmount.HasValue)
                {
                    result += current.StatedClaimAmount.Value;
                }
                else
                {
                    result += current.Sum;
                }
            }
            return result;
        }

        #endregion GetCheckedCreditorModel methods

        /// <summary>
        /// Метод получения текста сообщения включения требований в реестр кредиторов
        /// </summary>
        /// <param name="efrsbMessageSettingsInfo">EfrsbMessageSettingsInfo</param>
        /// <param name="manProcRow">ManagerProcedureRow</param>
        /// <param name="managerRow">ManagerRow</param>
        /// <returns></returns>
        public static String GetInclusionClaimMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo
                                                        , ManagerProcedureDS.ManagerProcedureRow manProcRow
                                                        , ManagerDS.ManagerRow managerRow
                                                        , IEnumerable<CreditorClaimInfo> claims)
        {
            // A blank line separates the paragraphs: foundation, inclusion notice, right of
            // acquaintance, then the next hearing text when the settings enable it.
            StringBuilder sb = new StringBuilder();

            sb.Append(MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));
            sb.AppendLine().AppendLine();
            // claims must not be empty; GetDetermineOfContact reads the first one.
            sb.Append(GetDetermineOfContact(manProcRow, claims));
            sb.AppendLine().AppendLine();
            sb.Append(GetRightOfAcquaintance(manProcRow, managerRow));
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow));
            }
            return sb.ToString();
        }
        
        /// <summary>
        /// Метод проверяет и выводит пользователю предупреждение об отсутствующей сумме у требований
        /// </summary>
        /// <param name="claims">IEnumerable\<CreditorClaimInfo\></param>
        /// <returns></returns>
        public static Boolean CheckAndShowAlert(IEnumerable<CreditorClaimInfo> claims, CreditorRegistryDS.CreditorClaimRow claimRow, Guid manProcId, Guid contactId, IWin32Window owner = null)
        {
            StringBuilder builder = new StringBuilder();

            // A null StatedClaimAmount on any claim triggers the missing-amount lines and, later,
            // the footnote.
            bool hasClaimsWithoutClaimSum = claims.Any(x => x.StatedClaimAmount == null);
            if (hasClaimsWithoutClaimSum)
            {
                builder.AppendLine(ATTENTION_TEXT);
                builder.AppendLine(CLAIM_MISSING_TEXT);
            }

            // The denied-claims query runs on every call, even when the missing-amount warning
            // already applies. A query error counts as no denied claims.
            if (CheckDeniedClaims(claimRow, manProcId, contactId) == true)
            {
                // The heading is added here only when the missing-amount branch has not added it,
                // so it appears once.
                if (builder.Length == 0)
                {
                    builder.AppendLine(ATTENTION_TEXT);
                }
                builder.AppendLine(CLAIM_DENIED_TEXT);
            }

            if (builder.Length > 0)
            {
                if (hasClaimsWithoutClaimSum == true)
                {
                    builder.AppendLine();
                    builder.AppendLine(CLAIM_MISSING_ATENTION);
                    builder.AppendLine(CLAIM_MISSING_CALCULATION);
                }
                // With any warning the user's choice decides the result; with none the method
                // returns true without showing a dialog.
                return ShowAlert(builder.ToString(), owner);
            }
            return true;
        }

        /// <summary>
        /// Метод отображения предупреждения
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        private static Boolean ShowAlert(String message, IWin32Window owner = null)
        {
            // The dialog is shown modally and disposed when the using block ends, so its result is
            // read inside the block.
            using (FormCustomDialog dlg = new FormCustomDialog(Application.ProductName, message, "Продолжить", "Отмена", SystemIcons.Question, 760))
            {
                dlg.ShowDialog(owner);
                // Only the first button ("Продолжить") continues. "Отмена" or closing the dialog
                // in any other way cancels.
                return dlg.CustomDialogResult == FormCustomDialog.CustomDialogResults.Result1;
            }
        }
    }
}
