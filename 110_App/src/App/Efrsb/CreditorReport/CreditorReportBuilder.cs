namespace App.Efrsb.CreditorReport {
	using System;
	using System.Text.RegularExpressions;
	using System.Collections.Generic;
	using System.Data;
	using System.Drawing;
	using System.Text;
	using System.Linq;
	using System.Windows.Forms;
	using log4net;
	using App.Resources;
	using AmaCore;
	using DataAccess;
	using CreditorRegistry;
	using App.Data4;
	using DataSync;
	using AppointmentSync;
	using PersonalPropertyReports;
	using App.Efrsb.Messages;
	using OBVEVO.Domain.Declension;
	using OBVEVO.Domain.Efrsb;
	using OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb;

    /// <summary>
    /// Предоставляет функциональность для работы с сообщениями ЕФРСБ.
    /// </summary>
    public class CreditorReportBuilder {
		public const string Placeholder = "________"; // 8 подчеркиваний для заполнения

		private const string WarningHeaderText = "В сообщении на ЕФРСБ поле «Сумма заявленных требований» может быть заполнено некорректно:";
		private const string MissingClaimedAmountText = "- не у всех требований данного кредитора заполнена информация о размере заявленного требования*";
		private const string RejectedClaimsText = "- у кредитора имеются требования, по которым отказано во включении в реестр. Такие требования\n" + 
			                        "не будут учтены в сумме заявленных требований";
		private const string ClaimedAmountFootnoteText = "* Размер заявленного требования указывается в карточке требования в блоке Отзыв/Возражение.";
		private const string IncludedAmountFootnoteText = "Если поле не заполнено для расчета учитывается размер включенного требования.";

		private static readonly ILog Log = LogManager.GetLogger(typeof(CreditorReportBuilder));

		#region Наборы данных конструктору сообщений

		/// <summary>
		/// Получение наборов данных для конструктора сообщений ЕФРСБ из результирующего набора выборки критерия "Выбор требований кредиторов для ЕФРСБ".
		/// Данные группируются по кредитору и дате поступления требования.
		/// </summary>
		/// <param name="items">Результирующая выборка.</param>
		public static Dictionary<string, List<ProcedureRecord>> GroupClaimsByCreditor (List<CreditorSelectForEfrsbInfo> items) {
			Dictionary<string, List<ProcedureRecord>> groups = new Dictionary<string, List<ProcedureRecord> > ();

			foreach (CreditorSelectForEfrsbInfo item in items) {
				string 
					creditorName = item.Creditor.ShortName;
				// ClaimReceiptDate must be set: a null date throws InvalidOperationException at
				// Value.
				System.DateTime? receiptDate = item.Claim.ClaimReceiptDate;
				// The key combines the short name with the short date, so same-name creditors on
				// the same day share a group and the date format follows the current culture.
				string key= BuildGroupKey(creditorName, receiptDate.Value);

				if(!groups.ContainsKey(key)) {
					groups.Add(key, new List<ProcedureRecord> ());
				}

				groups [key].Add(CreateRecord(item));
			}

			return groups;
		}

		private static ProcedureRecord CreateRecord (CreditorSelectForEfrsbInfo info) {
			ProcedureRecord record = new ProcedureRecord ();
			record.SetProcedureId(info.Claim.ClaimId);
			record.SetModifiedAt(info.Claim.ClaimReceiptDate);
			record.SetTotal(info.Claim.ClaimSum);
			record.SetSummary(info.Claim.ClaimCommitment);
			record.SetCode(info.Claim.ClaimBasisOfOccurrence);
			record.SetGroupId(info.Creditor.ContactId);
			return record;
		}

		private static string BuildGroupKey (string creditorName, DateTime receiptDate) {
			return creditorName + StringTable.CreditorKeySeparator() + receiptDate.ToShortDateString();
		}

		#endregion

		#region Наборы данных для конструктора уведомлений кредиторам

		/// <summary>
		/// Выбираем для кредиторов сведения по требованиям.
		/// </summary>
		/// <param name="creditor">Объект с информацией о кредиторе.</param>
		/// <param name="caseId">Идентификатор дела.</param>
		/// <param name="debtorId">Идентификатор должника.</param>
		public static IEnumerable<ProcedureRecord> LoadClaims(CreditorRegistryDataSet.CreditorRegistryRow creditor, Guid caseId, Guid debtorId) {
			try {
				List<ProcedureRecord> records = new List<ProcedureRecord>();

				using(IDbCommand command = AdapterBase.CreateCommand3(DbConnectionManager.Connection, BuildClaimsQuery())) {
					// Parameters are bound by name, so their order here does not matter; the date
					// filter part of the query uses the first two.
					DbAdapterHelper.AddParameter(command, StringTable.ClaimDateParameter(), creditor.StartDate2, DbType.DateTime);
					DbAdapterHelper.AddParameter(command, StringTable.ClaimTextParameter(), creditor.Phone, DbType.String);
					DbAdapterHelper.AddParameter(command, StringTable.DebtorIdParameter(), debtorId, DbType.Guid);
					DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), caseId, DbType.Guid);
					using(IDataReader reader = command.ExecuteReader())
					while(reader.Read()) records.Add(new ProcedureRecord(reader));
					return records;
				}
			}
			catch(Exception ex) {
				Log.Error(StringTable.ClaimsLoadError(), ex);
				// The error is logged and rethrown wrapped, unlike HasClaims, which swallows it.
				throw new DataAccessException(StringTable.ClaimsLoadError(), ex);
			}
		}

		/// <summary>
		/// Возвращает скрипт выборки данных для построения наборов данных уведомлений кредиторам.
		/// </summary>
		/// <returns>Скрипт выборки данных для построения наборов данных.</returns>
		private static string BuildClaimsQuery() {
			StringBuilder query = new StringBuilder();
			query.Append(StringTable.ClaimsQueryPart1());
			query.Append(StringTable.ClaimsQueryPart2());
			query.Append(StringTable.ClaimsQueryPart3());
			query.Append(StringTable.ClaimsQueryPart4());
			query.Append(StringTable.ClaimsQueryPart5());
			// Both queries share every part except the filter inserted between parts 5 and 6; keep
			// the order, since the parts are joined as plain text.
			query.Append(StringTable.ClaimsQueryDateFilter());
			query.Append(StringTable.ClaimsQueryPart6());
			query.Append(StringTable.ClaimsQueryPart7());
			query.Append(StringTable.ClaimsQueryPart8());
			query.Append(StringTable.ClaimsQueryPart9());
			query.Append(StringTable.ClaimsQueryPart10());
			return query.ToString();
		}

		/// <summary>
		/// Определяет, имеются ли по делу требования, выбираемые запросом проверки.
		/// </summary>
		/// <param name="creditor">Объект с информацией о кредиторе</param>
		/// <param name="caseId">Идентификатор дела</param>
		/// <param name="debtorId">Идентификатор должника</param>
		/// <returns></returns>
		public static bool HasClaims(CreditorRegistryDataSet.CreditorRegistryRow creditor, Guid caseId, Guid debtorId) {
			try
	{
				using(IDbCommand command = AdapterBase.CreateCommand3(DbConnectionManager.Connection, BuildHasClaimsQuery())) {
					DbAdapterHelper.AddParameter(command, StringTable.DebtorIdParameter(), debtorId, DbType.Guid);
					DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), caseId, DbType.Guid);
					using(IDataReader reader = command.ExecuteReader())
					while(reader.Read()) {
						// Returns on the first row; only existence matters.
						return true;
					}
				}
			}
			catch(Exception ex) {
				Log.Error(StringTable.ClaimsLoadError(), ex);
			}

			return false;
		}

		/// <summary>
		/// Возвращает скрипт выборки данных для проверки наличия требований.
		/// </summary>
		/// <returns>Скрипт выборки данных.</returns>
		private static string BuildHasClaimsQuery() {
			StringBuilder query = new StringBuilder();
			query.Append(StringTable.ClaimsQueryPart1());
			query.Append(StringTable.ClaimsQueryPart2());
			query.Append(StringTable.ClaimsQueryPart3());
			query.Append(StringTable.ClaimsQueryPart4());
			query.Append(StringTable.ClaimsQueryPart5());
			query.Append(StringTable.ClaimsQueryExistsFilter());
			query.Append(StringTable.ClaimsQueryPart6());
			query.Append(StringTable.ClaimsQueryPart7());
			query.Append(StringTable.ClaimsQueryPart8());
			query.Append(StringTable.ClaimsQueryPart9());
			query.Append(StringTable.ClaimsQueryPart10());
			return query.ToString();
		}

		#endregion

		#region Компоновка шаблонов ЕФРСБ для конструкторов сообщений в ЕФРСБ

		#region Общие методы компоновки шаблонов ЕФРСБ

		#region Заголовок сообщения ЕФРСБ

		private static string BuildMeetingDetails (ManagerProcedureDataSet.ManagerProcedureRow procedure, ManagerDataSet.ManagerRow meeting) {
			System.Text.StringBuilder text = new System.Text.StringBuilder();
			text.Append(StringTable.MeetingInfoStart());
            
			// The time range is printed only when both start and end times are present.
			if (!meeting.IsColumn49Null() && !meeting.IsColumn50Null()) {
                text.AppendFormat(StringTable.MeetingTimeFormat(), meeting.Column49.ToShortTimeString(), meeting.Column50.ToShortTimeString());
			}
	
			text.Append(StringTable.MeetingChairmanLabel());
			text.Append(GetChairmanName(meeting));
			text.Append(StringTable.MeetingPlaceLabel());
			text.Append(meeting.IsColumn10Null() ? StringTable.NotSpecified() : meeting.Column10);
			text.Append(StringTable.DebtorOfficialLabel());
			text.Append(GetDebtorOfficialName(procedure));
			text.Append(StringTable.ManagerLabel());
			text.Append(GetManagerInfo(procedure));
			text.Append(StringTable.TerminalPunctuation());
			return text.ToString();
		}

		/// <summary>
		/// Получает строку с ФИО председательствующего.
		/// </summary>
		/// <returns>Строка с ФИО председательствующего.</returns>
		/// <param name="meeting">Заседание суда.</param>
		private static string GetChairmanName(ManagerDataSet.ManagerRow meeting) {
			if (meeting.IsColumn29Null())
				return string.Empty;
			// Values 0 and 1 take the name from two different column sets, 2 uses one ready-made
			// column, and any other value gives an empty name.
			switch (meeting.Column29)
			{
				case 0:
					return TextUtils.JoinParts(meeting.Column07, meeting.Column06, meeting.Column08, meeting.Column09, TextUtils.JoinMode.Standard);
				case 1:
					return TextUtils.JoinParts(meeting.Column22, meeting.Column21, meeting.Column23, meeting.Column24, TextUtils.JoinMode.Standard);
				case 2:
					return meeting.Column25;
				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// Получает строку с ФИО должностного лица по должнику.
		/// </summary>
		/// <returns>Строка с ФИО должностного лица по должнику.</returns>
		private static string GetDebtorOfficialName(ManagerProcedureDataSet.ManagerProcedureRow procedure) {
			// An empty identifier is treated like a missing one, so no lookup is made.
			if(procedure.IsColumn05Null() || procedure.IdentifierValue2 == Guid.Empty) {
				return string.Empty;
			} else {
				BankContactCollection contacts = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
				if(!contacts.Contacts.Any()) {
					return string.Empty;
				} else {
                    // Only the first contact found is used.
                    BankContactCollection.ContactRow contact = contacts.Contacts[0];
					if (contact.IsNameNull() || string.IsNullOrEmpty(contact.Name))
						return string.Empty;
					else
						return TextUtils.DeclinePhrase(contact.Name, Padezh.PrepositionalNoPreposition);
                }
			}
		}

		/// <summary>
		/// Получает строку с информацией об арбитражном управляющем.
		/// </summary>
		/// <param name="procedure">Объект с информацией о деле.</param>
		/// <returns>Строка с информацией об арбитражном управляющем.</returns>
        private static string GetManagerInfo(ManagerProcedureDataSet.ManagerProcedureRow procedure) {
            string managerName = procedure.IsManagerFullNameNull() ? string.Empty : procedure.ManagerFullName;
            if (string.IsNullOrEmpty(managerName))
                managerName = procedure.IsManagerNameNull() ? string.Empty : procedure.ManagerName;

            // When no name is known, only the bare title is printed; the title prefix is added
            // only if the name does not already contain it.
            if (string.IsNullOrEmpty(managerName))
                return StringTable.ManagerTitle();
            else
                return string.Format(StringTable.ManagerFormat(), managerName.IndexOf(StringTable.ManagerTitle()) == -1 ? StringTable.ManagerTitlePrefix() : string.Empty, managerName);
        }
		#endregion
		/// <summary>
		/// Возвращает текст с информацией о требованиях кредиторов.
		/// </summary>
		/// <param name="procedure">Объект с информацией о деле.</param>
		/// <param name="records">Информация о требованиях кредитора.</param>
		/// <returns>Текст с информацией о требованиях кредиторов.</returns>
		private static string BuildClaimsText(ManagerProcedureDataSet.ManagerProcedureRow procedure, IEnumerable<ProcedureRecord> records){
			StringBuilder text = new StringBuilder();
			ProcedureRecord first = records.FirstOrDefault();
			// The first record supplies the intro note, so an empty sequence throws here.
			text.AppendFormat(StringTable.ClaimsIntroFormat(), BuildRegistryIntro(procedure),AdjustFirstWord(first.GetNote()));
			var groups = records.GroupBy(record => record.GetQuantity());

			// With a single event type the claims go into one paragraph; otherwise a header is
			// followed by one paragraph per event type.
			if (groups.Count() == 1){
			string basis=GetBasisText(first,StringTable.NotSpecified());
			bool 
				hasDifferentBases = !records.All(record => GetBasisText(record,StringTable.NotSpecified()) == basis);

				text.AppendFormat(StringTable.SingleEventClaimsFormat(),DescribeClaims(records,hasDifferentBases));
			}
			else
			{
				text.Append(StringTable.MultipleEventsHeader());
				
				foreach (IGrouping<int, ProcedureRecord> group in groups){
				ProcedureRecord 
					groupFirst=group.FirstOrDefault();			
				string groupBasis=GetBasisText(groupFirst,StringTable.NotSpecified());
				bool 
					hasDifferentGroupBases = !group.All(record => GetBasisText(record,StringTable.NotSpecified()) == groupBasis);

					text.AppendFormat(StringTable.EventClaimsFormat(),DescribeClaims(group,hasDifferentGroupBases));
				}
			}

			return text.ToString();
		}

		/// <summary>
		/// Формирует строку определения о регистрации обязательств/требований в соответствии
		/// со способом формирования реестра.
		/// </summary>
		/// <returns></returns>
		private static string BuildRegistryIntro(ManagerProcedureDataSet.ManagerProcedureRow procedure) {
            RecordHelper.OwnershipType2 
				ownershipType = RecordHelper.FindAssetType(procedure.RegistryKindId, null);

			StringBuilder 
				text = new StringBuilder();
			// Repeated registries get a prefix and the repeated variant of every part of the
			// phrase.
			if(procedure.IsRepeated) {
				text.Append(StringTable.RepeatedRegistryPrefix());
			}
			// Ownership types not listed add nothing between the prefix and the ending.
			switch(ownershipType) {
				case RecordHelper.OwnershipType2.Private:
				case RecordHelper.OwnershipType2.Municipal:
					text.Append(procedure.IsRepeated ? StringTable.RegistryGroup1Repeated() : StringTable.RegistryGroup1());
					break;
				case RecordHelper.OwnershipType2.Secondary:
				case RecordHelper.OwnershipType2.Federal:
				case RecordHelper.OwnershipType2.Primary:
				case RecordHelper.OwnershipType2.Regional:
					text.Append(procedure.IsRepeated ? StringTable.RegistryGroup2Repeated() : StringTable.RegistryGroup2());
					break;
				case RecordHelper.OwnershipType2.Joint:
				case RecordHelper.OwnershipType2.Shared:
					text.Append(procedure.IsRepeated ? StringTable.RegistryGroup3Repeated() : StringTable.RegistryGroup3());
					break;
				case RecordHelper.OwnershipType2.Foreign:
				case RecordHelper.OwnershipType2.Mixed:
				case RecordHelper.OwnershipType2.Other:
					text.Append(procedure.IsRepeated ? StringTable.RegistryGroup4Repeated() : StringTable.RegistryGroup4());
					break;
			}
			text.Append(procedure.IsRepeated ? StringTable.RegistryEndingRepeated() : StringTable.RegistryEnding());
			return text.ToString();
		}

		/// <summary>
		/// Заменяет первое слово строки по словарю замен, если это необходимо.
		/// </summary>
		/// <param name="value">Исходная строка</param>
		/// <returns>Строка с замененным первым словом, если это необходимо</returns>
		private static string AdjustFirstWord(string value) {

			if(string.IsNullOrEmpty(value)) {
				return value;
			}

			string trimmed = value.Trim(), firstWord = trimmed.Split(' ').FirstOrDefault();

			if(string.IsNullOrEmpty(firstWord)) {
				return value;
			}

			Dictionary<string, string> replacements = new Dictionary<string, string> { { StringTable.FirstWord1(), StringTable.FirstWordReplacement1() }, { StringTable.FirstWord2(), StringTable.FirstWordReplacement2() },
																		{ StringTable.FirstWord3(), StringTable.FirstWordReplacement3() } };

			// The dictionary keys are matched against the lower-cased first word, while the
			// replacement is applied to the original word in the trimmed text; the untrimmed value
			// is returned when there is no match.
			return replacements.ContainsKey(firstWord.ToLower()) ? ReplaceFirst(trimmed, firstWord, replacements[firstWord.ToLower()]) : value;
		}

		/// <summary>
		/// Заменяет первое вхождение подстроки в строке на другое значение.
		/// </summary>
		/// <param name="value">Исходная строка.</param>
		/// <param name="pattern">Подстрока для поиска.</param>
		/// <param name="replacement">Новое значение.</param>
		private static string ReplaceFirst(string value, string pattern, string replacement) {
			// The word is used as a regular expression pattern, so metacharacters in it change
			// what is matched; only the first occurrence is replaced.
			Regex regex = new Regex(pattern);
			return regex.Replace(value, replacement, 1);	
		}

		#region Сообщения на сайте ЕФРСБ

		/// <summary>
		/// Возвращает информацию о результатах собрания кредиторов.
		/// </summary>
		/// <param name="eventType">Код типа собрания кредиторов.</param>
		/// <param name="isAlternative">Флаг собрания кредиторов проходившее в заочной форме.</param>
		/// <param name="decisionsNotTaken">Флаг неприятия решений по вопросам, указанным в пунктах 3 - 9 части 1 статьи 13 44-ФЗ.</param>
		/// <returns>Информация о результатах собрания кредиторов.</returns>
		private static string GetMeetingResultText (int eventType, bool isAlternative, bool decisionsNotTaken) {
			// Event type 10 uses the same text as a non-alternative type 3; unknown types produce
			// an empty string.
			if (eventType == 1 || eventType == 2 || eventType == 3 || eventType == 10) {
				StringBuilder meetingText = new StringBuilder();

				switch (eventType){
					case 1:
						meetingText.Append(StringTable.MeetingResult1());
						break;
					case 2:
						meetingText.Append(StringTable.MeetingResult2());
						break;
					case 3:
						meetingText.Append(isAlternative ? StringTable.MeetingResult3Alternative() : StringTable.MeetingResult3());
						break;
					case 10:
						meetingText.Append(StringTable.MeetingResult3());
						break;
				}

				meetingText.Append(StringTable.MeetingResultMiddle());
				meetingText.Append(decisionsNotTaken ? StringTable.MeetingDecisionsNotTaken() : StringTable.MeetingDecisionsTaken());

				return meetingText.ToString();
			}

			if (eventType == 41 || eventType == 42 || eventType == 43 || eventType == 44) {
				StringBuilder eventText = new StringBuilder();

				eventText.Append(decisionsNotTaken ? StringTable.EventResultNegative() : StringTable.EventResult());
				eventText.Append(StringTable.Event41Text());
				eventText.Append(decisionsNotTaken ? StringTable.EventEndingNegative() : StringTable.EventEnding());

				return eventText.ToString();
			}

			if (eventType == 50) {
				StringBuilder otherText = new StringBuilder();

				otherText.Append(decisionsNotTaken ? StringTable.EventResultNegative() : StringTable.EventResult());
				otherText.Append(StringTable.Event50Text());
				otherText.Append(decisionsNotTaken ? StringTable.EventEndingNegative() : StringTable.EventEnding());

				return otherText.ToString();
			}

			return string.Empty;
		}

		#endregion

		/// <summary>
		/// Возвращает строку с информацией о кредиторе.
		/// </summary>
		/// <param name="record">Информация о кредиторе и его требовании.</param>
		/// <returns>Строка с информацией о кредиторе.</returns>
		private static string DescribeCreditor (ProcedureRecord record) {
			System.Text.StringBuilder 
				text = new System.Text.StringBuilder();
            string name;
			// Persons are printed with the declined full name in the genitive case, and other
			// creditors with the short name, falling back to the full name.
			if (record.Status.ContactKindId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)) {
				name = TextUtils.FormatPersonName(record.Status.IsLastNameNull() ? string.Empty : record.Status.LastName, record.Status.IsFirstNameNull() ? string.Empty : record.Status.FirstName, record.Status.IsNameNull() ? string.Empty : record.Status.Name);
				name = TitleDeclensionFormatter.Decline(name, Padezh.Genitive, !record.Status.IsMale);
			} else {
				name = record.Status.IsShortNameNull()?string.Empty:record.Status.ShortName;
				if(string.IsNullOrEmpty(name)) {
					name = record.Status.IsNameNull()?string.Empty:record.Status.Name;
				}
			}
			text.Append(name);
			text.Append(StringTable.CreditorNameSeparator());
			// A missing or empty INN prints a placeholder text, while the OGRN is left out
			// entirely when absent.
			text.AppendFormat(StringTable.CreditorInnFormat(), record.Status.IsInnNull() || string.IsNullOrEmpty(record.Status.Inn)?StringTable.InnNotSpecified() : record.Status.Inn);
			if (!record.Status.IsOgrnNull() && !string.IsNullOrEmpty(record.Status.Ogrn))
				text.AppendFormat(StringTable.CreditorOgrnFormat(), record.Status.Ogrn);
			text.Append(StringTable.CreditorInfoEnd());
			return text.ToString();
		}

		/// <summary>
		/// Возвращает информацию о кредиторе и его заявленных требованиях.
		/// </summary>
		/// <param name="records">Информация о кредиторе и его требованиях.</param>
		/// <param name="showBasis">Признак вывода основания по каждому требованию</param>
		/// <returns>Строка с информацией о кредиторе и его заявленных требованиях.</returns>
		private static string DescribeClaims(IEnumerable<ProcedureRecord> records, bool showBasis) {
			StringBuilder 
				text = new StringBuilder();
			bool 
				isSingle = records.Count() == 1;
			ProcedureRecord 
				first = records.FirstOrDefault();
			string 
				basis =GetBasisText(first,StringTable.NotSpecified());

			// The isSingle flag is passed as the decisions-not-taken argument, so a single claim
			// selects the negative wording.
			text.AppendFormat(StringTable.ClaimEventFormat(), GetMeetingResultText(first.GetQuantity(),first.IsLocked,isSingle));
			text.Append(DescribeCreditor(first));
			if (isSingle) {
				text.AppendFormat(StringTable.SingleClaimAmountFormat(), first.GetTotal());
				text.AppendFormat(StringTable.SingleClaimBasisFormat(), basis);
			} else {
				// Several claims print their total and a list; the common basis is printed after
				// the list only when bases do not differ.
				text.AppendFormat(StringTable.TotalClaimAmountFormat(), records.Sum(record => record.GetTotal()));
				text.AppendFormat(StringTable.ClaimListFormat(), DescribeClaimList(records, showBasis));
				if(!showBasis)
					text.AppendFormat(StringTable.ClaimsBasisFormat(), basis);
			}

			return text.ToString();
		}

		/// <summary>
		 /// Получает перечень требований кредитора.
		 /// </summary>
		 /// <param name="records">Информация о требованиях.</param>
		 /// <param name="showBasis">Признак вывода основания требования.</param>
		 /// <returns>Перечень требований кредитора.</returns>
		private static string DescribeClaimList(IEnumerable<ProcedureRecord> records, bool showBasis = false) {
			StringBuilder text = new StringBuilder();

			foreach (ProcedureRecord record in records) {
                // The separator goes before every item except the first.
                if (text.Length > 0) {
					text.Append(StringTable.LocalText487());
				}
				text.Append(DescribeClaim(record, showBasis));
			}

			return text.ToString();
		}

		/// <summary>
		/// Получает информацию о требовании.
		/// </summary>
		/// <param name="record">Информация о требовании.</param>
		/// <param name="showBasis">Признак вывода основания требования.</param>
		/// <returns>Информация о требовании.</returns>
		private static string DescribeClaim(ProcedureRecord record, bool showBasis = false) {
			StringBuilder text = new StringBuilder();
			text.AppendFormat(StringTable.ClaimAmountFormat(), record.GetTotal(), record.GetSummary());

			if (showBasis)
				text.AppendFormat(StringTable.ClaimBasisFormat(), GetBasisText(record,StringTable.NotSpecified()));

			return text.ToString();
		}

		/// <summary>
		/// Возвращает основание возникновения требования без завершающего знака.
		/// </summary>
		/// <param name="record">Информация о кредиторе и его требовании.</param>
		/// <param name="defaultText">Текст, если основание не указано.</param>
		private static string GetBasisText(ProcedureRecord record, string defaultText = "") {
			string basis = defaultText;

			if (!string.IsNullOrEmpty(record.GetCode())) {
				basis = record.GetCode();
			}
			// A trailing terminal punctuation mark is removed so the template can add its own; an
			// empty default stays empty.
			if (!string.IsNullOrEmpty(basis) && basis.Substring(basis.Length - 1, 1) == StringTable.TerminalPunctuation()) {
				basis = basis.Substring(0, basis.Length - 1);
			}

			return basis;
		}

		/// <summary>
		/// Определяем, что тип кредитора - уполномоченный орган
		/// </summary>
		/// <param name="creditorTypes">Типы кредиторов</param>
		/// <param name="code">Код типа кредитора</param>
		/// <returns></returns>
		private static bool IsAuthorizedBody(ProcedureDataSet.ManagerList creditorTypes, string code) {
            // An empty code or a code not in the type list counts as not an authorized body.
            if (string.IsNullOrEmpty(code)) return false;
            ProcedureDataSet.ManagerEntry creditorType = creditorTypes.FirstOrDefault(entry => entry.Code == code);
			if (creditorType == null) return false;
			return creditorType.IsAuthorizedBody;
		}

		#endregion

		#region Кредиторы: компоновка наборов данных сообщений ЕФРСБ

		/// <summary>
		/// Компонует наборы данных с информацией о кредиторе и его требованиях в соответствии со структурой шаблона ЕФРСБ.
		/// </summary>
		/// <param name="records">Список информации о требованиях кредиторов без группировки по кредитору.</param>
		internal static IEnumerable<CreditorClaimSet> BuildClaimGroups (IEnumerable<ProcedureRecord> records){
		// The contractor is taken from the first record only, so the input is expected to hold the
		// claims of a single creditor; an empty sequence throws a NullReferenceException here.
		IndividualContractor 
			contractor = new IndividualContractor(records.FirstOrDefault().Status);
		var 
			groups = records.GroupBy(record => record.GetQuantity());
		List<CreditorClaimSet> 
			claimSets = new List<CreditorClaimSet>();
		ProcedureDataSet.ManagerList 
			creditorTypes = CreditorTableAccess.LoadAllCreditors().CreditorTypes;
			
			foreach(IGrouping<int, ProcedureRecord> group in groups) {
			CreditorClaimSet 
				claimSet = new CreditorClaimSet();
			ProcedureRecord
				first=group.FirstOrDefault();
			claimSet.CreatedAt=first.GetCreatedAt();
			claimSet.SetContractor(contractor);
    claimSet.OutstandingAmount = SumOutstandingClaims(group, creditorTypes);
    claimSet.IncludedAmount = SumIncludedClaims(group, creditorTypes);
			claimSet.SetBasis(JoinBases(group));
			// The individual flag is set only for event type 2 and a physical-person contractor.
			claimSet.SetIsIndividual(first.GetQuantity()==2 && claimSet.GetContractor().IsPhysical);
					claimSet.ResultKind = GetResultKind(first.GetQuantity(), first.IsLocked);
					claimSet.Repayment= GetRepaymentState (group, first.GetQuantity());
					// RepaidAmount is set only for a partly repaid group; in every other state it
					// keeps its default.
					if(claimSet.Repayment == RepaymentState.PartlyRepaid) {
                        claimSet.RepaidAmount = SumRepaidClaims(group);
					}
					claimSet.ClaimedAmount = SumClaimedAmounts(group);
	claimSets.Add(claimSet);
	}

	return claimSets;
}

	/// <summary>
	/// Расчитывает сумму требований, не погашенных в ходе наблюдения.
	/// </summary>
	/// <param name="records">Список информации о требованиях кредиторов.</param>
	/// <param name="creditorTypes">Типы кредиторов.</param>
	/// <returns></returns>
		private static decimal SumOutstandingClaims(IEnumerable<ProcedureRecord> records, ProcedureDataSet.ManagerList creditorTypes) {
			decimal total;
			total = 0;
			foreach (ProcedureRecord record in records) {
				if (record.GetSequence() != 3 && record.GetSequence() != 4) {
					// For event types 3, 10, 41 and 50, a claim with sequence 1 whose creditor
					// type code (GetSummary) marks an authorized body is left out of the
					// outstanding sum; sequences 3 and 4 are never counted.
					if ((record.GetQuantity() == 3 || record.GetQuantity() == 10 || record.GetQuantity()==41 || record.GetQuantity()==50) && record.GetSequence() == 1 && IsAuthorizedBody(creditorTypes,record.GetSummary())) {
						continue;
					} else {
						total += record.GetTotal();
					}
				}
				
			}
			return total;
		}

		/// <summary>
		/// Расчитывает сумму требований, включенных в реестр.
		/// </summary>
		/// <param name="records">Список информации о требованиях кредиторов.</param>
		/// <param name="creditorTypes">Типы кредиторов.</param>
		/// <returns></returns>
		private static decimal SumIncludedClaims(IEnumerable<ProcedureRecord> records, ProcedureDataSet.ManagerList creditorTypes) {
			decimal total;
			total = 0;
			foreach (ProcedureRecord record in records) {
				// Only event types other than 1 and 2 contribute, and sequences 0 and 2 are
				// skipped; of sequence 1 claims, only those of an authorized body are added.
				if (record.GetQuantity() != 1 && record.GetQuantity() != 2 && record.GetSequence() != 2 && record.GetSequence() != 0) {
					// Example: sequence 1 claims of 100 from an authorized body and 50 from
					// another creditor type give an included sum of 100.
					if (record.GetSequence() == 1 && !IsAuthorizedBody(creditorTypes, record.GetSummary())) {
						continue;
					} else {
						total += record.GetTotal();
					}
				}				
			}
			return total;
		}

		/// <summary>
		/// Формирует строку с описанием основания возникновения требований.
		/// </summary>
		/// <param name="records">Список требований.</param>
		/// <returns></returns>
		private static string JoinBases(IEnumerable<ProcedureRecord> records) {
			List<string> 
				bases = new List<string>();
			StringBuilder 
				text = new StringBuilder();

			foreach(ProcedureRecord record in records)
				if(!bases.Contains(record.GetCode()) && !string.IsNullOrEmpty(record.GetCode())) {
					if(text.Length > 0) {
						text.Append(StringTable.LocalText487());
					}
					text.Append(record.GetCode());
					bases.Add(record.GetCode());
				}
			return text.ToString();
		}

		/// <summary>
		/// Формирует информацию о виде мероприятия.
		/// </summary>
		/// <param name="eventType">Тип мероприятия.</param>
		/// <param name="isAlternative">
		/// Признак альтернативной формы мероприятия.
		/// </param>
		/// <returns></returns>
		private static MeetingResultKind GetResultKind (int eventType, bool isAlternative) {
			switch (eventType){
				case 1:
					return MeetingResultKind.Event1;
				case 2:
					return MeetingResultKind.Event2;
				case 3:
					return !isAlternative ? MeetingResultKind.Event3 : MeetingResultKind.Event3Alternative;
				case 10:
					return MeetingResultKind.Event3;
				case 41:
				case 42:
				case 43:
				case 44:
					return MeetingResultKind.Event41;
				case 50:
					return MeetingResultKind.Event50;
				default:
					return MeetingResultKind.None;
			}
		}

		/// <summary>
		 /// Формирует информацию о типе требований.
		 /// </summary>
		 /// <param name="records">Список требований.</param>
		 /// <param name="eventType">Тип мероприятия.</param>
		 /// <returns></returns>
		private static RepaymentState GetRepaymentState (IEnumerable<ProcedureRecord> records, int eventType){
			switch (eventType){
				case 1:
				case 2:
					return RepaymentState.NotRepaid;
				case 3:
				case 10:
				case 41:
				case 42:
				case 43:
				case 44:
				case 50:
					bool 
						hasRepaid = records.Any(record => record.GetSequence() == 1),
						hasOther = records.Any(record => record.GetSequence() != 1);

					// Sequence 1 marks a repaid claim: only sequence 1 gives Repaid, a mix gives
					// PartlyRepaid, none gives NotRepaid, and an empty group gives None.
					return hasRepaid && hasOther ? RepaymentState.PartlyRepaid : hasRepaid ? RepaymentState.Repaid : !hasRepaid && hasOther ? RepaymentState.NotRepaid : RepaymentState.None;
				default:
					return RepaymentState.None;
			}
		}

		/// <summary>
		 /// Формирует информацию о сумме требований, погашенных в ходе наблюдения.
		 /// </summary>
		 /// <param name="records">Список требований.</param>
		private static decimal SumRepaidClaims (IEnumerable<ProcedureRecord> records) {
			decimal total;
			total =0;

			foreach (ProcedureRecord record in records.Where(item => item.GetSequence() == 1)) {
				total += record.GetTotal();
			}

			return total;
		}

		/// <summary>
		 /// Формирует информацию о размере заявленных требований.
		 /// </summary>
		 /// <param name="records">Список требований.</param>
		private static decimal SumClaimedAmounts (IEnumerable<ProcedureRecord> records) {
			decimal total;
			total=0;

			foreach (ProcedureRecord record in records) {
				// The claimed amount entered on the claim (GetDiscount) takes priority; when it is
				// absent the included amount is used instead, as the dialog footnote tells the
				// user.
				if (record.GetDiscount().HasValue) {
					// Example: claims with a claimed amount of 120 and of none with a total of 80
					// give 200.
					total += record.GetDiscount().Value;
				} else {
					total += record.GetTotal();
				}
			}

			return total;
		}

		/// <summary>
        /// Создает текст сообщения в ЕФРСБ
        /// </summary>
        /// <param name="settings">Настройки сообщения ЕФРСБ</param>
        /// <param name="procedure">Информация о деле</param>
        /// <param name="meeting">Информация о собрании кредиторов</param>
        /// <param name="records">Список кредиторов</param>
        /// <returns></returns>
        public static string BuildMessageText(EfrsbMessageSettingsInfo settings, ManagerProcedureDataSet.ManagerProcedureRow procedure, ManagerDataSet.ManagerRow meeting, IEnumerable<ProcedureRecord> records) {
			StringBuilder 
				messageText = new StringBuilder();
			messageText.Append(ProcedureMessageBuilder.BuildMessageById(settings, procedure.IdentifierValue4, procedure.DebtorId, procedure.ProcedureId, true));
			messageText.AppendLine().AppendLine();
			messageText.Append(BuildClaimsText(procedure, records));
			messageText.AppendLine().AppendLine();
			messageText.Append(BuildMeetingDetails(procedure, meeting));
			// The next hearing block is added only when the settings ask for it.
			if (settings.ShowDateNextCourtHearing) {
				messageText.AppendLine().AppendLine();
				messageText.Append(MessageTextFormatter.BuildDecreeText(procedure, null));
			}

			return messageText.ToString();
		}

		/// <summary>
		/// Отображает сообщение при обнаружении существенных расхождений в
		/// указании суммы требований.
		/// </summary>
		/// <param name="records">Список требований.</param>
		/// <param name="creditor">Картотека контактов</param>
		/// <param name="caseId">Код дела</param>
		/// <param name="debtorId">Код должника</param>
		/// <param name="owner">Родительское окно для сообщения</param>
		/// <returns>
		/// True - формирование/печать продолжается, False - в противном случае.
		/// </returns>
		public static bool ConfirmSend (IEnumerable<ProcedureRecord> records, CreditorRegistryDataSet.CreditorRegistryRow creditor, Guid caseId, Guid debtorId, IWin32Window owner = null) {
			StringBuilder 
				warning = new StringBuilder();

			bool 
				hasMissingClaimedAmounts=records.Any(record => !record.GetDiscount().HasValue);
			if(hasMissingClaimedAmounts) {
				warning.AppendLine(StringTable.AmountWarningHeader());
				warning.AppendLine(StringTable.MissingClaimedAmountWarning());
			}

			// The existence query is run without the claim date and text parameters, so it checks
			// the whole case and debtor rather than this creditor's date; a database error is
			// logged and treated as no claims.
			if(HasClaims(creditor, caseId, debtorId)) {
				// The header is added only once, whichever of the two warnings comes first.
				if (warning.Length == 0) {
					warning.AppendLine(StringTable.AmountWarningHeader());
				}
				warning.AppendLine(StringTable.RejectedClaimsWarning());
			}

			if (warning.Length > 0) {
				// The footnotes explain the asterisk, so they are added only when the
				// missing-amount line is present.
				if (hasMissingClaimedAmounts) {
					warning.AppendLine();
					warning.AppendLine(StringTable.ClaimedAmountFootnote());
					warning.AppendLine(StringTable.IncludedAmountFootnote());
				}
				return AskToContinue (warning.ToString(), owner);
			}

			return true;
		}

		/// <summary>
		/// Выводит в сообщении информацию о расхождениях.
		/// </summary>
		/// <param name="message">Текст сообщения.</param>
		/// <param name="owner">Родительское окно для сообщения</param>
		/// <returns>
		/// True - формирование/печать продолжается, False - в противном случае.
		/// </returns>
		private static bool AskToContinue (string message, IWin32Window owner = null) {
			using(CustomMessageDialog dialog = new CustomMessageDialog(Application.ProductName, message, StringTable.ConfirmButtonText(),
			                  StringTable.CachedString792(), SystemIcons.Question, 760, 0,
			                  false, true)) {
				dialog.ShowDialog(owner);
				// Any result other than the second button, including closing the dialog, counts as
				// continuing.
				return dialog.Result () != CustomMessageDialog.CustomButton.SecondButton;
			}
		}

		#endregion

		#endregion
	}
}
