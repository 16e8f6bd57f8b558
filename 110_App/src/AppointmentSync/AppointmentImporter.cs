/*
 * Turns bankruptcy-register messages (ЕФРСБ) into calendar appointments for one user and one
 * procedure: trades through GetTradeAppointments and meetings through GetMeetingAppointments. Each
 * public method opens one ReadCommitted transaction and passes it to every helper. Inside it, the
 * method loads the unprocessed message ids with the given names, drops those already referenced by
 * an existing appointment's RefID, builds an appointment per remaining message, saves the
 * appointments and marks the messages processed. Any failure rolls the transaction back and is
 * rethrown as DataAccessException, so saved appointments and processed flags are committed
 * together or not at all.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using GARTARO.Domain;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Efrsb;

namespace AppointmentSync
{
    /// <summary>
    /// Создание назначений по сообщениям ЕФРСБ
    /// </summary>
    [ComVisible(true)]
    public class AppointmentImporter
    {
        /// <summary>
        /// Type codes written into Appointment.Type. The same codes select which existing
        /// appointments count when checking whether a message already has an appointment.
        /// </summary>
        private const int ТипТорги = 24;
        private const int ТипСобраниеКредиторов = 25;
        private const int ТипКомитетКредиторов = 26;
        private const int ТипСобраниеРаботников = 27;
        private const int ТипСобраниеУчастниковСтроительства = 28;

        /// <summary>
        /// Создает назначения на торги на основе данных из ФРСБ
        /// </summary>
        public static List<Appointment> GetTradeAppointments(Guid ИД_Процедуры, Guid ИД_Пользователя)
        {
            IDbTransaction УчетнаяТранзакция = null;
            try
            {
                // Every query and write below runs in this one transaction, so the duplicate
                // check, the inserts and the processed flags see one consistent state.
                УчетнаяТранзакция = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                //Получение ИД необработанных сообщений о торгах
                List<int> ИД_СообщенийБезНазначений = ИД_СообщенийБезНазначениейНаТорги(ИД_Пользователя, new string[] { StringTable.TradeMessageName() }, УчетнаяТранзакция);
                //Если нет сообщений по которым не были созданы назначения, то выходим
                if (ИД_СообщенийБезНазначений.Count == 0)
                {
                    // Nothing has been written yet, so rolling back only closes the transaction.
                    // The caller gets an empty list, not null.
                    УчетнаяТранзакция.Rollback();
                    return new List<Appointment>();
                }
                //Получение данных процедуры
                ManagerProcedureDataSet Процедуры = ProcedureService.LoadByIdentifierInTransaction(ИД_Процедуры, УчетнаяТранзакция);
                // With no procedure row there is no case number or debtor to attach, so the method
                // stops without creating anything.
                if (Процедуры.ManagerProcedure.Count == 0)
                {
                    УчетнаяТранзакция.Rollback();
                    return new List<Appointment>();
                }
                // Only the first row is used. The lookup is by identifier and is expected to
                // return at most one row.
                var Процедура = Процедуры.ManagerProcedure[0];
                //Получение данных должника
                DebtorTable Должники = DebtorRepository.LoadDebtorInTransaction(Процедура.DebtorId, УчетнаяТранзакция);
                // Without a debtor row, the display name and DebtorID needed for every appointment
                // are missing, so the method stops.
                if (Должники.Debtor.Count == 0)
                {
                    УчетнаяТранзакция.Rollback();
                    return new List<Appointment>();
                }
                var Должник = Должники.Debtor[0];
                //Отбор сообщений, по которым еще нет назначений
                List<int> ИД_СообщенийДляСозданияНазначений = ОтборСообщенийБезНазначений(ПереводНаименованиеВечВидИД(ИД_Пользователя, new int[] { ТипТорги }, УчетнаяТранзакция), ИД_СообщенийБезНазначений);
                //Получение данных по сообщениям и создание назначений
                List<Appointment> Назначения = new List<Appointment>();
                foreach (var item in ИД_СообщенийДляСозданияНазначений)
                {
                    TradeInfo очередной_Торг = EfrsbMessageStore.LoadTradeInfo(item, УчетнаяТранзакция);
                    // A missing record or an unset TradeDate (DateTime.MinValue) gives no usable
                    // date, so no appointment is made. The message id stays in the list marked
                    // processed below, so it will not be retried later.
                    if (очередной_Торг == null || очередной_Торг.TradeDate == DateTime.MinValue)
                    {
                        continue;
                    }
                    Appointment Назначения_Торг = Создать_Назначение_Торг(Должник, очередной_Торг, Процедура, item);
                    Назначения.Add(Назначения_Торг);
                }
                // Appointments are saved before the messages are flagged. Both happen in the same
                // transaction, so a failure in either leaves neither committed.
                AppointmentService.CreateAppointments(Назначения, УчетнаяТранзакция);
                // Marks every selected message, including those skipped above for lacking data,
                // not only those that produced an appointment.
                ОтметитьСообщенияОбработанными(ИД_СообщенийДляСозданияНазначений, УчетнаяТранзакция);
                УчетнаяТранзакция.Commit();
                return Назначения;
            }
            catch (Exception ex)
            {
                // The transaction is null only if BeginTransaction itself failed. The original
                // exception is kept as the inner exception.
                if (УчетнаяТранзакция != null) УчетнаяТранзакция.Rollback();
                throw new DataAccessException(StringTable.TradeAppointmentsError(), ex);
            }
        }

        /// <summary>
        /// Создает назначения на собрания на основе данных из ФРСБ
        /// </summary>
        public static List<Appointment> GetMeetingAppointments(Guid ИД_Процедуры, Guid ИД_Пользователя)
        {
            IDbTransaction УчетнаяТранзакция = null;
            try
            {
                УчетнаяТранзакция = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The four meeting message names become four name parameters in the
                // unprocessed-message query.
                string[] ИменаПроцедур = new string[] { StringTable.MeetingMessageName1(), StringTable.MeetingMessageName2(), StringTable.MeetingMessageName3(), StringTable.MeetingMessageName4() };
                //Получение ИД необработанных сообщений о собраниях
                List<int> ИД_СообщенийБезНазначений = ИД_СообщенийБезНазначениейНаТорги(ИД_Пользователя, ИменаПроцедур, УчетнаяТранзакция);
                //Если нет сообщений по которым не были созданы назначения, то выходим
                if (ИД_СообщенийБезНазначений.Count == 0)
                {
                    УчетнаяТранзакция.Rollback();
                    return new List<Appointment>();
                }
                //Получение данных процедуры
                ManagerProcedureDataSet Процедуры = ProcedureService.LoadByIdentifierInTransaction(ИД_Процедуры, УчетнаяТранзакция);
                if (Процедуры.ManagerProcedure.Count == 0)
                {
                    УчетнаяТранзакция.Rollback();
                    return new List<Appointment>();
                }
                var Процедура = Процедуры.ManagerProcedure[0];
                //Получение данных должника
                DebtorTable Должники = DebtorRepository.LoadDebtorInTransaction(Процедура.DebtorId, УчетнаяТранзакция);
                if (Должники.Debtor.Count == 0)
                {
                    УчетнаяТранзакция.Rollback();
                    return new List<Appointment>();
                }
                var Должник = Должники.Debtor[0];
                // The four meeting type codes, so an existing appointment of any meeting kind
                // blocks a new one for the same message.
                int[] ТипыНазначений = new int[] { ТипСобраниеКредиторов, ТипКомитетКредиторов, ТипСобраниеРаботников, ТипСобраниеУчастниковСтроительства };
                //Отбор сообщений, по которым еще нет назначений
                List<int> ИД_СообщенийДляСозданияНазначений = ОтборСообщенийБезНазначений(ПереводНаименованиеВечВидИД(ИД_Пользователя, ТипыНазначений, УчетнаяТранзакция), ИД_СообщенийБезНазначений);
                //Получение данных по сообщениям и создание назначений
                List<Appointment> Назначения = new List<Appointment>();
                foreach (var item in ИД_СообщенийДляСозданияНазначений)
                {
                    MeetingInfo очередная_Встреча = EfrsbMessageStore.LoadMeetingInfo(item, УчетнаяТранзакция);
                    // Same rule as for trades: a missing record or MeetingDate equal to
                    // DateTime.MinValue is skipped but still marked processed.
                    if (очередная_Встреча == null || очередная_Встреча.MeetingDate == DateTime.MinValue)
                    {
                        continue;
                    }
                    Appointment Назначения_Торг = Создать_Назначение_Встреча(Должник, очередная_Встреча, Процедура, item);
                    Назначения.Add(Назначения_Торг);
                }
                AppointmentService.CreateAppointments(Назначения, УчетнаяТранзакция);
                ОтметитьСообщенияОбработанными(ИД_СообщенийДляСозданияНазначений, УчетнаяТранзакция);
                УчетнаяТранзакция.Commit();
                return Назначения;
            }
            catch (Exception ex)
            {
                if (УчетнаяТранзакция != null) УчетнаяТранзакция.Rollback();
                throw new DataAccessException(StringTable.MeetingAppointmentsError(), ex);
            }
        }

        /// <summary>
        /// Builds an unsaved trade appointment from the trade data, procedure and debtor. The
        /// message id is stored in RefID, which the duplicate check later compares against.
        /// </summary>
        private static Appointment Создать_Назначение_Торг(DebtorTable.DebtorRow Должник, TradeInfo ИнформацияОТоргах, ManagerProcedureDataSet.ManagerProcedureRow Процедура, int ИД_Сообщения)
        {
            var ИмяДолжника = DebtorRepository.GetDebtorDisplayName(Должник);
            var назначениеТорги = new Appointment
            {
                Address = ИнформацияОТоргах.TradeSite,
                AppointmentDate = ИнформацияОТоргах.TradeDate,
            };
            // всегда добавляем встречу продолжительностью 1 час
            назначениеТорги.AppointmentEndDate = назначениеТорги.AppointmentDate.AddHours(1);
            назначениеТорги.Casenumber = Процедура.CaseNumber;
            назначениеТорги.DebtorID = Должник.ID;
            назначениеТорги.Type = ТипТорги;
            // GetDescription receives the appointment as filled so far. ID, RefID,
            // ShortDescription and Url are assigned only after this call.
            назначениеТорги.Description = AppointmentService.AppointmentDescriptions.GetDescription(назначениеТорги, Должник);
            назначениеТорги.Done = false;
            назначениеТорги.ID = Guid.NewGuid();
            назначениеТорги.IsUnread = true;
            назначениеТорги.LawText = String.Empty;
            назначениеТорги.ManProcID = Процедура.IdentifierValue4;
            назначениеТорги.Notes = string.Empty;
            // This Guid form of the message id is what ОтборСообщенийБезНазначений looks for.
            // Changing the conversion would make already handled messages look new.
            назначениеТорги.RefID = CommonHelpers.GuidFromInt(ИД_Сообщения);
            // The title is the trade title format filled with the debtor's display name.
            назначениеТорги.ShortDescription = string.Format(StringTable.TradeAppointmentTitleFormat(), ИмяДолжника);
            назначениеТорги.Url = ИнформацияОТоргах.EfrsbUrl;
            return назначениеТорги;
        }

        /// <summary>
        /// Returns existing appointments of the given types as ID to RefID, with the user id bound
        /// as a parameter. Rows with a null RefID are left out, since they cannot point to a
        /// message.
        /// </summary>
        private static Dictionary<Guid, Guid> ПереводНаименованиеВечВидИД(Guid ИД_Пользователя, IEnumerable<int> Типы_назначений, IDbTransaction УчетнаяТранзакция)
        {
            // The type codes are joined into the query text itself. For example {25, 26, 27, 28}
            // are joined with the list separator and substituted into the format.
            string sqlСкриптВыборкиТипаНазначений = string.Format(StringTable.AppointmentRefsQueryFormat(), string.Join(StringTable.ListSeparator(), Типы_назначений));
            try
            {
                using (var Команда = УчетнаяТранзакция.Connection.CreateCommand())
                {
                    Команда.CommandText = sqlСкриптВыборкиТипаНазначений;
                    DbAdapterHelper.AddValueParameter(Команда, StringTable.LocalText680(), ИД_Пользователя);
                    Команда.Transaction = УчетнаяТранзакция;
                    var Адаптер = DbAdapterHelper.CreateAdapter(УчетнаяТранзакция.Connection);
                    Адаптер.SelectCommand = Команда;
                    // Maps the adapter's default table name onto the Appointment table, so Fill
                    // loads rows into Данные.Appointment.
                    Адаптер.TableMappings.Add(StringTable.DefaultTableName(), StringTable.AppointmentTableName());
                    AppointmentDataSet Данные = new AppointmentDataSet();
                    Адаптер.Fill(Данные);
                    var Словарь = new Dictionary<Guid, Guid>();
                    foreach (var item in Данные.Appointment)
                    {
                        // Dictionary.Add throws on a repeated ID. Such an error surfaces as
                        // DataAccessException.
                        if (!item.IsRefIDNull()) Словарь.Add(item.ID, item.RefID);
                    }
                    return Словарь;
                }
            }
            catch (Exception ex) { throw new DataAccessException(StringTable.AppointmentRefsLoadError(), ex); }
        }

        /// <summary>
        /// Получение ИД необработанных сообщений с заданными наименованиями
        /// </summary>
        private static List<int> ИД_СообщенийБезНазначениейНаТорги(Guid ИД_Пользователя, IEnumerable<string> ИменаПроцедур, IDbTransaction УчетнаяТранзакция)
        {
            // Builds the parameter-name list for the SQL. Every name except the last uses the
            // separator format. For 4 names, indices 0, 1 and 2 get the separator format and index
            // 3 the plain one.
            StringBuilder ИменаПараметров = new StringBuilder();
            int КоличествоИмен = ИменаПроцедур.Count();
            for (int i = 0; i < КоличествоИмен; i++)
            {
                // If the list of names is empty, the loop does not run and an empty string is
                // substituted into the query.
                if (i < КоличествоИмен - 1)
                {
                    ИменаПараметров.AppendFormat(StringTable.ParameterNameWithSeparatorFormat(), i);
                }
                else
                {
                    ИменаПараметров.AppendFormat(StringTable.ParameterNameFormat(), i);
                }
            }
            string sqlВыборкаСообщенийБезНазначениЯ = string.Format(StringTable.MessageIdsQueryFormat(), ИменаПараметров.ToString());
            try
            {
                using (var Команда = УчетнаяТранзакция.Connection.CreateCommand())
                {
                    Команда.CommandText = sqlВыборкаСообщенийБезНазначениЯ;
                    Команда.Transaction = УчетнаяТранзакция;
                    DbAdapterHelper.AddValueParameter(Команда, StringTable.LocalText680(), ИД_Пользователя);
                    for (int i = 0; i < КоличествоИмен; i++)
                    {
                        // Uses the same plain format as the last name above, so each bound
                        // parameter matches a name in the query text.
                        var ИмяПроцедуры = string.Format(StringTable.ParameterNameFormat(), i);
                        DbAdapterHelper.AddValueParameter(Команда, ИмяПроцедуры, ИменаПроцедур.ElementAtOrDefault(i));
                    }
                    // Binds the processed flag as false. This is the same parameter that
                    // ОтметитьСообщенияОбработанными later sets to true.
                    DbAdapterHelper.AddValueParameter(Команда, StringTable.ProcessedFlagParameter(), false);
                    var Данные = new IdDataSet();
                    var Адаптер = DbAdapterHelper.CreateAdapter(УчетнаяТранзакция.Connection);
                    Адаптер.TableMappings.Add(StringTable.DefaultTableName(), StringTable.MessageTableName());
                    Адаптер.SelectCommand = Команда;
                    Адаптер.Fill(Данные);
                    List<int> ПроцедурыБезНазначений = new List<int>();
                    // Copies the ids in the order the query returns them. That order is kept
                    // through filtering and appointment creation.
                    foreach (var item in Данные.Ids) { ПроцедурыБезНазначений.Add(item.ID); }
                    return ПроцедурыБезНазначений;
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.MessageIdsLoadError(), ex);
            }
        }

        /// <summary>
        /// Отбор сообщений, на которые не ссылается ни одно из существующих назначений
        /// </summary>
        private static List<int> ОтборСообщенийБезНазначений(Dictionary<Guid, Guid> СуществующиеНазначения, List<int> ИД_Сообщений)
        {
            // Runs in time proportional to messages times existing appointments, since each
            // message scans the whole dictionary.
            List<int> Результат = new List<int>();
            foreach (int ИД_Сообщения in ИД_Сообщений)
            {
                // FirstOrDefault returns Guid.Empty when no appointment's RefID matches, which is
                // what keeps the message. Example: for message 7, if appointment A has RefID equal
                // to GuidFromInt(7), A's key is returned and message 7 is dropped.
                if (СуществующиеНазначения.Keys.FirstOrDefault(x => СуществующиеНазначения[x] == CommonHelpers.GuidFromInt(ИД_Сообщения)) == Guid.Empty)
                {
                    Результат.Add(ИД_Сообщения);
                }
            }
            return Результат;
        }

        /// <summary>
        /// Отметка сообщений как обработанных
        /// </summary>
        private static void ОтметитьСообщенияОбработанными(List<int> ИД_Сообщений, IDbTransaction УчетнаяТранзакция)
        {
            // One command is prepared once and run once per message id, all inside the caller's
            // transaction.
            string sqlОтметкаСообщений = StringTable.MarkMessagesProcessedCommand();
            try
            {
                using (var Команда = УчетнаяТранзакция.Connection.CreateCommand())
                {
                    Команда.CommandText = sqlОтметкаСообщений;
                    Команда.Transaction = УчетнаяТранзакция;
                    DbAdapterHelper.AddValueParameter(Команда, StringTable.ProcessedFlagParameter(), true);
                    // Adds the message id parameter as Int32 with size 0. Its value is filled in
                    // for each message in the loop below.
                    DbAdapterHelper.AddSizedParameter(Команда, StringTable.MessageIdParameter(), DbType.Int32, 0, StringTable.MessageIdSourceColumn());
                    // An empty list runs no statement, so nothing is updated.
                    foreach (int ИД_Сообщения in ИД_Сообщений)
                    {
                        // Sets the parameter's Value to the current message id through late
                        // binding, then runs the update for that single id.
                        NewLateBinding.LateSetComplex(Команда.Parameters[StringTable.MessageIdParameter()], null, StringTable.ValuePropertyName(), new object[] { ИД_Сообщения }, null, null, false, true);
                        Команда.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.MarkMessagesProcessedError(), ex);
            }
        }

        /// <summary>
        /// Создание встречи
        /// </summary>
        private static Appointment Создать_Назначение_Встреча(DebtorTable.DebtorRow Должник, MeetingInfo ИнформацияОВстрече, ManagerProcedureDataSet.ManagerProcedureRow Процедура, int ИД_Сообщения)
        {
            string ФИОДолжника = DebtorRepository.GetDebtorDisplayName(Должник);
            Appointment назначениеСобрание = new Appointment();
            назначениеСобрание.Address = ИнформацияОВстрече.MeetingSite;
            назначениеСобрание.AppointmentDate = ИнформацияОВстрече.MeetingDate;
            // всегда добавляем встречу продолжительностью 1 час
            назначениеСобрание.AppointmentEndDate = назначениеСобрание.AppointmentDate.AddHours(1);
            назначениеСобрание.Casenumber = Процедура.CaseNumber;
            назначениеСобрание.DebtorID = Должник.ID;
            назначениеСобрание.Done = false;
            назначениеСобрание.ID = Guid.NewGuid();
            назначениеСобрание.IsUnread = true;
            назначениеСобрание.LawText = String.Empty;
            назначениеСобрание.ManProcID = Процедура.IdentifierValue4;
            назначениеСобрание.Notes = string.Empty;
            // Links the appointment back to its source message in the same form the duplicate
            // check compares.
            назначениеСобрание.RefID = CommonHelpers.GuidFromInt(ИД_Сообщения);
            // Each known kind sets both the title format and the matching type code. A value
            // outside the four cases assigns neither, so ShortDescription and Type keep the
            // defaults of a new Appointment.
            switch (ИнформацияОВстрече.Type)
            {
                case MeetingType.Creditor:
                    назначениеСобрание.ShortDescription = string.Format(StringTable.CreditorMeetingTitleFormat(), ФИОДолжника);
                    назначениеСобрание.Type = ТипСобраниеКредиторов;
                    break;
                case MeetingType.Committee:
                    назначениеСобрание.ShortDescription = String.Format(StringTable.CommitteeMeetingTitleFormat(), ФИОДолжника);
                    назначениеСобрание.Type = ТипКомитетКредиторов;
                    break;
                case MeetingType.Worker:
                    назначениеСобрание.ShortDescription = string.Format(StringTable.WorkerMeetingTitleFormat(), ФИОДолжника);
                    назначениеСобрание.Type = ТипСобраниеРаботников;
                    break;
                case MeetingType.ParticipantsBuilding:
                    назначениеСобрание.ShortDescription = String.Format(StringTable.ParticipantsMeetingTitleFormat(), ФИОДолжника);
                    назначениеСобрание.Type = ТипСобраниеУчастниковСтроительства;
                    break;
            }
            // Called after the switch, so the description lookup sees the chosen Type together
            // with the meeting data.
            назначениеСобрание.Description = AppointmentService.AppointmentDescriptions.GetMeetingDescriptionByType(назначениеСобрание, Должник, ИнформацияОВстрече);
            назначениеСобрание.Url = ИнформацияОВстрече.EfrsbUrl;
            return назначениеСобрание;
        }
    }
}
