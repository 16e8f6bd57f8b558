/*
 * Builds the Russian text of a notice that a creditor's claim has been received, and splits a
 * creditor's full name into surname, first name and patronymic fields. The public
 * GetReceivingClaimMessageText joins up to four parts: a foundation text from
 * MessageTextGenerationController, the private claim paragraph, the sentence about the manager's
 * work place, and optionally the next court hearing text. The claim paragraph draws on the
 * registration-data and occurrence-reason helpers. Missing values are printed as underscores so
 * the notice keeps a blank to fill in by hand.
 */
using GARTARO.NameDeclension.Core;
using Interop.Elrolor.Model.CreditorClaim;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Interop.Elrolor.Controller.CreditorClaim
{
    public class ReceivingClaimMessageControllerForClaimStatement
    {
        private static ILog logger = LogManager.GetLogger(typeof(ReceivingClaimMessageControllerForClaimStatement));


        /// <summary>
        /// Takes the work time and address from ControllerEFRSB and writes eight underscores in
        /// place of a null phone.
        /// </summary>
        private static string GetManagerWorkPlaceString(ManagerDS.ManagerRow managerRow)
        {

            StringBuilder manManInfoSb = new StringBuilder();
            manManInfoSb.Append("Ознакомиться с поступившим требованием и приложенными к нему документами лица, участвующие в деле о несостоятельности (банкротстве), могут");
            manManInfoSb.Append(ControllerEFRSB.GetManagerWorkTime(managerRow));
            manManInfoSb.Append(" в рабочие дни по адресу ");
            manManInfoSb.Append(ControllerEFRSB.GetManagerAddress(managerRow));
            manManInfoSb.Append(", предварительно согласовав дату и время ознакомления по телефону: ");
            manManInfoSb.Append(managerRow.IsphoneNull() ? "________" : managerRow.phone);
            manManInfoSb.Append(".");

            return manManInfoSb.ToString();
        }



        /// <summary>
        /// Метод получения основания возникновения требования
        /// </summary>
        /// <param name="claim"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        private static string GetOccurrenceReason(CreditorClaimInfo claim, string defaultValue = "")
        {
                // The claim's own reason wins when it is non-empty; otherwise the caller's default
                // stays, so "Договор займа." becomes "Договор займа" and an empty reason with
                // default "________" stays "________".
                if (!string.IsNullOrEmpty(claim.OccurrenceReason))
                {
                    defaultValue = claim.OccurrenceReason;
                }

            // удалим в конце точку, так как мы ее добавляем сами
            if (!string.IsNullOrEmpty(defaultValue) && defaultValue.Substring(defaultValue.Length - 1, 1) == ".")
                defaultValue = defaultValue.Substring(0, defaultValue.Length - 1);

            return defaultValue;
        }

        /// <summary>
        /// Returns "ИНН x, ОГРНИП y" for a person, or "ИНН x, ОГРН y" for any other contact type.
        /// The comma is added only when the INN part was written. The result is an empty string
        /// when neither value is set, and the caller then leaves out the parentheses.
        /// </summary>
        private static string GetContactRegistrationDataString(ContactDS.ContactRow creditorRow)
        {
            StringBuilder contRegDataSb = new StringBuilder();
            if (!creditorRow.IsinnNull() && !string.IsNullOrEmpty(creditorRow.inn))
            {
                contRegDataSb.AppendFormat("ИНН {0}", creditorRow.inn);
            }
            if (!string.IsNullOrEmpty(creditorRow.ogrn))
            {
                if (contRegDataSb.Length > 0)
                {
                    contRegDataSb.Append(", ");
                }
                if (creditorRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    contRegDataSb.AppendFormat("ОГРНИП {0}", creditorRow.ogrn);
                }
                else
                {
                    contRegDataSb.AppendFormat("ОГРН {0}", creditorRow.ogrn);
                }
            }

            return contRegDataSb.ToString();


        }

        private static string GetReceivingClaimMessageText(ManagerProcedureDS.ManagerProcedureRow manProcRow, CreditorClaimInfo claim)
        {
            CreditorClaimInfo claimInfo = claim;

            // A person's full name is put into the genitive case to follow "требования кредитора".
            // For other contact types the lastname column is used as it stands, without
            // declension.
            var creditorSurnameGenetive = claimInfo.ContactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person)
                    ? DeclensionUtils.GetTextToPadezh(claimInfo.ContactRow.ContactFullName, Padezh.Genitive)
                    : claimInfo.ContactRow.lastname;

            string claimingPersonTitle = ManagerTitleController.GetTitle(manProcRow, Padezh.Nominative, false, true, true);

            string creditorRegistrationData = GetContactRegistrationDataString(claimInfo.ContactRow);

            StringBuilder claimTextSb = new StringBuilder();

            claimTextSb.AppendFormat("Настоящим {0} уведомляет о получении требования кредитора", claimingPersonTitle);
            claimTextSb.AppendFormat(" {0}", creditorSurnameGenetive);
            if (!string.IsNullOrEmpty(creditorRegistrationData))
            {
                claimTextSb.AppendFormat(" ({0})", creditorRegistrationData);
            }
            // The format groups digits with the current culture's separator and keeps two
            // decimals, so 1234567.5 prints as "1,234,567.50" under the invariant culture.
            claimTextSb.AppendFormat(" на общую сумму {0:#,###,###,###,##0.00} руб.", claimInfo.Sum);

            // The underscore default keeps a blank to fill in when the claim has no reason of its
            // own.
            string occurReasonStr = GetOccurrenceReason(claimInfo, "________");

            claimTextSb.AppendFormat(" Основание возникновения: {0}", occurReasonStr);

            if(!string.IsNullOrEmpty(claimInfo.OccurrenceReasonDocNumber))
                claimTextSb.AppendFormat(", № {0}", claimInfo.OccurrenceReasonDocNumber);

            if (claimInfo.OccurenceReasonDocDate.HasValue)
                claimTextSb.AppendFormat(" от {0:dd.MM.yyyy}", claimInfo.OccurenceReasonDocDate.Value);

            claimTextSb.Append(".");

            string dateReceivingClaim = "________";
            if (claimInfo.ReceivingDate.HasValue)
            {
                dateReceivingClaim = claimInfo.ReceivingDate.Value.ToString("dd.MM.yyyy");
            }


            claimTextSb.AppendFormat(" Дата получения требования: {0:dd.MM.yyyy}.", dateReceivingClaim);


            return claimTextSb.ToString();
        }

        public static string GetReceivingClaimMessageText(EfrsbMessageSettingsInfo efrsbMessageSettingsInfo, ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, CreditorClaimInfo claim)
        {
            var messageBody = new StringBuilder();

            // The parts are joined in a fixed order, each separated by a single space.
            messageBody.Append(MessageTextGenerationController.GetLongFoundation(efrsbMessageSettingsInfo, manProcRow.manproc_id, manProcRow.deptor_id, manProcRow.manager_id, true));
            messageBody.Append(" ");
            messageBody.Append(ReceivingClaimMessageControllerForClaimStatement.GetReceivingClaimMessageText(manProcRow, claim));
            messageBody.Append(" ");
            messageBody.Append(ReceivingClaimMessageControllerForClaimStatement.GetManagerWorkPlaceString(managerRow));

            // When enabled, two line breaks put the court hearing text in its own paragraph after
            // the contact sentence.
            if (efrsbMessageSettingsInfo.ShowDateNextCourtHearing)
            {
                messageBody.AppendLine().AppendLine();
                messageBody.Append(EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow, null));
            }

            return messageBody.ToString();
        }

        public static void FillContactRowBySplittedFIO(string creditorName, ContactDS.ContactRow creditorRow)
        {
            // Trims the name and collapses runs of whitespace to one space, so "Иванов   Иван"
            // becomes "Иванов Иван" before matching.
            var creditorFIONormalSpaces = Regex.Replace(creditorName.Trim(), @"\s+", " ");
            // The first two tokens become surname and first name, and group 3 takes the whole
            // rest. The first alternative prefers a rest that ends in a patronymic word such as
            // "оглы". Either way "Алиев Вали Гасан оглы" yields the middlename "Гасан оглы".
            var regexFIOWithMiddlename = @"^(\S+)\s+(\S+)\s+(.+\s+(?:оглы|кызы|уулу|зы|заде|глы)|.+)$";
            var matchFIOWithMiddlename = Regex.Match(creditorFIONormalSpaces, regexFIOWithMiddlename, RegexOptions.IgnoreCase);

            // The pattern needs at least three tokens. With one or two words the split fallback
            // fills what exists and sets the rest to "". For example, "Иванов Иван" gives
            // middlename "", and an empty name gives lastname "".
            if (matchFIOWithMiddlename.Success)
            {
                creditorRow.lastname = matchFIOWithMiddlename.Groups[1].Value;
                creditorRow.firstname = matchFIOWithMiddlename.Groups[2].Value;
                creditorRow.middlename = matchFIOWithMiddlename.Groups[3].Value;
            }
            else 
            {
                var splittedCreditorFIO = creditorFIONormalSpaces.Split(' ');
                creditorRow.lastname = splittedCreditorFIO.Length > 0 ? splittedCreditorFIO[0] : "";
                creditorRow.firstname = splittedCreditorFIO.Length > 1 ? splittedCreditorFIO[1] : "";
                creditorRow.middlename = splittedCreditorFIO.Length > 2 ? String.Join(" ", splittedCreditorFIO.Skip(2)) : "";
            }
        }
    }
}
