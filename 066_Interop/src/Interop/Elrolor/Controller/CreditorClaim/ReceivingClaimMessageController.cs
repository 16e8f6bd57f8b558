/*
 * Collects a creditor's received claims for a managed procedure and turns them into the text of a
 * claim-receipt notice, plus a one-row debt summary. TryGetClaims reads claims from the data
 * layer, and TryGetBuildingClaims wraps a single row's building fields. Both return
 * CreditorClaimInfo lists, and on any exception they log it and rethrow it wrapped in BOException.
 * The public GetReceivingClaimMessageText joins the procedure foundation text, the claim sentence
 * built from those claims, the manager contact sentence and, when requested, the next court
 * hearing. The helpers only format strings and put underscore placeholders where values are
 * missing; the class keeps no state besides its static logger.
 */
using System;
using System.Text;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.Efrsb;
using Interop.Elrolor.Model.CreditorClaim;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.CreditorRegistryDS;
using static OBVEVO.Data.ManagerDS;
using static OBVEVO.Data.ManagerProcedureDS;
using OBVEVO.Domain.Declension;
using OBVEVO.Resources.Domain.Efrsb;
using Declension.Helpers;
using Hashing;

namespace Interop.Elrolor.Controller.CreditorClaim
{
    public class ReceivingClaimMessageController
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(ReceivingClaimMessageController));

        /// <summary>
        /// Returns the received claims of claimRow's contact in the procedure that share claimRow's
        /// receipt date. When claimRow.include is false, claims already marked include are dropped.
        /// </summary>
        public static IEnumerable<CreditorClaimInfo> TryGetClaims(Guid manProcId, CreditorClaimRow claimRow)
        {
            try
            {
                var claimDS = CreditorClaimBO.GetAllClaimsByCreditorID(manProcId, claimRow._contact_id);

                var claims = new List<CreditorClaimRow>();
                // allClaims is a deferred LINQ query, so each of the two AddRange calls below
                // evaluates it again.
                var allClaims = claimRow.include
                    ? claimDS.CreditorClaim.Where(c => c.status == (int)DBCommon.CreditorClaimStatus.Received)
                    : claimDS.CreditorClaim.Where(c => c.status == (int)DBCommon.CreditorClaimStatus.Received && !c.include);

                // Non-building claims are added first and building claims after them, so callers
                // that take the first element get a non-building claim whenever one exists.
                claims.AddRange(allClaims.Where(c => c._part != (int)DBCommon.CreditorClaimPart.Building));
                claims.AddRange(allClaims.Where(
                    c => c._part == (int)DBCommon.CreditorClaimPart.Building
                    ));

                var result = new List<CreditorClaimInfo>();
                foreach (var cl in claims)
                {
                    // Null counts as its own value here. If claimRow has no receipt date, only
                    // claims without a date pass; if it has one, only claims with exactly the same
                    // DateTime pass, and a dateless claim never matches a dated row.
                    if (claimRow.Isreceipt_dateNull() ? cl.Isreceipt_dateNull() : !cl.Isreceipt_dateNull() && cl.receipt_date == claimRow.receipt_date)
                    {
                        result.Add(new CreditorClaimInfo(cl));
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                Logger.Error("Произошла ошибка при получении требований кредитора", ex);
                throw new BOException("Произошла ошибка при получении требований кредитора", ex);
            }
        }

        /// <summary>
        /// Does not query storage. It copies building_sum, receipt_date, claim and commitment from
        /// claimRow into a single CreditorClaimInfo and leaves a property as the parameterless
        /// constructor set it when its column is null. A zero Sum is later printed as "____".
        /// </summary>
        public static IEnumerable<CreditorClaimInfo> TryGetBuildingClaims(Guid manProcId, CreditorClaimRow claimRow)
        {
            try
            {
                var creditorClaimInfo = new CreditorClaimInfo();

                if (!claimRow.Isbuilding_sumNull())
                    creditorClaimInfo.Sum = claimRow.building_sum;
                if (!claimRow.Isreceipt_dateNull())
                    creditorClaimInfo.ReceivingDate = claimRow.receipt_date;
                if (!claimRow.IsclaimNull())
                    creditorClaimInfo.OccurrenceReason = claimRow.claim;
                if (!claimRow.IscommitmentNull())
                    creditorClaimInfo.ObligationType = claimRow.commitment;

                var result = new List<CreditorClaimInfo>() { creditorClaimInfo };

                return result;
            }
            catch (Exception ex)
            {
                Logger.Error("Произошла ошибка при получении требований РЖП", ex);
                throw new BOException("Произошла ошибка при получении требований РЖП", ex);
            }
        }

        /// <summary>
        /// The phone falls back to an underscore placeholder when phone is null; celphone is not
        /// consulted here. Work time and address come from ControllerEFRSB.
        /// </summary>
        private static string GetIntroduceThemselvesText(ManagerProcedureRow manProcRow, ManagerRow managerRow)
        {
            var sb = new StringBuilder();

            sb.Append("Ознакомиться с поступившим требованием и приложенными к нему документами лица, участвующие в деле о несостоятельности (банкротстве), могут");
            sb.Append(ControllerEFRSB.GetManagerWorkTime(managerRow));
            sb.Append(" в рабочие дни по адресу ");
            sb.Append(ControllerEFRSB.GetManagerAddress(managerRow));
            sb.Append(", предварительно согласовав дату и время ознакомления по телефону: ");
            sb.Append(managerRow.IsphoneNull() ? "________" : managerRow.phone);
            sb.Append(".");
            return sb.ToString();
        }

        /// <summary>
        /// Возвращает основание возникновения задолженности без точки в конце
        /// </summary>
        private static string GetOccurrenceReason(CreditorClaimInfo claimInfo, string messageForEmtyReason = "")
        {
            //Полное наименование основания, удаляем точку в конце при наличии
            string reason = messageForEmtyReason;
            if (!string.IsNullOrEmpty(claimInfo.OccurrenceReason)) reason = claimInfo.OccurrenceReason;
            // The empty check guards Substring, which would throw at index Length - 1 = -1. Only
            // one trailing dot is removed: "Договор." becomes "Договор" and ".." becomes ".". An
            // empty OccurrenceReason falls back to messageForEmtyReason.
            if (!string.IsNullOrEmpty(reason) && reason.Substring(reason.Length - 1, 1) == ".")
                reason = reason.Substring(0, reason.Length - 1);

            return reason;
        }

        /// <summary>
        /// ОГРН (кроме физических лиц) и ИНН
        /// </summary>
        private static string GetEGRULPhysicsInfoText(ContactRow contactRow)
        {
            var result = new StringBuilder();

            //ОГРН(кроме физлиц)
            if (
                contactRow.type_id
                !=
                DBCommon.GetGuid(DBCommon.ContactType.Person))

            {
                string ogrnText = "________";
                if (!contactRow.IsogrnNull() && !string.IsNullOrEmpty(contactRow.ogrn)) ogrnText = contactRow.ogrn;

                result.AppendFormat("ОГРН {0}", ogrnText);
            }

            //ИНН
            string innText = "________";
            // The separator is written only when the ОГРН part was appended. A Person yields "ИНН
            // x" and any other contact type "ОГРН y, ИНН x"; null or empty values become
            // "________".
            if (result.Length > 0) result.Append(", ");
            if (!contactRow.IsinnNull() && !string.IsNullOrEmpty(contactRow.inn)) innText = contactRow.inn;
            result.AppendFormat("ИНН {0}", innText);

            return result.ToString();
        }

        /// <summary>
        /// Список оснований возникнования задолженности, для каждого основания указваются суммы
        /// и вид обязательств по ней 
        /// </summary>
        private static string GetCreditorClaimsListText(IEnumerable<CreditorClaimInfo> claimInfos, bool showReason = false)
        {
            // Descriptions are joined with ", "; an empty sequence gives an empty string.
            var clText = new StringBuilder();
            foreach (var claimInfo in claimInfos)
            {
                if (clText.Length > 0) clText.Append(", ");
                clText.Append(GetClaimDescriptionText(claimInfo, showReason));
            }

            return clText.ToString();
        }

        /// <summary>
        /// Сумма задолженности кредитора, вид обязательства и, при необходимости, основание возникновения требования
        /// </summary>
        private static string GetClaimDescriptionText(CreditorClaimInfo claimInfo, bool showReason = false)
        {
            var sb = new StringBuilder();

            //сумма
            string csklText = claimInfo.Sum == decimal.Zero ? "____" : claimInfo.Sum.ToString("n");
            sb.AppendFormat("{0} руб.", csklText);
            sb.AppendFormat(" - ", csklText);

            //вид обязательства
            string commText = string.IsNullOrEmpty(claimInfo.ObligationType) ? "____" : claimInfo.ObligationType;
            sb.Append(commText);

            if (showReason)
            {
                //основание возникновения требования
                sb.AppendFormat(", основание возникновения: {0}", GetOccurrenceReason(claimInfo, "________"));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Requires a non-empty claims sequence. The first claim supplies the creditor contact and
        /// the reason used in the sentence, and an empty sequence leaves claimInfo null.
        /// </summary>
        private static string GetReceivingClaimMessageText(
            ManagerProcedureRow manProcRow,
            IEnumerable<CreditorClaimInfo> claims)
        {
            var managerRow = ManagerBO.GetById(manProcRow.manager_id).Manager[0];

            var claimInfo = claims.FirstOrDefault();
            var managerAddresFull = ManagerBO.GetManagerAddress(manProcRow.manager_id);
            //убираем индекс из адреса
            managerAddresFull = Regex.Replace(managerAddresFull, @"\d{6}\,\s", string.Empty);
            if (managerAddresFull == string.Empty) managerAddresFull = "________";

            // Person names are declined to the genitive case to fit the sentence; other contacts use
            // the lastname field as their name.
            var memberName = claimInfo.ContactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person)
                ? StringUtils.GetTextToPadezh(claimInfo.ContactRow.ContactFullName, Padezh.Genitive)
                : claimInfo.ContactRow.lastname;

            var occurrenceReasonText = GetOccurrenceReason(claimInfo, "________");

            decimal debtSum = default(decimal);
            var sumText = "____";
            var sumIsDetail = false;
            // When the first claim's Queue is 100, the stated total is that claim's sum alone and
            // sumIsDetail stays false. Otherwise the total adds every claim's sum, and sumIsDetail
            // becomes true if any claim's normalized reason differs from the first one's. For
            // example, "Заем." and "Заем" compare equal, while "Заем" and "Поставка" do not.
            if (claimInfo.Queue == 100)
            {
                debtSum = claimInfo.Sum;
                sumText = debtSum.ToString("n");
            }
            else
            {
                sumIsDetail = !claims.All(x => GetOccurrenceReason(x, "________") == occurrenceReasonText);
                debtSum = claims.Sum(a => a.Sum);
                sumText = debtSum.ToString("n");
            }

            //Получаем телефон для связи АУ
            var managerPhoneNumberText = "________";
            // celphone takes precedence; phone is used only when celphone is null, and if both are
            // null the placeholder stays.
            if (!managerRow.IscelphoneNull()) managerPhoneNumberText = managerRow.celphone;
            if (managerRow.IscelphoneNull() && !managerRow.IsphoneNull()) managerPhoneNumberText = managerRow.phone;

            //время начала
            var beginTime = "____";
            if (!managerRow.Isreception_time_beginNull()) beginTime = managerRow.reception_time_begin.ToShortTimeString();
            //время окончания
            var endTime = "____";
            if (!managerRow.Isreception_time_endNull()) endTime = managerRow.reception_time_end.ToShortTimeString();

            //Должность АУ
            var positionOfManager = ManagerTitleController.GetTitle(manProcRow);
            var egrulPhysicsInfo = GetEGRULPhysicsInfoText(claimInfo.ContactRow);

            var sb = new StringBuilder();
            sb.AppendFormat("Настоящим {0} уведомляет о получении требования", positionOfManager);
            sb.AppendFormat(" {0} ({1}) на общую сумму {2} руб.", memberName, egrulPhysicsInfo, sumText);
            // Several claims get a breakdown list. If their reasons differ, each item carries its
            // own reason; otherwise one shared-reason sentence follows. A single claim gets only
            // the reason sentence, worded with "задолженности" instead of "требований".
            if (claims.Count() > 1)
            {
                sb.AppendFormat(
                    ", из которых: {0}.",
                    GetCreditorClaimsListText(claims, sumIsDetail));
                if (!sumIsDetail)
                {
                    sb.AppendFormat(" Основанием возникновения требований является {0}.", occurrenceReasonText);
                }
            }
            else
            {
                sb.AppendFormat(" Основанием возникновения задолженности является {0}.", occurrenceReasonText);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Requires non-empty input and collapses all claims into one DebtInfo row. The receipt
        /// date and creditor come from the first claim, and DebtSum adds every sum.
        /// OccurrenceReason lists the distinct non-empty normalized reasons in first-seen order, so
        /// "A.", "A", "B" give "A, B". The returned list always holds exactly one row.
        /// </summary>
        internal static IEnumerable<DebtInfo> BuildCreditorRecords(
            IEnumerable<CreditorClaimInfo> claimInfos)
        {
            var result = new List<DebtInfo>();
            var claimInfo = claimInfos.FirstOrDefault();

            var reasons = new List<string>();

            var tableRow = new DebtInfo
            {
                ReceivingDate = claimInfo.ReceivingDate,
                Creditor = new CreditorParty(claimInfo.ContactRow),
            };

            foreach (var creditor in claimInfos)
            {
                tableRow.DebtSum += creditor.Sum;
                var occurrenceReason = GetOccurrenceReason(creditor, "");


                // Empty reasons are skipped because GetOccurrenceReason gets an empty fallback
                // here, unlike the underscore placeholder used in the notice text.
                if (!string.IsNullOrEmpty(occurrenceReason) && !reasons.Contains(occurrenceReason))
                {
                    if (tableRow.OccurrenceReason.Length > 0) tableRow.OccurrenceReason += ", ";
                    tableRow.OccurrenceReason += occurrenceReason;
                    reasons.Add(occurrenceReason);
                }
            }

            result.Add(tableRow);

            return result;
        }

        /// <summary>
        /// Builds the full notice in a fixed order: the foundation text from
        /// MessageTextGenerationController, the claim sentence and the manager contact sentence,
        /// separated by single spaces. The next court hearing text is added after a blank line only
        /// when the settings ask for it.
        /// </summary>
        public static string GetReceivingClaimMessageText(
            EfrsbMessageSettingsInfo efrsbMessageSettingsInfo,
            ManagerProcedureRow manProcRow,
            ManagerRow managerRow,
            IEnumerable<CreditorClaimInfo> claims)
        {
            var sb = new StringBuilder();
            sb.Append(
                MessageTextGenerationController.GetLongFoundation(
                    efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));
            sb.Append(" ");
            sb.Append(GetReceivingClaimMessageText(manProcRow, claims));
            sb.Append(" ");
            sb.Append(GetIntroduceThemselvesText(manProcRow, managerRow));

            //при необходимости указываем дату следующего судебного заседания
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow));
            }

            return sb.ToString();
        }
    }
}
