/*
 * Selects a creditor's claims and turns them into the text of a notice that the manager has
 * received a claim, plus per-creditor debt summaries. TryGetClaims loads matching claims from
 * storage and TryGetBuildingClaims wraps a single row. The claims then go to either
 * GetReceivingClaimMessageText overload: one creditor's list, or a dictionary with one list per
 * creditor. Each overload joins the foundation text, the claim paragraph, the manager's contact
 * paragraph and, if enabled, the next court hearing. Missing sums, numbers and reasons print as
 * runs of underscores.
 */
using GARTARO.NameDeclension.Core;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using System.Data;
using System.Text;
using log4net;

namespace Interop.Elrolor.Controller.CreditorClaim
{
    public class ReceivingClaimMessageController
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(ReceivingClaimMessageController));

        /// <summary>
        /// Loads every claim of claimRow's contact in the procedure and keeps those with status 0.
        /// Only claims whose receipt date matches claimRow's are returned; when claimRow has no
        /// date, only undated claims are returned. Any failure is logged and rethrown as
        /// BOException.
        /// </summary>
        public static IEnumerable<CreditorClaimInfo> TryGetClaims(Guid manProcId,
            CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            try
            {

                var claimsDS = OBVEVO.Data.BO.CreditorClaimBO.GetAllClaimsByCreditorID(manProcId, claimRow._contact_id, null);
                var notMakerCreditors = new List<CreditorRegistryDS.CreditorClaimRow>();
                IEnumerable<CreditorRegistryDS.CreditorClaimRow> allList;

                // If claimRow itself is included, included claims are kept as well; otherwise
                // included claims are filtered out.
                if (claimRow.include)
                    allList = claimsDS.CreditorClaim.Where(c => c.status == 0);
                else
                    allList = claimsDS.CreditorClaim.Where(c => c.status == 0 && !c.include);

                // Two passes put every claim whose _part is not 4 ahead of the _part 4 claims, and
                // each pass keeps its source order; the first element is what the text builders
                // later read the creditor and queue from.
                notMakerCreditors.AddRange(
                    allList.Where(c => c._part != 4)
                );
                notMakerCreditors.AddRange(
                    allList.Where(c => c._part == 4)
                );

                var claims = new List<CreditorClaimInfo>();
                foreach (var row in notMakerCreditors)
                {
                    // Read from claimRow, so the value is the same on every iteration; a row with
                    // a date never matches a null claimRow date, and the reverse holds too.
                    DateTime? claimReceiptDate = claimRow.Isreceipt_dateNull() ? (DateTime?)null : claimRow.receipt_date;
                    if (claimReceiptDate != null)
                    {
                        if (!row.Isreceipt_dateNull() && row.receipt_date == claimReceiptDate.Value)
                        {
                            claims.Add(new CreditorClaimInfo(row));
                        }
                    }
                    else
                    {
                        if (row.Isreceipt_dateNull())
                        {
                            claims.Add(new CreditorClaimInfo(row));
                        }
                    }
                }

                return claims;
            }
            catch (Exception ex)
            {
                Log.Error("Произошла ошибка при получении требований кредитора", ex);
                throw new BOException("Произошла ошибка при получении требований кредитора", ex);
            }
        }

        /// <summary>
        /// Returns exactly one CreditorClaimInfo built from claimRow alone; manProcId is not used.
        /// Null columns leave the object's default values.
        /// </summary>
        public static IEnumerable<CreditorClaimInfo> TryGetBuildingClaims(Guid manProcId, CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            try
            {
                var row = new CreditorClaimInfo();
                if (!claimRow.Isbuilding_sumNull())
                    row.Sum = claimRow.building_sum;
                if (!claimRow.Isreceipt_dateNull())
                    row.ReceivingDate = claimRow.receipt_date;
                if (!claimRow.IsclaimNull())
                    row.OccurrenceReason = claimRow.claim;
                if (!claimRow.IscommitmentNull())
                    row.ObligationType = claimRow.commitment;

                return new List<CreditorClaimInfo> {row};
            }
            catch (Exception ex)
            {
                Log.Error("Произошла ошибка при получении требований РЖП", ex);
                throw new BOException("Произошла ошибка при получении требований РЖП", ex);
            }
            
        }
        /// <summary>
        /// When the manager has no phone, an underscore run is printed instead.
        /// </summary>
        private static string GetManagerReceiveClaimInfoText(ManagerDS.ManagerRow managerRow)
        {
            var sb = new StringBuilder();
            sb.Append("Ознакомиться с поступившим требованием и приложенными к нему документами лица, участвующие в деле о несостоятельности (банкротстве), могут");
            sb.Append(ControllerEFRSB.GetManagerWorkTime(managerRow));
            sb.Append(" в рабочие дни по адресу ");
            sb.Append(ControllerEFRSB.GetManagerAddress(managerRow));
            sb.Append(", предварительно согласовав дату и время ознакомления по телефону: ");
            sb.Append(managerRow.IsphoneNull() ? "________"  : managerRow.phone);
            sb.Append(".");

            return sb.ToString();
        }


        /// <summary>
        /// Returns OccurrenceReason, or the fallback when it is null or empty, and strips one
        /// trailing period so callers can put their own "." after it. For example, "договор займа."
        /// becomes "договор займа", and "" stays "".
        /// </summary>
        private static string GetCreditorClaimBase(CreditorClaimInfo claimInfo, string empty="")
        {
            var result = empty;
            if (!string.IsNullOrEmpty(claimInfo.OccurrenceReason))
            {
                result = claimInfo.OccurrenceReason;
            }

            if (!string.IsNullOrEmpty(result) && result.Substring(result.Length - 1, 1) == ".")
            {
                result = result.Substring(0, result.Length - 1);
            }
                
            return result;
        }


        /// <summary>
        /// Non-person contacts get "ОГРН x, ИНН y"; persons get only "ИНН y". The ", " is added
        /// only when the ОГРН part has already been written.
        /// </summary>
        private static string GetContactInnOgrn(ContactDS.ContactRow contactRow)
        {
            var sb = new StringBuilder();

            if (contactRow.type_id != DBCommon.GetGuid(DBCommon.ContactType.Person))
            {
                var ogrn = "________";
                if (!contactRow.IsogrnNull() && !string.IsNullOrEmpty(contactRow.ogrn))
                {
                    ogrn = contactRow.ogrn;
                }

                sb.AppendFormat("ОГРН {0}", ogrn);
            }

            var inn = "________";
            if (sb.Length > 0)
                 sb.Append(", ");
            if (!contactRow.IsinnNull() && !string.IsNullOrEmpty(contactRow.inn))
            {
                inn = contactRow.inn;
            }

            sb.AppendFormat("ИНН {0}", inn);

            return sb.ToString();
        }


        /// <summary>
        /// ИНН always comes first, with underscores if missing. ОГРН is appended only when present
        /// and is labelled ОГРНИП for individuals: ("", "", false) gives "ИНН ________".
        /// </summary>
        private static string GetInnOgrnText(string inn, string ogrn, bool isFiz)
        {
            var sb = new StringBuilder();
            var t_inn = "________";
            if (!String.IsNullOrEmpty(inn))
                t_inn = inn;
            sb.Append("ИНН " + t_inn);
            if (string.IsNullOrEmpty(ogrn))
                return sb.ToString();

            sb.Append(", " + (isFiz ? "ОГРНИП" : "ОГРН")+ " " +ogrn);
            return sb.ToString();
        }


        /// <summary>
        /// Joins the items with ", ", and passes showOccurenceReason on so that each item can also
        /// show its own reason.
        /// </summary>
        private static string TryJoinToString(IEnumerable<CreditorClaimInfo> groupedClaims, bool showOccurenceReason = false)
        {
            var sb = new StringBuilder();
            foreach (var claim in groupedClaims)
            {
                if (sb.Length > 0)
                    sb.Append(", ");
                sb.Append(ClaimInfoToString(claim, showOccurenceReason));
            }
            return sb.ToString();
        }
        /// <summary>
        /// Produces "&lt;sum&gt; руб. - &lt;obligation&gt;". A zero sum prints "____", so a real
        /// zero amount cannot be told apart from a missing one. The "n" format follows the current
        /// culture: 1500 gives "1,500.00" under invariant culture.
        /// </summary>
        private static string ClaimInfoToString(CreditorClaimInfo claim, bool showOccurenceReason = false)
        {
            var sb = new StringBuilder();
            var t_sum = claim.Sum == 0 ? "____" : claim.Sum.ToString("n");
            sb.AppendFormat("{0} руб.", t_sum);
            sb.AppendFormat(" - ", t_sum);
            var t_ot = String.IsNullOrEmpty(claim.ObligationType) ? "____" : claim.ObligationType;
            sb.Append(t_ot);
            if (showOccurenceReason)
            {
                sb.AppendFormat(", основание возникновения: {0}", GetCreditorClaimBase(claim, "________"));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Builds one creditor's paragraph and needs a non-empty list, because it reads the first
        /// claim's contact without a null check. With queue 100 the total is the first claim's sum
        /// alone and reasons are never compared. Otherwise the sums are added and isDetailView is
        /// set when the reasons differ. Two claims of 1000 and 500 with the same reason give a
        /// total of 1,500.00, a list without reasons, and one closing sentence giving the shared
        /// reason.
        /// </summary>
        private static string GetReceivingClaimText(ManagerProcedureDS.ManagerProcedureRow manProcRow,
                IEnumerable<CreditorClaimInfo> claims)
        {
            var firstClaim = claims.FirstOrDefault();

            var occurrenceReason = GetCreditorClaimBase(firstClaim, "________");

            var creditor = firstClaim.ContactRow;
            var isFLType = creditor.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person);
            // Individuals are named by their full name declined to the genitive; other contacts
            // are named by lastname as stored.
            var creditorName = isFLType ? DeclensionUtils.GetTextToPadezh(creditor.ContactFullName, Padezh.Genitive) : creditor.lastname;

            decimal sum=0;
            var sumStr = "____";
            var isDetailView = false;

            if (firstClaim.Queue == 100)
            {
                sum = firstClaim.Sum;
                sumStr = sum.ToString("n");
            }
            else
            {
                isDetailView = !claims.All(c => GetCreditorClaimBase(c, "________")==occurrenceReason);
                sum = claims.Sum(c=>c.Sum);
                sumStr = sum.ToString("n");
            }

            var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, true, true);

            var creditorInfo = GetContactInnOgrn(firstClaim.ContactRow);

            var v_1 = new StringBuilder();
            v_1.AppendFormat("Настоящим {0} уведомляет о получении требования", managerTitle);
            v_1.AppendFormat(" {0} ({1}) на общую сумму {2} руб.", creditorName, creditorInfo, sumStr);
            // With a single claim, the itemised list is skipped and only the reason sentence is
            // written.
            if (claims.Count() > 1)
            {
                v_1.AppendFormat(", из которых: {0}.", TryJoinToString(claims, isDetailView));
                if (!isDetailView)
                {
                    v_1.AppendFormat(" Основанием возникновения требований является {0}.", occurrenceReason);
                }
            }
            else
            {
                v_1.AppendFormat(" Основанием возникновения задолженности является {0}.", occurrenceReason);
            }

            return v_1.ToString();
        }

        /// <summary>
        /// With several creditors, a colon follows and each creditor starts a new line with "-". A
        /// single creditor is written inline. An empty dictionary leaves only the opening phrase.
        /// The order of the lines follows the dictionary's enumeration.
        /// </summary>
        private static string GetReceivingClaimText(ManagerProcedureDS.ManagerProcedureRow manProcRow,
                Dictionary<string, List<CreditorClaimInfo>> creditorClaims)
        {
            var sb = new StringBuilder();

            var managerTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, true, true);
            sb.AppendFormat("Настоящим " + managerTitle+ " уведомляет");

            if (creditorClaims.Count > 1)
            {
                sb.Append(":");
                foreach (List<CreditorClaimInfo> claims in creditorClaims.Values)
                {
                    sb.AppendLine().Append("-");
                    TryAppendCreditorClaimInfoText(sb, claims);
                }
            }
            else
            if (creditorClaims.Count == 1)
            {
                TryAppendCreditorClaimInfoText(sb, creditorClaims[creditorClaims.First().Key]);
            }

            return sb.ToString();
        }


        /// <summary>
        /// Prefers a non-empty shortname and otherwise falls back to lastname.
        /// </summary>
        private static string GetDisplayName(ContactDS.ContactRow crRow)
        {
            string displayName = crRow?.lastname ?? string.Empty;
            if (!crRow.IsshortnameNull() && !string.IsNullOrEmpty(crRow.shortname))
            {
                displayName = crRow.shortname;
            }

            return displayName;
        }


        /// <summary>
        /// Works like the single-creditor text builder, but writes ИНН before ОГРН via
        /// GetInnOgrnText and names companies by GetDisplayName. It also ends with the receipt
        /// date, so the first claim must have a ReceivingDate or Value throws.
        /// </summary>
        private static void TryAppendCreditorClaimInfoText(StringBuilder sb, IEnumerable<CreditorClaimInfo> claims)
        {
            var detailView = false;
            decimal sum = 0;
            var sumStr = "____";

            var firstClaim = claims.FirstOrDefault();

            var getCreditorClaimBase = GetCreditorClaimBase(firstClaim, "________");
            var creditorContact = firstClaim.ContactRow;
            // A null contact yields Guid.Empty here, so it is treated as a non-person.
            var isFiz = (creditorContact?.type_id ?? Guid.Empty) == DBCommon.GetGuid(DBCommon.ContactType.Person);
            var creditorInfo = isFiz ? DeclensionUtils.GetTextToPadezh(creditorContact.ContactFullName, Padezh.Genitive) : GetDisplayName(creditorContact);
            var innOgrnCreditorInfo = GetInnOgrnText(creditorContact.IsinnNull()?string.Empty: creditorContact.inn, creditorContact.IsogrnNull() ? string.Empty : creditorContact.ogrn, isFiz);

            // For queue 100, detailView stays false. Several claims are then listed without their
            // own reasons and followed by the first claim's reason.
            if (firstClaim.Queue == 100)
            {
                sum = firstClaim.Sum;
                sumStr = sum.ToString("n");
            }
            else
            {
                detailView = !claims.All(c => GetCreditorClaimBase(c, "________") == getCreditorClaimBase);
                sum = claims.Sum(c => c.Sum);
                sumStr = sum.ToString("n");
            }
            sb.Append(" о получении требования " + creditorInfo + " (" + innOgrnCreditorInfo + ") " + "на общую сумму " + sumStr + " руб.");

            if (claims.Count() > 1)
            {
                sb.Append(", из которых: " + TryJoinToString(claims, detailView) + ".");
                if (detailView == false)
                    sb.Append(" Основание возникновения: " + getCreditorClaimBase + ".");
            }
            else
            {
                sb.Append(" Основание возникновения: " + getCreditorClaimBase + ".");
            }
            // The date uses the current culture's short date format.
            sb.Append(" Дата получения требования: " + firstClaim.ReceivingDate.Value.ToShortDateString() + ".");
        }


        /// <summary>
        /// Folds all the claims into one DebtInfo. The date and creditor come from the first claim,
        /// DebtSum is the total, and the reasons are joined with ", " in first-seen order with
        /// empty ones skipped. Reasons "A.", "B" and "A" give "A, B", because the trailing period
        /// is stripped before the duplicate check.
        /// </summary>
        internal static IEnumerable<Declension.Helpers.DebtInfo> BuildMessageModels(IEnumerable<CreditorClaimInfo> claims)
        {
            var messageModels = new List<Declension.Helpers.DebtInfo>();
            var firstClaim = claims.FirstOrDefault();

            var creditorsClaim = new List<string>();

            var messageModel = new Declension.Helpers.DebtInfo
            {
                ReceivingDate = firstClaim.ReceivingDate,
                Creditor = new Hashing.CreditorParty(firstClaim.ContactRow)
            };
            foreach (var claim in claims)
            {
                messageModel.DebtSum += claim.Sum;

                var occurrenceReason = GetCreditorClaimBase(claim, "");
                if (!string.IsNullOrEmpty(occurrenceReason)&& !creditorsClaim.Contains(occurrenceReason))
                {
                    if (messageModel.OccurrenceReason.Length > 0)
                        messageModel.OccurrenceReason += ", ";
                    messageModel.OccurrenceReason += occurrenceReason;

                    creditorsClaim.Add(occurrenceReason);
                }
            }
            messageModels.Add(messageModel);

            return messageModels;
        }
        /// <summary>
        /// Produces one DebtInfo per dictionary entry using the same folding. Duplicate reasons are
        /// tracked per creditor, so two creditors can both list the same reason.
        /// </summary>
        internal static IEnumerable<Declension.Helpers.DebtInfo> BuildGroupedMessageModels(Dictionary<string, List<CreditorClaimInfo>> creditorClaims)
        {
            var messageModels = new List<Declension.Helpers.DebtInfo>();

            foreach (var claims in creditorClaims.Values)
            {
                var firstClaim = claims.FirstOrDefault();
                var creditorsClaim = new List<string>(); 

                var messageModel = new Declension.Helpers.DebtInfo
                {
                    ReceivingDate = firstClaim.ReceivingDate,
                    Creditor = new Hashing.CreditorParty(firstClaim.ContactRow)
                };
                foreach (var claim in claims)
                {
                    messageModel.DebtSum += claim.Sum;

                    var occurrenceReason = GetCreditorClaimBase(claim, "");
                    if (!string.IsNullOrEmpty(occurrenceReason) && !creditorsClaim.Contains(occurrenceReason))
                    {
                        if (messageModel.OccurrenceReason.Length > 0)
                            messageModel.OccurrenceReason += ", ";
                        messageModel.OccurrenceReason += occurrenceReason;

                        creditorsClaim.Add(occurrenceReason);
                    }
                }

                messageModels.Add(messageModel);
            }
            
            return messageModels;
        }

        /// <summary>
        /// Joins the parts with single spaces into one paragraph. Only the optional court hearing
        /// text is set off by a blank line.
        /// </summary>
        public static string GetReceivingClaimMessageText(
             EfrsbMessageSettingsInfo efrsbMessageSettingsInfo
            , ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow
            , IEnumerable<CreditorClaimInfo> claims)
        {
            var sb = new StringBuilder();
            sb.Append(MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));
            sb.Append(" ");
            sb.Append(GetReceivingClaimText(manProcRow, claims));
            sb.Append(" ");
            sb.Append(GetManagerReceiveClaimInfoText(managerRow));

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return sb.ToString();
        }

        /// <summary>
        /// The same parts as the single-creditor overload, but each is separated by a blank line
        /// and the claim text lists every creditor in the dictionary.
        /// </summary>
        public static string GetReceivingClaimMessageText(
            EfrsbMessageSettingsInfo efrsbMessageSettingsInfo
            , ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow
            , Dictionary<string, List<CreditorClaimInfo>> creditorClaims)
        {
            var sb = new StringBuilder();
            sb.Append(MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));

            sb.AppendLine().AppendLine();
            sb.Append(GetReceivingClaimText(manProcRow, creditorClaims));

            sb.AppendLine().AppendLine();
            sb.Append(GetManagerReceiveClaimInfoText(managerRow));

            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                sb.AppendLine().AppendLine();
                sb.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return sb.ToString();
        }
    }
}
