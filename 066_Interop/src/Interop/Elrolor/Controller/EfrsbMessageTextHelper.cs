/*
 * Builds Russian-language text fragments for bankruptcy notices: contact lines for a manager and a
 * sentence announcing the next court hearing. Each contact helper has a string overload that adds
 * a label only when a value is present. It also has a row overload that reads the nullable column
 * and delegates to the string overload, so absent data yields an empty string instead of a bare
 * label. The hearing text picks its wording by procedure type, then appends date, time and court
 * address. A row-based overload resolves those three from a procedure row and its contact record.
 */
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Linq;
using System.Text;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.DBCommon;
using static OBVEVO.Data.ManagerDS;
using static OBVEVO.Data.ManagerProcedureDS;

namespace Interop.Elrolor.Controller
{
    public class EfrsbMessageTextHelper
    {
        /// <summary>
        /// Null or empty input returns empty so callers can join fragments without dangling labels;
        /// otherwise the label is prefixed, e.g. "123" becomes "телефон: 123".
        /// </summary>
        public static string GetTelephoneOrEmptyText(string telephone)
        {
            return string.IsNullOrEmpty(telephone) ? string.Empty : $"телефон: {telephone}";
        }

        public static string GetTelephoneOrEmptyText(ManagerRow managerRow)
        {
            // The ?? binds tighter than ?:, so a null row yields true and is handled like a null
            // phone column, giving empty output.
            return GetTelephoneOrEmptyText(managerRow?.IsphoneNull() ?? true ? string.Empty : managerRow.phone);
        }

        public static string GetFaxOrEmptyText(string fax)
        {
            return string.IsNullOrEmpty(fax) ? string.Empty : $"факс: {fax}";
        }

        public static string GetFaxOrEmptyText(ManagerRow managerRow)
        {
            return GetFaxOrEmptyText(managerRow?.IsfaxNull() ?? true ? string.Empty : managerRow.fax);
        }

        public static string GetMobilePhoneOrEmptyText(string mobilePhone)
        {
            return string.IsNullOrEmpty(mobilePhone) ? string.Empty : $"моб.: {mobilePhone}";
        }

        public static string GetMobilePhoneOrEmptyText(ManagerRow managerRow)
        {
            return GetMobilePhoneOrEmptyText(managerRow?.IscelphoneNull() ?? true ? string.Empty : managerRow.celphone);
        }

        public static string GetEMailOrEmptyText(string eMail)
        {
            return string.IsNullOrEmpty(eMail) ? string.Empty : $"эл. почта: {eMail}";
        }

        /// <summary>
        /// Prefers the email on the procedure row and falls back to the manager's own email only
        /// when the first is null or empty. Either row may be null, and when neither supplies a
        /// value the result is empty.
        /// </summary>
        public static string GetEMailOrEmptyText(ManagerRow managerRow, ManagerProcedureRow manProcRow)
        {
            var result = string.Empty;
            if ((manProcRow is object) && !manProcRow.Ismanager_emailNull() && !string.IsNullOrEmpty(manProcRow.manager_email))
            {
                result = manProcRow.manager_email;
            }
            if (string.IsNullOrEmpty(result) && (managerRow is object) && !managerRow.IsemailNull() && !string.IsNullOrEmpty(managerRow.email))
            {
                result = managerRow.email;
            }
            return GetEMailOrEmptyText(result);
        }

        public static string GetNextCourtHearingText(ManagerProcedureType procedureType, DateTime dateNextCourtHearing, string courtAddress)
        {
            // default(DateTime) marks an unscheduled hearing: the fixed not-scheduled sentence is
            // returned and courtAddress is ignored.
            if (dateNextCourtHearing == default)
            {
                return "Судебное заседание по рассмотрению дела о банкротстве не назначено.";
            }
            var sb = new StringBuilder();
            switch (procedureType)
            {
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.Observation:
                case ManagerProcedureType.DebtRestructuring:
                    {
                        sb.Append("Судебное заседание по рассмотрению дела о банкротстве назначено на");
                        break;
                    }
                case ManagerProcedureType.DeceasedDebtor:
                case ManagerProcedureType.PropertyRealization:
                    {
                        sb.Append("Судебное заседание по рассмотрению отчета финансового управляющего по результатам процедуры реализации имущества гражданина назначено на");
                        break;
                    }
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.AbsentDebtor:
                    {
                        sb.Append("Судебное заседание по рассмотрению отчета конкурсного управляющего о результатах проведения конкурсного производства назначено на");
                        break;
                    }
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.ExternalManagement:
                    {
                        sb.Append("Судебное заседание по рассмотрению отчета внешнего управляющего о результатах проведения внешнего управления назначено на");
                        break;
                    }
                // Unlisted procedure types get the same general wording as observation and debt
                // restructuring.
                default:
                    {
                        sb.Append("Судебное заседание по рассмотрению дела о банкротстве назначено на");
                        break;
                    }
            }
            sb.AppendFormat(" {0} г.", dateNextCourtHearing.ToShortDateString());
            // The date above follows the current culture's short format; the hour is unpadded
            // while minutes use two-digit mm, so 09:05 gives " в 9 ч. 05 мин.".
            sb.AppendFormat(" в {0} ч. {1} мин.", dateNextCourtHearing.Hour, dateNextCourtHearing.ToString("mm"));
            sb.AppendFormat(" в помещении суда по адресу: {0}.", courtAddress);
            return sb.ToString();
        }

        /// <summary>
        /// manProcRow must not be null because its columns are read directly. A supplied contactRow
        /// skips the lookup. Otherwise the contact is loaded by contact_id and its first row is
        /// used, and if there is none the address stays empty.
        /// </summary>
        public static string GetNextCourtHearingText(ManagerProcedureRow manProcRow, ContactRow contactRow = null)
        {
            var procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id);
            // A null session date becomes default, which leads to the not-scheduled sentence.
            DateTime nextSessionDate = manProcRow.Isnext_session_dateNull() ? default : manProcRow.next_session_date;
            var courtAddress = string.Empty;
            if (contactRow is null)
            {
                var contactDS = ContactBO.GetById(manProcRow.contact_id);
                contactRow = contactDS.Contact.FirstOrDefault();
            }
            if (contactRow is object)
            {
                // Region, city and street columns each become empty strings when null before the
                // address is composed.
                courtAddress = StringUtils.Address(string.Empty,
                    contactRow.Isregion1Null() ? string.Empty : contactRow.region1,
                    contactRow.IscityNull() ? string.Empty : contactRow.city,
                    contactRow.Isa_addressNull() ? string.Empty : contactRow.a_address,
                    StringUtils.AddressForm.FullFiasParts);
            }
            return GetNextCourtHearingText(procedureType, nextSessionDate, courtAddress);
        }
    }
}
