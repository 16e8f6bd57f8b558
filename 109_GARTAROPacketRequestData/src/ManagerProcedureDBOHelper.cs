/*
 * Turns one row of a data reader into a ManagerProcedureDBModel, then derives the case forms of
 * its court, act, procedure and title texts. GetManagerProcedureCommonInfo walks every column of
 * the current row and stores most values directly, with dates formatted as dd.MM.yyyy strings. The
 * finish, extension and session dates and the court address parts are held in locals and combined
 * only after the loop. FillManagerProcedureDeclension must run after parsing. It turns the stored
 * short act codes into DocumentOnInproductionProcedure values and declines texts through the given
 * decliner, with later acts reusing the results of earlier ones.
 */
using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerProcedure;
using GARTARO.PacketRequest.Data.DBModel;

namespace GARTARO.PacketRequest.Data {
	internal static class ManagerProcedureDBOHelper {
		/// <summary>
		/// Распарсить ридер и создать объект типа ManagerProcedureDBModel
		/// </summary>
		/// <param name="reader">ридер</param>
		internal static ManagerProcedureDBModel GetManagerProcedureCommonInfo(this IDataReader reader) {
			// Шапка
			var manProcInfo = new ManagerProcedureDBModel();

			// Все что связано с датой
			DateTime? procFinishDate = null,
					  procAddFinishDate = null,
					  onSessionDate = null;

			// Все что свзано с адресом канцелярии
			var manProcCourtAddressColsValues = new List<string>();

			// As in the manager parser, only the current row is read and names are matched exactly
			// and case-sensitively. Unknown columns are ignored, and a conversion failure is
			// rethrown with the column name.
			for (int i = 0; i < reader.FieldCount; i++) {
				var colName = reader.GetName(i);

				try {
					switch (colName) {
						#region Основные данные
						// 2. Основные данные
						// ------------------------------------
						// 2.1. Управляющий
						// ------------------------------------
						//  UUID Управляющего
						case "manager_id":
							manProcInfo.ManagerId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
							break;
						// 2.2. Процедура
						// ------------------------------------
						//  UUID Процедуры
						case "procedure_id":
							manProcInfo.ProcedureId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
							break;
						//  UUID должника
						case "debtor_id":
							manProcInfo.DebtorId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
							break;
						//  UUID "Событий с управляющим"
						case "manproc_id":
							manProcInfo.ManProcId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
							break;
						//  Дата обращения
						case "declaration_date":
							// Dates that go straight to text are formatted as day.month.year with
							// a four-digit year. A null gives an empty string, not null.
							manProcInfo.DeclarationDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						// № определения о принятии вцелом
						case "verdict_id":
							manProcInfo.CourtActNumber = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						#endregion

						#region Данные об управляющем
						// 3. Данные об управляющем
						// 3.1. Основная информация
						// ------------------------------------
						// Вид акта о введении процедуры
						case "beginFoundation":
						// Both spellings are listed because the match is case-sensitive. Whichever
						// spelling the query returns is read as a short, with null giving 0.
						case "beginfoundation":
							manProcInfo.BeginFoundation = reader.IsDBNull(i) ? (short)0 : reader.GetInt16(i);
							break;
						//  Суд, который вводит процедуру
						case "begin_foundation_court":
							manProcInfo.BeginFoundationCourtName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Дата введения процедуры
						case "procedure_start":
							// The start date is kept twice: as formatted text in the start-act
							// block and as a nullable DateTime in StartDate.
							manProcInfo.StartProcedureInfo.FoundationDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							manProcInfo.StartDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
							break;
						//  Дата решения о введении
						case "proc_start_resolute":
							manProcInfo.StartProcedureInfo.ResoluteDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						// 3.2. Основная информация
						// ------------------------------------
						// Вид акта о назначении
						case "appointFoundation":
						case "appointfoundation":
							manProcInfo.AppointFoundation = reader.IsDBNull(i) ? (short)0 : reader.GetInt16(i);
							break;
						// Суд, который назначает
						case "appoint_foundation_court":
							manProcInfo.AppointFoundationCourtName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						// Дата назначения
						case "assigned_manager_date":
							manProcInfo.AssigneeManagerInfo.FoundationDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						// Дата решения о назначении
						case "assigned_manager_resolute":
							manProcInfo.AssigneeManagerInfo.ResoluteDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						// 3.3. Основная информация
						// ------------------------------------
						// Вид акта об освобождении
						case "deceased_foundation":
							// Unlike the begin and appoint codes, which accept two spellings, this
							// code is matched only under this lower-case underscore name.
							manProcInfo.DeceasedFoundation = reader.IsDBNull(i) ? (short)0 : reader.GetInt16(i);
							break;
						// Суд, который освобождает
						case "deceased_foundation_court":
							manProcInfo.DeceasedFoundationCourtName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						// Дата освобождения
						case "deceased_foundation_date":
							manProcInfo.DeceasedInfo.FoundationDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						// Дата решения об освобождении
						case "deceased_resolution_date":
							manProcInfo.DeceasedInfo.ResoluteDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						#endregion

						#region Процедура
						// 4. Процедура
						// -----------------------------
						// 4.1. Общие сведения
						// -----------------------------
						// Дата завершения 
						case "procedure_finish":
							// These dates are held in locals rather than written to the model, so
							// EndDate and the session fields are decided only after every column
							// has been seen, whatever their order in the row.
							procFinishDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
							break;
						// Дата продления процедуры
						case "procedure_continue":
							procAddFinishDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
							break;
						// Дата след. СЗ
						case "next_session_date":
							onSessionDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
							break;
						// Дата закрытия реестра
						case "registryclose_date":
							manProcInfo.RegistryCloseDate = reader.IsDBNull(i) ? string.Empty : reader.GetDateTime(i).ToString("dd.MM.yyyy");
							break;
						//  Наименование суда
						case "court_name":
							manProcInfo.CourtName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Адрес канцелярии суда (индекс, город, улица)
						case "court_index":
						case "court_region":
						case "court_city":
						case "court_address":
							// Each of the four court address columns appends its non-empty text to
							// a list in the order the columns appear in the row, not in the order
							// of these case labels. Nulls and empty strings are skipped.
							var adrColTempVal = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							if (!string.IsNullOrEmpty(adrColTempVal))
								manProcCourtAddressColsValues.Add(adrColTempVal);
							break;
						//  Вид процедуры
						case "procedure_type_name":
							manProcInfo.ProcedureType = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Должность управляющего по сроку ИАПУ
						case "managertitle":
							manProcInfo.ManagerTitle = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Признак "ио" управляющего
						case "is_iomanager":
							manProcInfo.IsIOManager = !reader.IsDBNull(i) && reader.GetBoolean(i);
							break;
						// Id Определения о выборе сроа по ИАПУ
						case "open_proc_court_doc_id":
							// This identifier is kept as a nullable GUID, so a null column stays
							// null instead of becoming Guid.Empty as the other identifiers do.
							manProcInfo.OpenProcedureDocCopyId = reader.IsDBNull(i) ? (Guid?)null : reader.GetGuid(i);
							break;
						//  Маска документов "исх. почта"
						case "mask_mail_out":
							manProcInfo.MailOutMask = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;

						//  Эл. почта управляющего в процедуре
						case "manager_email":
							manProcInfo.ManagerEmail = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
							#endregion
					}
				}
				catch (Exception excAll) {
					throw new Exception("Ошибка при обработке поля \"" + colName + "\": " + excAll.Message, excAll);
				}
			}

			// An extension date, when present, overrides the finish date, and with neither date
			// EndDate is empty. For example, a null procedure_finish with a set procedure_continue
			// still yields the formatted extension date.
			manProcInfo.EndDate = procFinishDate.HasValue ? procFinishDate.Value.ToString("dd.MM.yyyy") : string.Empty;
			if (procAddFinishDate.HasValue)
				manProcInfo.EndDate = procAddFinishDate.Value.ToString("dd.MM.yyyy");

			// Date and 24-hour time come from the same next-session value, so both are empty or
			// both are filled.
			manProcInfo.SessionDate = onSessionDate.HasValue ? onSessionDate.Value.ToString("dd.MM.yyyy") : string.Empty;
			manProcInfo.SessionTime = onSessionDate.HasValue ? onSessionDate.Value.ToString("HH:mm") : string.Empty;

			// The parts are joined with a comma and a space, so "A" and "B" give "A, B". With no
			// non-empty part, the address is an empty string.
			manProcInfo.CourtAddress = string.Join(", ", manProcCourtAddressColsValues);

			return manProcInfo;
		}

		/// <summary>
		/// Заполнить поля склонений для объекта типа ManagerProcedureDBModel
		/// </summary>
		/// <param name="manProcInfo"></param>
		/// <param name="decliner"></param>
		internal static void FillManagerProcedureDeclension(this ManagerProcedureDBModel manProcInfo, NameDeclension.Core.Interfaces.IDecliner<Declension<string>> decliner) {
			// 2.3. Наименование суда
			manProcInfo.CourtNameDeclension = decliner.GetDeclension(manProcInfo.CourtName);

			// 3. Данные об управляющем
			// Вид акта
			manProcInfo.StartProcedureInfo.FoundationType = (DocumentOnInproductionProcedure)manProcInfo.BeginFoundation;
			// Склонения вида акта
			manProcInfo.StartProcedureInfo.FoundationTypeDeclension = decliner.GetDeclension(manProcInfo.StartProcedureInfo.FoundationType.GetText(true));
			// Наименование суда
			manProcInfo.StartProcedureInfo.CourtNameDeclension = manProcInfo.CourtNameDeclension;
			// Если явно указан суд, который ввел процедуру => берем его
			if (manProcInfo.StartProcedureInfo.FoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition)
				manProcInfo.StartProcedureInfo.CourtNameDeclension = decliner.GetDeclension(manProcInfo.BeginFoundationCourtName);

			// Вид акта
			manProcInfo.AssigneeManagerInfo.FoundationType = (DocumentOnInproductionProcedure)manProcInfo.AppointFoundation;
			// Aforemention makes the appointment act reuse both the type and court declensions
			// already computed for the start act, so the start block above must run first.
			// Otherwise the act text is declined on its own. The court is the explicitly named
			// appointing court only for Definition, and every other type falls back to the case
			// court declension.
			if (manProcInfo.AssigneeManagerInfo.FoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention) {
				manProcInfo.AssigneeManagerInfo.FoundationTypeDeclension = manProcInfo.StartProcedureInfo.FoundationTypeDeclension;
				manProcInfo.AssigneeManagerInfo.CourtNameDeclension = manProcInfo.StartProcedureInfo.CourtNameDeclension;
			}
			else {
				manProcInfo.AssigneeManagerInfo.FoundationTypeDeclension = decliner.GetDeclension(manProcInfo.AssigneeManagerInfo.FoundationType.GetText(true));
				// Если явно указан суд, который назначил => берем его
				if (manProcInfo.AssigneeManagerInfo.FoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition)
					manProcInfo.AssigneeManagerInfo.CourtNameDeclension = decliner.GetDeclension(manProcInfo.AppointFoundationCourtName);
				// Если суд текущий, берем склонения выведленные для набора данных
				else
					manProcInfo.AssigneeManagerInfo.CourtNameDeclension = manProcInfo.CourtNameDeclension;
			}

			// The release act code is converted the same way. Its Aforemention branch copies from
			// the appointment block, which may itself hold values copied from the start block, so
			// the blocks must stay in start, appointment, release order.
			manProcInfo.DeceasedInfo.FoundationType = (DocumentOnInproductionProcedure)manProcInfo.DeceasedFoundation;
			// Aforemention (-1) is compared after casting the stored short; a null column read as 0
			// gives Solution, not Aforemention.
			if (manProcInfo.DeceasedInfo.FoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention) {
				manProcInfo.DeceasedInfo.FoundationTypeDeclension = manProcInfo.AssigneeManagerInfo.FoundationTypeDeclension;
				manProcInfo.DeceasedInfo.CourtNameDeclension = manProcInfo.AssigneeManagerInfo.CourtNameDeclension;
			}
			else {
				manProcInfo.DeceasedInfo.FoundationTypeDeclension = decliner.GetDeclension(manProcInfo.DeceasedInfo.FoundationType.GetText(true));
				// Если явно указан суд, который освободил => берем его
				if (manProcInfo.DeceasedInfo.FoundationType == OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition)
					manProcInfo.DeceasedInfo.CourtNameDeclension = decliner.GetDeclension(manProcInfo.DeceasedFoundationCourtName);
				// Если суд текущий, берем склонения выведленные для набора данных
				else
					manProcInfo.DeceasedInfo.CourtNameDeclension = manProcInfo.CourtNameDeclension;
			}

			// 4. Данные процедуры
			// Тип процедуры
			manProcInfo.ProcedureTypeDeclension = decliner.GetDeclension(manProcInfo.ProcedureType);

			// Должность управляющего
			manProcInfo.ManagerTitlesWithOutIO = decliner.GetDeclension(manProcInfo.ManagerTitle); 

			// For an acting manager, the decliner receives the whole phrase "Исполняющий
			// обязанности" plus the lower-cased genitive of the title, so the title part stays in
			// genitive while the phrase is declined. Otherwise ManagerTitles is the plain title
			// declension. Genitive must be non-null when IsIOManager is set, since ToLower is
			// called on it. The short form below is not declined: for an acting manager every case
			// holds the same "И.о." plus genitive string, and otherwise each case is copied from
			// the plain title declension.
			manProcInfo.ManagerTitles = manProcInfo.IsIOManager ? 
				decliner.GetDeclension($"Исполняющий обязанности {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}") : 
				manProcInfo.ManagerTitlesWithOutIO;

			// Должность управляющего сокращенная
			manProcInfo.ShortManagerTitles = new Declension<string>() {
				Nominative = manProcInfo.IsIOManager
					? $"И.о. {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}"
					: manProcInfo.ManagerTitlesWithOutIO.Nominative,
				Genitive = manProcInfo.IsIOManager
					? $"И.о. {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}"
					: manProcInfo.ManagerTitlesWithOutIO.Genitive,
				Dative = manProcInfo.IsIOManager
					? $"И.о. {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}"
					: manProcInfo.ManagerTitlesWithOutIO.Dative,
				Accusative = manProcInfo.IsIOManager
					? $"И.о. {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}"
					: manProcInfo.ManagerTitlesWithOutIO.Accusative,
				Ablative = manProcInfo.IsIOManager
					? $"И.о. {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}"
					: manProcInfo.ManagerTitlesWithOutIO.Ablative,
				Prepositional = manProcInfo.IsIOManager
					? $"И.о. {manProcInfo.ManagerTitlesWithOutIO.Genitive.ToLower()}"
					: manProcInfo.ManagerTitlesWithOutIO.Prepositional,
			};
		}
	}
}
