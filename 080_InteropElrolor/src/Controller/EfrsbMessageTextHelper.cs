/*
 * Builds Russian-language text fragments for an EFRSB message: labelled contact details (phone,
 * fax, mobile, e-mail) and a sentence about the next court hearing. Each value has a string
 * overload that adds the label, or returns an empty string when the value is null or empty. Each
 * also has a row overload that reads a nullable typed-dataset column and passes the value, or an
 * empty string, to the string overload. The court-hearing row overload works out the procedure
 * type, hearing date and court address, loading the contact if needed, and hands them to the
 * overload that builds the sentence.
 */
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using System;
using System.Text;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.ManagerDS;
using static OBVEVO.Data.ManagerProcedureDS;
using System.Linq;

namespace Interop.Elrolor.Controller
{
	/// <summary>
	/// Хэлпер для формирования текста сообщения ЕФРСБ
	/// </summary>
    public class EfrsbMessageTextHelper
	{
		/// <summary>
		/// Получить телефон или пустую строчку
		/// </summary>
		/// <param name="telephone"></param>
		/// <returns></returns>
		public static string GetTelephoneOrEmptyText(string telephone)
		{
			if (!string.IsNullOrEmpty(telephone))
				return String.Format("телефон: {0}", telephone);
			return string.Empty;
		}

		/// <summary>
		/// Получить телефон (строку) или пустую строчку
		/// </summary>
		/// <param name="managerRow"></param>
		/// <returns></returns>
		public static string GetTelephoneOrEmptyText(ManagerRow managerRow)
		{
			// Because ?? binds tighter than ?:, a null row makes the condition true and an empty
			// string is passed, so a missing row, a DB-null column or an empty phone all give an
			// empty result.
			return GetTelephoneOrEmptyText(managerRow?.IsphoneNull() ?? true ? string.Empty : managerRow.phone);
		}

		/// <summary>
		/// Получить факс или пустую строчку
		/// </summary>
		/// <param name="fax"></param>
		/// <returns></returns>
		public static string GetFaxOrEmptyText(string fax)
		{
			if (!string.IsNullOrEmpty(fax))
				return String.Format("факс: {0}", fax);
			return string.Empty;
		}

		/// <summary>
		/// Получить факс (строку) или пустую строчку
		/// </summary>
		/// <param name="managerRow"></param>
		/// <returns></returns>
		public static string GetFaxOrEmptyText(ManagerRow managerRow)
		{
			// Same pattern as the phone overload: a null row or a DB-null fax column gives an
			// empty result instead of an exception.
			return GetFaxOrEmptyText(managerRow?.IsfaxNull() ?? true ? string.Empty : managerRow.fax);
		}

		/// <summary>
		/// Получить сотовый телефон или пустую строчку
		/// </summary>
		/// <param name="mobilePhone"></param>
		/// <returns></returns>
		public static string GetMobilePhoneOrEmptyText(string mobilePhone)
		{
			if (!string.IsNullOrEmpty(mobilePhone))
				return String.Format("моб.: {0}", mobilePhone);
			return string.Empty;
		}

		/// <summary>
		/// Получить сотовый телефон (строку) или пустую строчку
		/// </summary>
		/// <param name="managerRow"></param>
		/// <returns></returns>
		public static string GetMobilePhoneOrEmptyText(ManagerRow managerRow)
		{
			// Same null handling as the phone and fax overloads, reading the celphone column.
			return GetMobilePhoneOrEmptyText(managerRow?.IscelphoneNull() ?? true ? string.Empty : managerRow.celphone);
		}

		/// <summary>
		/// Получить адрес электронной почты или пустую строчку
		/// </summary>
		/// <param name="eMail"></param>
		/// <returns></returns>
		public static string GetEMailOrEmptyText(string eMail)
		{
			if (!string.IsNullOrEmpty(eMail))
				return string.Format("эл. почта: {0}", eMail);
			return string.Empty;
		}

		/// <summary>
		/// Получить адрес электронной почты (строку) или пустую строчку
		/// </summary>
		/// <param name="managerRow"></param>
		/// <param name="manProcRow"></param>
		/// <returns></returns>
		public static string GetEMailOrEmptyText(ManagerRow managerRow, ManagerProcedureRow manProcRow)
		{
			string email = string.Empty;

			// The e-mail stored on the procedure row takes priority. For example, if manager_email
			// is "a@x" and the manager's email is "b@x", the result uses "a@x".
			if ((manProcRow != null) && (!manProcRow.Ismanager_emailNull()) && (!string.IsNullOrEmpty(manProcRow.manager_email)))
				email = manProcRow.manager_email;
			// Falls back to the manager's own e-mail only when the procedure row gave nothing. If
			// neither row has an address, the string overload returns an empty string.
			if (string.IsNullOrEmpty(email) && (managerRow != null) && (!managerRow.IsemailNull()) && (!string.IsNullOrEmpty(managerRow.email)))
				email = managerRow.email;

			return GetEMailOrEmptyText(email);
		}

		public static string GetNextCourtHearingText(ManagerProcedureType procedureType, DateTime dateNextCourtHearing, string courtAddress)
		{
			// default(DateTime) marks an unscheduled hearing. The row overload passes it when
			// next_session_date is DB-null, and the result is a fixed "not scheduled" sentence
			// with no date or address.
			if (dateNextCourtHearing == default(DateTime))
				return "Судебное заседание по рассмотрению дела о банкротстве не назначено.";

			StringBuilder sb = new StringBuilder();
			switch (procedureType)
			{
				case ManagerProcedureType.Observation:
				case ManagerProcedureType.ObservationNew:
				case ManagerProcedureType.DebtRestructuring:
					sb.Append("Судебное заседание по рассмотрению дела о банкротстве назначено на");
					break;
				case ManagerProcedureType.PropertyRealization:
				case ManagerProcedureType.DeceasedDebtor:
					sb.Append("Судебное заседание по рассмотрению отчета финансового управляющего по результатам процедуры реализации имущества гражданина назначено на");
					break;
				case ManagerProcedureType.CompetitiveProceedings:
				case ManagerProcedureType.CompetitiveProceedingsNew:
				case ManagerProcedureType.AbsentDebtor:
				case ManagerProcedureType.AbsentDebtorNew:
					sb.Append("Судебное заседание по рассмотрению отчета конкурсного управляющего о результатах проведения конкурсного производства назначено на");
					break;
				case ManagerProcedureType.ExternalManagement:
				case ManagerProcedureType.ExternalManagementNew:
					sb.Append("Судебное заседание по результатам процедуры внешнего управления назначено на");
					break;
				// Any procedure type not listed gets the same general bankruptcy-case wording as
				// the observation and restructuring types.
				default:
					sb.Append("Судебное заседание по рассмотрению дела о банкротстве назначено на");
					break;
			}
			// The date format follows the current thread culture, so the text can differ between
			// machines with different regional settings.
			sb.AppendFormat(" {0} г.", dateNextCourtHearing.ToShortDateString());
			// The hour is written without padding and the minutes always with two digits. For
			// example, 9:05 gives " в 9 ч. 05 мин.".
			sb.AppendFormat(" в {0} ч. {1} мин.", dateNextCourtHearing.Hour, dateNextCourtHearing.ToString("mm"));
			// The address is not checked, so an empty courtAddress still produces the sentence
			// with nothing after the colon.
			sb.AppendFormat(" в помещении суда по адресу: {0}.", courtAddress);
			return sb.ToString();
		}

		/// <summary>
		/// manProcRow must not be null because its columns are read directly. The contactRow
		/// argument lets a caller that already holds the contact skip the lookup.
		/// </summary>
		public static string GetNextCourtHearingText(ManagerProcedureRow manProcRow, ContactRow contactRow = null)
		{
			ManagerProcedureType procedureType = DBCommon.GetProcedureType(manProcRow.procedure_id, null);
			DateTime dateNextCourtHearing = manProcRow.Isnext_session_dateNull() ? default(DateTime) : manProcRow.next_session_date;
			string courtAddress = string.Empty;

			// With no contact passed, it is loaded by the procedure row's contact_id. If that
			// finds no row, courtAddress stays empty.
			if (contactRow == null)
				contactRow = ContactBO.GetById(manProcRow.contact_id).Contact.FirstOrDefault();

			if (contactRow != null)
			{
				// DB-null region, city and address columns are replaced with empty strings before
				// the full address form is built, so partial data still yields an address string.
				courtAddress = StringUtils.Address(string.Empty, contactRow.Isregion1Null() ? string.Empty : contactRow.region1, contactRow.IscityNull() ? string.Empty : contactRow.city, contactRow.Isa_addressNull() ? string.Empty : contactRow.a_address, StringUtils.AddressForm.Полный);
			}
			return GetNextCourtHearingText(procedureType, dateNextCourtHearing, courtAddress);
		}
	}
}
