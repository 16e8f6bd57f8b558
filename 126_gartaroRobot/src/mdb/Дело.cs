/*
 * Maps case data to and from a database over a shared IDbConnection: procedures, outgoing and
 * incoming mail, creditors and claims, assemblies, bank accounts, account movements, Appointments
 * rows and registry messages. Most reads run inside RepeatIfDeadlock, which opens a ReadCommitted
 * transaction per attempt, passes it to a query delegate and retries on a few OleDb native errors.
 * Writes run their commands directly, some in a short transaction they commit. A lazily built
 * static table converts type_request codes in MailOut and MailIn to template Тип strings and back.
 * Many list reads drop records dated before the procedure's procedure_start. RepeatIfDeadlock may
 * swap the connection for DB.g_Connection; Dispose closes it.
 */
using GARTARO.Robot.Денежные_срества;
using GARTARO.Robot.task;
using log4net;
using Microsoft.Win32;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using static GARTARO.Robot.Исходящее;


namespace GARTARO.Robot.mdb
{
    /// <summary>
    /// Типовая реализация шаоблна реестра.
    /// </summary>
    public class Дело : IДела_в_работе, IДела, IDisposable, IРегистратор_изменений
    {
        /// <summary>
        /// Every method works through this one connection, and only ВсеПроцедуры opens it when it
        /// is found closed. RepeatIfDeadlock replaces it with DB.g_Connection when BeginTransaction
        /// fails, so later calls on this instance use the replacement. Dispose closes whichever
        /// connection is held at that moment.
        /// </summary>
        private IDbConnection connection;
        /// <summary>
        /// Source of new ids for inserted procedures, letters, creditor contacts, claims and
        /// assemblies. Other inserts call Guid.NewGuid directly, so only these ids come from the
        /// injected provider.
        /// </summary>
        private IGuidProvider guid;
        /// <summary>
        /// The only source of the current time in this class. It is read for the finish-date filter
        /// in ВсеПроцедуры and for the fallback decision date in Зарегистрировать_решение.
        /// </summary>
        private ITimeProvider timeProvider;
        private Guid merge_id = Guid.NewGuid();
        /// <summary>
        /// Receives the per-row errors of ВсеПропущенныеЗадачи and every OleDbException seen by
        /// ProcessDeadlockMysqlException.
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(Дело));
        /// <summary>
        /// Attempt count handed to RepeatIfDeadlock by every read except ВсеПроцедуры, which passes
        /// the literal 5.
        /// </summary>
        private int MaxDeadLockCount = 5;

        public Дело(IGuidProvider _guid, IDbConnection GConnection, ITimeProvider _timeProvider)
        {
            timeProvider = _timeProvider;
            guid = _guid;
            connection = GConnection;
        }

        /// <summary>
        /// Two-way lookup between a numeric type_request code and a template's Тип string. Add
        /// writes both dictionaries, and Dictionary.Add throws ArgumentException on a repeated key.
        /// Every code and every Тип may therefore appear only once in the table.
        /// </summary>
        internal class Convert_type_request_шаблон_тип
        {
            internal void Add(int type_request, Исходящее.Шаблон шаблон)
            {
                this.type_request_BY_шаблон_тип.Add(шаблон.Тип, type_request);
                this.шаблон_тип_BY_type_request.Add(type_request, шаблон.Тип);
            }

            internal Dictionary<string, int> type_request_BY_шаблон_тип = new Dictionary<string, int>();
            internal Dictionary<int, string> шаблон_тип_BY_type_request = new Dictionary<int, string>();

        }

        /// <summary>
        /// Builds the shared code table on first use. The table is filled in a local variable that
        /// shadows the static field and is published only at the end. If any Add throws, the field
        /// stays null and the next call starts again from scratch.
        /// </summary>
        private static void Упорядочить_шаблоны()
        {
            if (type_request_шаблон_тип == null)
            {
                Convert_type_request_шаблон_тип type_request_шаблон_тип = new Convert_type_request_шаблон_тип();
                // Codes are not contiguous: 0 to 3, 7 to 27, 33 and 100 to 109 are mapped. Looking
                // up any other code, for example 5, throws KeyNotFoundException from
                // тип_шаблона_исходящего. These are the numbers MailOut.type_request and
                // MailIn.type_reply hold.
                type_request_шаблон_тип.Add(0, GARTARO.Robot.Исходящее.Шаблон.В_Коммерсант);
                type_request_шаблон_тип.Add(1, GARTARO.Robot.Исходящее.Шаблон.В_ИФНС);
                type_request_шаблон_тип.Add(2, GARTARO.Robot.Исходящее.Шаблон.В_ГИБДД);
                type_request_шаблон_тип.Add(3, GARTARO.Robot.Исходящее.Шаблон.В_банк);
                type_request_шаблон_тип.Add(33, GARTARO.Robot.Исходящее.Шаблон.В_СФР);
                type_request_шаблон_тип.Add(7, GARTARO.Robot.Исходящее.Шаблон.В_ССП);
                type_request_шаблон_тип.Add(8, GARTARO.Robot.Исходящее.Шаблон.В_ГИМС);
                type_request_шаблон_тип.Add(9, GARTARO.Robot.Исходящее.Шаблон.В_Гостехнадзор);
                type_request_шаблон_тип.Add(10, GARTARO.Robot.Исходящее.Шаблон.В_Росимущество);
                type_request_шаблон_тип.Add(11, GARTARO.Robot.Исходящее.Шаблон.Руководителю);
                type_request_шаблон_тип.Add(12, GARTARO.Robot.Исходящее.Шаблон.В_Росреестр);
                type_request_шаблон_тип.Add(13, GARTARO.Robot.Исходящее.Шаблон.Должнику);
                type_request_шаблон_тип.Add(14, GARTARO.Robot.Исходящее.Шаблон.В_ЕГРН);
                type_request_шаблон_тип.Add(15, GARTARO.Robot.Исходящее.Шаблон.В_ЗАГС);
                type_request_шаблон_тип.Add(16, GARTARO.Robot.Исходящее.Шаблон.В_БТИ);
                type_request_шаблон_тип.Add(17, GARTARO.Robot.Исходящее.Шаблон.В_Роспатент);
                type_request_шаблон_тип.Add(18, GARTARO.Robot.Исходящее.Шаблон.В_Ломбард);
                type_request_шаблон_тип.Add(19, GARTARO.Robot.Исходящее.Шаблон.В_СлужбуЗанятости);
                type_request_шаблон_тип.Add(20, GARTARO.Robot.Исходящее.Шаблон.В_Администрацию);
                type_request_шаблон_тип.Add(21, GARTARO.Robot.Исходящее.Шаблон.Работодателю);
                type_request_шаблон_тип.Add(22, GARTARO.Robot.Исходящее.Шаблон.В_Ростехнадзор);
                type_request_шаблон_тип.Add(23, GARTARO.Robot.Исходящее.Шаблон.В_Росавиацию);
                type_request_шаблон_тип.Add(24, GARTARO.Robot.Исходящее.Шаблон.В_бюро_кред_ист);
                type_request_шаблон_тип.Add(25, GARTARO.Robot.Исходящее.Шаблон.В_НСИС);
                type_request_шаблон_тип.Add(26, GARTARO.Robot.Исходящее.Шаблон.В_Росгвардию);
                type_request_шаблон_тип.Add(27, GARTARO.Robot.Исходящее.Шаблон.В_УВМ);
                type_request_шаблон_тип.Add(100, GARTARO.Robot.Исходящее.Шаблон.Возражение_на_ТК);
                type_request_шаблон_тип.Add(101, GARTARO.Robot.Исходящее.Шаблон.В_ц_кат_кред_ист);
                type_request_шаблон_тип.Add(102, GARTARO.Robot.Исходящее.Шаблон.О_введении);
                type_request_шаблон_тип.Add(103, GARTARO.Robot.Исходящее.Шаблон.План_РД);
                type_request_шаблон_тип.Add(104, GARTARO.Robot.Исходящее.Шаблон.План_РИ);
                type_request_шаблон_тип.Add(105, GARTARO.Robot.Исходящее.Шаблон.Отчёт_об_оценке);
                type_request_шаблон_тип.Add(106, GARTARO.Robot.Исходящее.Шаблон.Уведомление_о_СК);
                type_request_шаблон_тип.Add(107, GARTARO.Robot.Исходящее.Шаблон.Отчёт_в_АС);
                type_request_шаблон_тип.Add(108, GARTARO.Robot.Исходящее.Шаблон.Отчёт_в_СРО);
                type_request_шаблон_тип.Add(109, GARTARO.Robot.Исходящее.Шаблон.О_ликвидации);
                // Publishing the finished table is the last step. The Дело qualifier is needed
                // because the local of the same name hides the static field inside this block.
                Дело.type_request_шаблон_тип = type_request_шаблон_тип;
            }
        }

        /// <summary>
        /// Null until Упорядочить_шаблоны first runs. After that it is shared by all instances and
        /// never rebuilt, because the null check skips construction.
        /// </summary>
        private static Дело.Convert_type_request_шаблон_тип type_request_шаблон_тип = null;

        /// <summary>
        /// Maps a template Тип to its stored code; for example, the Тип of Шаблон.В_банк yields 3.
        /// An unknown Тип throws KeyNotFoundException and a null one throws ArgumentNullException.
        /// ЗарегистрироватьИсходящее and ЗарегистрироватьВходящее call this before inserting, so
        /// such input aborts the insert.
        /// </summary>
        private static int type_request(string тип_шаблона_исходящего)
        {
            Упорядочить_шаблоны();
            return (Дело.type_request_шаблон_тип.type_request_BY_шаблон_тип[тип_шаблона_исходящего]);
        }

        /// <summary>
        /// Maps a stored code to its template Тип, the reverse of type_request; for example, 33
        /// yields the Тип of Шаблон.В_СФР. Readers pass the raw Int16 column value, so an unmapped
        /// code in the database throws KeyNotFoundException on the row being read.
        /// </summary>
        private static string тип_шаблона_исходящего(int type_request)
        {
            Упорядочить_шаблоны();
            return (Дело.type_request_шаблон_тип.шаблон_тип_BY_type_request[type_request]);
        }


        /// <summary>
        /// Группы которые обрабатывает наш робот:
        /// 1. Основной
        /// 2. Залоговый
        /// 3. Задатки
        /// 4. Собственные средства АУ.
        /// </summary>
        /// <remarks>Остальные группы недоступны для проведения банковских операций программно</remarks>
        /// <param name="account_id">ID счета</param>
        /// <returns>Вернёт тип одной из 4 учётных групп</returns>
        private GARTARO.Robot.Денежные_срества.ТипУчетнойГруппы ПолучитьТипУчетнойГруппы(Guid account_id)
        {
            // Looks up the account's name by id and maps it to one of four groups. The names
            // compared are the lower-case forms of those ЗарегистрироватьПроцедуру creates, so
            // renaming an account there breaks this mapping.
            string account_name = string.Empty;

            using (var cmd = connection.CreateCommand())
            {
                {
                    cmd.CommandText = "SELECT account_name FROM Account WHERE account_id=@account_id";
                    cmd.AddWithValue("@account_id", account_id);
                    // ExecuteScalar gives null when no Account row has this id, and ToString then
                    // throws NullReferenceException. A database NULL name turns into an empty
                    // string and falls to the default branch.
                    account_name = cmd.ExecuteScalar().ToString();
                }
            };
            // ToLower makes the match case-insensitive. For example, a stored 'Собственные
            // средства АУ' becomes 'собственные средства ау' and maps to средстваАУ.
            switch (account_name.ToLower())
            {
                case "основной":
                    return Денежные_срества.ТипУчетнойГруппы.средстваДолжника;
                case "залоговый":
                    return GARTARO.Robot.Денежные_срества.ТипУчетнойГруппы.залог;
                case "задатки":
                    return GARTARO.Robot.Денежные_срества.ТипУчетнойГруппы.задаток;
                case "собственные средства ау":
                    return GARTARO.Robot.Денежные_срества.ТипУчетнойГруппы.средстваАУ;
                default:
                    // Any other name throws a bare Exception. This stops callers such as
                    // ВсеУчетныеГруппы at the first unrecognised account.
                    throw new Exception();
            }
        }

        /// <summary>
        /// Извлечь все учётные группы
        /// </summary>
        /// <returns>Возвращает все учётные группы, по дефолту отдаёт 0руб</returns>
        public IEnumerable<GARTARO.Robot.Денежные_срества.Учётная_группа> ВсеУчетныеГруппы(string manproc_id)
        {
            // Makes two passes over the procedure. First, every Account row becomes a group with
            // opening balance 0. Then the type 5 transactions of the account named 'Основной'
            // overwrite the balance of the средстваДолжника group. A malformed manproc_id throws
            // FormatException in the Guid constructor.
            var учётные_группы = new List<GARTARO.Robot.Денежные_срества.Учётная_группа>();
            using (var cmd = connection.CreateCommand())
            {
                {
                    cmd.CommandText = "SELECT account_id FROM Account WHERE manproc_id = @manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(manproc_id));

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            GARTARO.Robot.Денежные_срества.Учётная_группа tmp = new GARTARO.Robot.Денежные_срества.Учётная_группа();
                            tmp.Начальное_сальдо = 0;
                            tmp.учётная_группа = ПолучитьТипУчетнойГруппы(dr.GetGuid(0));
                            учётные_группы.Add(tmp);
                        }
                    }
                }
            };
            using (var cmd = connection.CreateCommand())
            {
                {
                    // transaction_type 5 is the kind that ДвиженияДенежныхСредств leaves out as
                    // the opening balance. Here it is the only kind read.
                    cmd.CommandText = @"SELECT aс.amount FROM AccountTransaction AS aс
                INNER JOIN Account AS A ON aс.account_id=A.account_id WHERE 
                A.manproc_id=@manproc_id AND A.account_name=@account_name AND aс.transaction_type=5";
                    cmd.AddWithValue("@manproc_id", new System.Guid(manproc_id));
                    cmd.AddWithValue("@account_name", "Основной");
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // Zero amounts are skipped, so the group keeps its default 0. When
                            // several nonzero type 5 rows exist, each overwrites the previous one
                            // and the last row read wins.
                            if (dr.GetDecimal(0) != 0)
                            {
                                // SingleOrDefault throws InvalidOperationException if two accounts
                                // of the procedure map to средстваДолжника. If none does, it
                                // returns null and the assignment throws NullReferenceException.
                                учётные_группы.SingleOrDefault(t => t.учётная_группа == GARTARO.Robot.Денежные_срества.ТипУчетнойГруппы.средстваДолжника).Начальное_сальдо = dr.GetDecimal(0);
                            }
                        }
                    }
                }
            };
            return учётные_группы;
        }

        /// <summary>
        /// Rebuilds one transfer from the AccountTransaction rows that share a merge_id. A positive
        /// leg names the destination group, and a zero or negative leg names the source group. For
        /// example, legs of +1000 and -1000 fill Куда and Откуда from their accounts. сумма is
        /// overwritten by each row, so it ends as the text of whichever amount was read last; the
        /// query sets no order.
        /// </summary>
        private GARTARO.Robot.Денежные_срества.Движение ДанныеПриПереносеДенежныхСредств(Guid merge_id)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT amount, account_id FROM AccountTransaction WHERE merge_id=@merge_id";
                cmd.AddWithValue("@merge_id", merge_id);
                var движение = new GARTARO.Robot.Денежные_срества.Движение();
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        движение.сумма = dr.GetDecimal(0).ToString();
                        if (dr.GetDecimal(0) > 0)
                        {
                            движение.Куда = new GARTARO.Robot.Денежные_срества.Адрес();
                            движение.Куда.учётная_группа = ПолучитьТипУчетнойГруппы(dr.GetGuid(1));
                        }
                        else
                        {
                            движение.Откуда = new GARTARO.Robot.Денежные_срества.Адрес();
                            движение.Откуда.учётная_группа = ПолучитьТипУчетнойГруппы(dr.GetGuid(1));
                        }
                    }
                }
                return движение;
            }
        }

        /// <summary>
        /// Все движения денежных средств
        /// </summary>
        /// <returns>список движений с полным описанием о их назначении</returns>
        public IEnumerable<GARTARO.Robot.Денежные_срества.Движение> ДвиженияДенежныхСредств(string manproc_id)
        {
            // Returns one Движение for each transaction on the procedure's accounts, except type
            // 5. The amount's sign decides the side. Above zero, the counterparty named by
            // payment_basing and the account's group go to Откуда; at zero or below, they go to
            // Куда. For example, -250 fills Куда and leaves Откуда as an empty Адрес.
            using (var cmd = connection.CreateCommand())
            {
                var tmp = new List<GARTARO.Robot.Денежные_срества.Движение>();
                cmd.CommandText = @"SELECT ac.transaction_type, ac.transaction_date,
                ac.amount, ac.payment_basing, ac.merge_id, ac.account_id FROM (AccountTransaction AS ac
                INNER JOIN Account AS A ON A.account_id = ac.account_id)
                WHERE A.manproc_id=@manproc_id";
                cmd.AddWithValue("@manproc_id", new System.Guid(manproc_id));
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        //Начальное сальдо - нет нет нет
                        if (dr.GetInt32(0) != 5)
                        {
                            var дд = new Денежные_срества.Движение();
                            дд.Куда = new GARTARO.Robot.Денежные_срества.Адрес();
                            дд.Откуда = new GARTARO.Robot.Денежные_срества.Адрес();

                            дд.дата = dr.GetDateTime(1);
							// сумма is kept as text. decimal.ToString and Convert.ToDecimal both
							// use the current culture, so the round trip in the next test gives
							// back the same value.
							дд.сумма = dr.GetDecimal(2).ToString();
							if (Convert.ToDecimal(дд.сумма) > 0)
							{
								дд.Откуда.контрагент = new Контрагент();
                                // GetString throws when payment_basing is NULL, and the whole call
                                // fails. The same column also becomes обоснование below.
                                дд.Откуда.контрагент.Наименование = dr.GetString(3);
                                дд.Откуда.учётная_группа = ПолучитьТипУчетнойГруппы(dr.GetGuid(5));

							}
							else
							{
								дд.Куда.контрагент = new Контрагент();
                                дд.Куда.контрагент.Наименование = dr.GetString(3);
                                дд.Куда.учётная_группа = ПолучитьТипУчетнойГруппы(dr.GetGuid(5));
							}



							дд.обоснование = dr.GetString(3);
                            tmp.Add(дд);
                        }
                    }

                }
                return tmp;
            }
        }



        public List<Процедура> ВсеПроцедуры()
        {
            // Lists open procedures whose finish date is at least 11 days away, inside a retried
            // transaction. Only rows with one of the four known procedure short names are
            // returned.
            return RepeatIfDeadlock(5, (tr) => 
            {
			    using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
                {
				   cmd.Transaction = tdata;// новая транзакция потребовала
				

				    var процедуры = new List<Процедура>();
                    if (this.connection.State == ConnectionState.Closed)
					    connection.Open();

				    cmd.CommandText = "SELECT MP.manproc_id, MP.procedure_start, MP.procedure_finish, PL.shortname, D.name, D.inn, MP.closed, MP.deptor_id, MP.verdict_id, MP.proc_start_resolute, MP.next_session_date " +
					    "FROM (ManagerProcedure AS MP INNER JOIN ProcedureList as PL ON MP.procedure_id = PL.procedure_id) " +
					    "INNER JOIN Deptor as D ON MP.deptor_id = D.deptor_id";

                    using (IDataReader dr = cmd.ExecuteReader())
				    {
					    while (dr.Read())
					    {

						    // Keeps rows not marked closed whose procedure_finish is no earlier
						    // than now plus 11 days, counting the time of day. For example, at
						    // noon on day D, a finish at noon on D+11 passes, while a finish at
						    // midnight at the start of D+11 is dropped.
						    if (!dr.GetBoolean(6) && timeProvider.Now.AddDays(11) <= dr.GetDateTime(2))
						    {
							    Процедура p = new Процедура();
							    p.ID = dr.GetGuid(0).ToString("D");
							    p.Дата_начала = dr.GetDateTime(1);
							    p.Дата_окончания = dr.GetDateTime(2);

								// Maps the short name to the enum and the display texts. Any other
								// short name hits continue, which skips the row entirely because
								// continue applies to the enclosing while loop.
								switch (dr.GetString(3))
								{
									case "Н":
										p.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.Н;
										p.тип.Кратко = "Н";
										p.тип.Полностью = "Наблюдение";
										break;
									case "КП":
										p.тип.Кратко = "КП";
										p.тип.Полностью = "Конкурсное производство";
										p.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.КП;
										break;
									case "РД":
										p.тип.Кратко = "РД";
										p.тип.Полностью = "Реструктуризация долгов";
										p.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.РД;
										break;
									case "РИ":
										p.тип.Кратко = "РИ";
										p.тип.Полностью = "Реализация имущества";
										p.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.РИ;
										break;
									default:
										continue;
								}
							    p.Должник.Наименование = dr.GetString(4);

							    // A NULL INN becomes an empty string, so callers never see null
							    // here. ПолучитьIdДолжника later searches Deptor by this value.
							    if (!dr.IsDBNull(5))
							    {
								    p.Должник.ИНН = dr.GetString(5);
							    }
							    else
							    {
								    p.Должник.ИНН = "";
							    }
							    p.Должник.Id = dr.GetGuid(7).ToString();

							    // verdict_id is stored as the case number. When it is NULL,
							    // НомерДела keeps whatever new Процедура set.
							    if (!dr.IsDBNull(8))
							    {
								    p.НомерДела = dr.GetString(8);
							    }

							    // Without proc_start_resolute, the operative-part date falls back
							    // to the procedure start.
							    if (!dr.IsDBNull(9))
							    {
								    p.Дата_результативной_части = dr.GetDateTime(9);
							    }
							    else
							    {
								    p.Дата_результативной_части = p.Дата_начала;
							    }

							    // A missing next_session_date becomes default(DateTime), that is
							    // DateTime.MinValue, rather than null.
							    if (!dr.IsDBNull(10))
							    {
								    p.Дата_судебного_заседания = dr.GetDateTime(10);
							    }
							    else
							    {
								    p.Дата_судебного_заседания = new DateTime();
							    }


							    процедуры.Add(p);
						    }

					    }
				    }
				    return процедуры;
                }
            }) as List<Процедура>;
        }

        public Процедура Процедура(string ID)
        {
            // Uses the same column mapping as ВсеПроцедуры for a single id, without the closed and
            // date filters. When no row matches, an empty Процедура is returned. An unknown short
            // name leaves the type fields as new Процедура set them instead of skipping the row.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
			    using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
				{
				    cmd.Transaction = tdata;// новая транзакция потребовала


                    var proc = new Процедура();

				    cmd.CommandText = @"SELECT MP.manproc_id, MP.procedure_start, MP.procedure_finish, PL.shortname, D.name, D.inn, MP.closed, MP.deptor_id, MP.verdict_id, MP.proc_start_resolute, MP.next_session_date FROM (ManagerProcedure AS MP INNER JOIN ProcedureList as PL ON MP.procedure_id = PL.procedure_id) INNER JOIN Deptor as D ON MP.deptor_id = D.deptor_id WHERE MP.manproc_id=@manproc_id";
				    // ID must be Guid text, or FormatException is thrown inside the delegate.
				    // RepeatIfDeadlock does not catch it, because it is not an OleDbException.
				    cmd.AddWithValue("@manproc_id", new System.Guid(ID));
				    using (IDataReader dr = cmd.ExecuteReader())
				    {
					    if (dr.Read())
					    {
						    proc.ID = dr.GetGuid(0).ToString("D");
						    proc.Дата_начала = dr.GetDateTime(1);
						    proc.Дата_окончания = dr.GetDateTime(2);

							switch (dr.GetString(3))
							{
								case "Н":
									proc.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.Н;
									proc.тип.Кратко = "Н";
									proc.тип.Полностью = "Наблюдение";
									break;
								case "КП":
									proc.тип.Кратко = "КП";
									proc.тип.Полностью = "Конкурсное производство";
									proc.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.КП;
									break;
								case "РД":
									proc.тип.Кратко = "РД";
									proc.тип.Полностью = "Реструктуризация долгов";
									proc.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.РД;
									break;
								case "РИ":
									proc.тип.Кратко = "РИ";
									proc.тип.Полностью = "Реализация имущества";
									proc.типПроцедуры = GARTARO.Robot.Процедура.ТипПроцедуры.РИ;
									break;
							}
							proc.Должник.Наименование = dr.GetString(4);

						    if (!dr.IsDBNull(5))
						    {
							    proc.Должник.ИНН = dr.GetString(5);
						    }
						    else
						    {
							    proc.Должник.ИНН = "";
						    }
						    proc.Должник.Id = dr.GetGuid(7).ToString();

						    if (!dr.IsDBNull(8))
						    {
							    proc.НомерДела = dr.GetString(8);
						    }

						    if (!dr.IsDBNull(9))
						    {
							    proc.Дата_результативной_части = dr.GetDateTime(9);
						    }
						    else
						    {
							    proc.Дата_результативной_части = proc.Дата_начала;
						    }

						    if (!dr.IsDBNull(10))
						    {
							    proc.Дата_судебного_заседания = dr.GetDateTime(10);
						    }
						    else
						    {
							    proc.Дата_судебного_заседания = new DateTime();
						    }


					    }
				    }
				    return proc;
                }
            }) as Процедура;
        }

        public Исходящее Исходящее(string ID)
        {
            // Loads one outgoing letter by mail_id. If no row matches, ID keeps whatever new
            // Исходящее set. ЗарегистрироватьВходящее then binds that value as reply_id.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var proc = new Исходящее();
                    cmd.CommandText = "SELECT manproc_id, send_date, sender, type_request FROM MailOut WHERE mail_id=@mail_id";
                    cmd.AddWithValue("@mail_id", new System.Guid(ID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            proc.ID = ID;
                            proc.ПроцедураID = dr.GetGuid(0).ToString();
                            proc.ДатаОтправки = dr.GetDateTime(1);

                            // The sender column holds the addressee. ЗарегистрироватьИсходящее
                            // writes Получатель into it, and it is read back the same way here.
                            if (!dr.IsDBNull(2))
                                proc.Получатель = dr.GetString(2);

                            // type_request is read as Int16. An unmapped code throws
                            // KeyNotFoundException, which escapes the retry loop.
                            proc.Тип = тип_шаблона_исходящего(dr.GetInt16(3));

                        }
                    }
                    return proc;
                }
            }) as Исходящее;
        }


        public IEnumerable<Исходящее> ВсеУведомления(string procedure, string type)
        {
            // Returns the procedure's outgoing letters addressed to a creditor. A letter matches
            // when MailOut.sender equals the lastname of a Contact listed in the procedure's
            // CreditorRegistry. Тип is not read from the row; each result carries the caller's
            // type argument unchanged.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Исходящее>();
                    cmd.CommandText = @"SELECT MO.sender, MO.send_date, MP.procedure_start 
                    FROM MailOut MO Inner JOIN ManagerProcedure MP ON MP.manproc_id = MO.manproc_id
                    WHERE MO.sender IN (
                        SELECT lastname 
                        FROM Contact
                        WHERE contact_id IN 
                            (SELECT contact_id 
                            FROM CreditorRegistry 
                            WHERE manproc_id = @manproc_id))
                    AND MO.manproc_id=@manproc_id";

                    cmd.AddWithValue("@manproc_id", new System.Guid(procedure));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            var x = new Исходящее();
                            x.Получатель = dr.GetString(0);
                            x.ПроцедураID = procedure;
                            x.Тип = type;
                            // Starts from default(DateTime). A NULL send_date then yields a date
                            // earlier than any real procedure_start, and the test below drops the
                            // row.
                            x.ДатаОтправки = new DateTime();
                            if (!dr.IsDBNull(1))
                            {
                                x.ДатаОтправки = dr.GetDateTime(1);
                            }

                            // A row is kept only when procedure_start is present and the send date
                            // falls on or after it.
                            if (!dr.IsDBNull(2))
                            {
                                if (x.ДатаОтправки >= dr.GetDateTime(2))
                                {
                                    data.Add(x);
                                }
                            }
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Исходящее>;
        }


        public IEnumerable<Исходящее> ВсеИсходящие(string manproc_id, string type)
        {
            // Lists the procedure's outgoing letters sent on or after procedure_start, optionally
            // filtered by template Тип. Rows with type_request 0 are ambiguous, so their Тип comes
            // from document_name instead of the code.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Исходящее>();
                    cmd.CommandText = @"SELECT MO.mail_id, MO.send_date, MO.sender, MO.type_request, MO.document_name, MP.procedure_start 
                    FROM ( MailOut AS MO INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = MO.manproc_id) WHERE MO.manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(manproc_id));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // Any failure while building a row, such as a NULL send_date or an
                            // unmapped type code, is swallowed. That letter is left out without
                            // notice.
                            try
                            {
                                Исходящее корреспонденция = new Исходящее();
                                корреспонденция.ПроцедураID = manproc_id;
                                корреспонденция.ID = dr.GetGuid(0).ToString("D");
                                корреспонденция.ДатаОтправки = dr.GetDateTime(1);
                                корреспонденция.Получатель = (dr.IsDBNull(2)) ? (null) : (dr.GetString(2));

                                if (!dr.IsDBNull(3))
                                {
                                    // Code 0 is shared by several kinds of letter.
                                    // ЗарегистрироватьИсходящее writes a fixed document_name only
                                    // for code 0, and here three known names map back to codes 0,
                                    // 22 and 23. Any other name, or a NULL one, leaves Тип unset.
                                    if (dr.GetInt16(3) == 0)
                                    {
                                        if (!dr.IsDBNull(4))
                                        {

                                            switch (dr.GetString(4))
                                            {
                                                case "Заявка-договор в Коммерсант":
                                                    корреспонденция.Тип = тип_шаблона_исходящего(0);
                                                    break;
                                                case "Запрос в Ростехнадзор":
                                                    корреспонденция.Тип= тип_шаблона_исходящего(22);
                                                    break;
                                                case "Запрос в Росавиацию":
                                                    корреспонденция.Тип = тип_шаблона_исходящего(23);
                                                    break;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        корреспонденция.Тип = тип_шаблона_исходящего(dr.GetInt16(3));
                                    }
                                }
                                корреспонденция.ПроцедураID = manproc_id;
                                if (корреспонденция.ДатаОтправки >= dr.GetDateTime(5))
                                {
                                    data.Add(корреспонденция);
                                }
                            }
                            catch { }
                        }
                    }
                    // Every item already carries manproc_id, so only the type test actually
                    // filters. A null or empty type keeps all letters; otherwise Тип must equal it
                    // exactly, which drops letters whose Тип stayed unset. Where is deferred, but
                    // it runs over the list already filled here.
                    return data.Where(m => (m.ПроцедураID == manproc_id) && (string.IsNullOrEmpty(type) || type == m.Тип));
                }
            }) as IEnumerable<Исходящее>;
        }


        public Ответ ОтветНа(string requestID)
        {
            // Finds the reply registered against outgoing letter requestID;
            // ЗарегистрироватьВходящее stores the letter's id in reply_id. Only replies with a
            // receipt_date count, and only the first row read is used. Returns null when there is
            // none. The result's ID is requestID, not the reply's mail_id.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {

                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    Ответ data = null;
                    cmd.CommandText = "SELECT mail_id, manproc_id, sender, receipt_date FROM MailIn WHERE reply_id=@reply_id AND receipt_date IS NOT NULL";
                    cmd.AddWithValue("@reply_id", new System.Guid(requestID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            data = new Ответ();
                            data.ID = requestID;
                            data.ПроцедураID = dr.GetGuid(1).ToString();
                            data.Отправитель = dr.GetString(2);
                            data.ДатаПолучения = dr.GetDateTime(3);
                        }
                    }
                    return data;
                }
            }) as Ответ;
        }


        public IEnumerable<Ответ> ВсеВходящие(string procedureID, string type = null)
        {
            // Lists the procedure's incoming letters, decoding their type from type_reply. A null
            // type keeps all letters; otherwise Тип must match exactly. No procedure_start filter
            // is applied.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Ответ>();
                    cmd.CommandText = "SELECT MI.mail_id, MI.receipt_date, MI.sender, MI.reply_id, MI.type_reply, MP.procedure_start FROM MailIn AS MI INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = MI.manproc_id WHERE MI.manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {

                            // i walks the column positions in select order. The IsDBNull checks
                            // advance it while the getters name 2 and 3 directly, and both stay
                            // aligned with the SELECT list.
                            int i = 0;
                            Ответ ответ = new Ответ();
                            ответ.ПроцедураID = procedureID;
                            ответ.ID = dr.GetGuid(i++).ToString();
                            ответ.ДатаПолучения = dr.GetDateTime(i++);

                            if (!dr.IsDBNull(i++)) ответ.Отправитель = dr.GetString(2);
                            if (!dr.IsDBNull(i++)) ответ.ЗапросID = dr.GetGuid(3).ToString("D");

                            // An unmapped type_reply throws KeyNotFoundException out of the whole
                            // call, since this loop has no per-row catch.
                            ответ.Тип = тип_шаблона_исходящего(dr.GetInt16(i++));

                            if (type == null || type == ответ.Тип) data.Add(ответ);
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Ответ>;
        }


        /// <summary>
        /// Проверяет есть ли дата публикации на ЕФРСБ
        /// </summary>
        public bool ПроверитьПубликациюНаЕфрсб(string manProcId)
        {
            // Answers whether fedresurs_date is set for the procedure, without a transaction or
            // retry, binding manProcId as the raw string. false covers both a missing row and a
            // NULL date.
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT fedresurs_date FROM ManagerProcedure WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@manproc_id", manProcId);
                using (IDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        if (!dr.IsDBNull(0)) { return true; }
                    }
                }
            }

            return false;
        }

        public IEnumerable<Публикация> ВсеПубликации(string procedureID)
        {
            // Publications are read straight off the ManagerProcedure row joined to its contact,
            // one entry per matching row. There are none while publication_date is NULL. СМИ is
            // the contact's lastname, and ID is the contact id.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Публикация>();
                    cmd.CommandText = @"SELECT MP.publication_date, C.lastname, MP.contact_id
                    FROM ManagerProcedure AS MP
                    INNER JOIN Contact as C ON MP.contact_id = C.contact_id
                    WHERE MP.manproc_id=@manproc_id AND MP.publication_date IS NOT NULL";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            int i = 0;
                            var p = new Публикация();
                            p.Дата = dr.GetDateTime(i++);
                            p.СМИ = dr.GetString(i++);
                            p.ID = dr.GetGuid(i++).ToString();
                            p.ПроцедураID = procedureID;

                            data.Add(p);
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Публикация>;
        }

        public Кредитор Кредитор(string ID)
        {
            // Loads a creditor by CreditorRegistry.registry_id. The name comes from the linked
            // contact's lastname, and ИНН comes from CreditorRegistry.account. Without a match,
            // the object is returned with nothing from the database filled in.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new Кредитор();
                    cmd.CommandText = @"SELECT C.lastname, CR.account FROM CreditorRegistry AS CR
                    INNER JOIN Contact AS C ON CR.contact_id = C.contact_id
                    WHERE CR.registry_id=@registry_id";
                    cmd.AddWithValue("@registry_id", new System.Guid(ID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            data.ID = ID;
                            data.Наименование = (dr.IsDBNull(0)) ? (null) : (dr.GetString(0));
                            data.ИНН = (dr.IsDBNull(1)) ? (null) : (dr.GetString(1));
                        }
                    }
                    return data;
                }
            }) as Кредитор;
        }


        public Требование Требование(string id)
        {
            // Loads one claim by id. include, date_in, claim_date, registry_id and claim_sum are
            // read without NULL checks, so a claim missing any of them throws instead of coming
            // back partly filled.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new Требование();
                    cmd.CommandText = "SELECT claim_id, include, date_in, claim_date, registry_id, claim_sum FROM CreditorClaim WHERE claim_id=@claim_id";
                    cmd.AddWithValue("@claim_id", new System.Guid(id));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            int i = 0;
                            data.ID = dr.GetGuid(i++).ToString("D");
                            data.Включено = dr.GetBoolean(i++);
                            data.ДатаВключения = dr.GetDateTime(i++);
                            data.ДатаПолучения = dr.GetDateTime(i++);
                            data.КредиторID = dr.GetGuid(i++).ToString("D");
                            data.Сумма = dr.GetDecimal(i++);
                        }
                    }
                    return data;
                }
            }) as Требование;
        }

        public IEnumerable<Требование> ВсеТребования(string procedureID, bool? included = null)
        {
            // Lists the procedure's claims by inclusion flag, leaving out claims whose Commitment
            // text starts with 'Вознаграждение'. included is compared with the lifted == operator,
            // so a row passes only when included has a value equal to its include flag. КредиторID
            // holds the registry_id.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Требование>();
                    cmd.CommandText = @"SELECT
                    CC.claim_id, CC.include, CC.date_in, CC.claim_date, CR.registry_id, CC.claim_sum, CC.Commitment, MP.procedure_start, CC.receipt_date
                    FROM (CreditorClaim AS CC 
                    INNER JOIN CreditorRegistry AS CR ON CC.registry_id=CR.registry_id) 
                    INNER JOIN ManagerProcedure AS MP ON MP.manproc_id=CR.manproc_id 
                    WHERE CR.manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Требование требование = new Требование();
                            // A NULL Commitment counts as not starting with the prefix, so such
                            // claims are kept.
                            if (dr.GetBoolean(1) == included && !(!dr.IsDBNull(6) ? dr.GetString(6).StartsWith("Вознаграждение") : false))
                            {
                                требование.ID = dr.GetGuid(0).ToString("D");
                                требование.Включено = dr.GetBoolean(1);
                                if (!dr.IsDBNull(2))
                                {
                                    требование.ДатаВключения = dr.GetDateTime(2);
                                }
                                if (!dr.IsDBNull(8))
                                {
                                    требование.ДатаПолучения = dr.GetDateTime(8);
                                }
                                требование.КредиторID = dr.GetGuid(4).ToString();
                                if (!dr.IsDBNull(5))
                                {
                                    требование.Сумма = dr.GetDecimal(5);
                                }
                                else
                                {
                                    // A NULL claim_sum is reported as zero.
                                    требование.Сумма = decimal.Parse("0");
                                }
                                требование.ПроцедураID = procedureID;
                                DateTime now = dr.GetDateTime(7);
                                data.Add(требование);
                            }
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Требование>;
        }

        public void IncludeClaim(string id)
        {
            // Marks the claim as included, without a transaction. An unknown id updates nothing.
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE CreditorClaim SET include=true WHERE claim_id=@claim_id";
                cmd.AddWithValue("@claim_id", new System.Guid(id));
                cmd.ExecuteNonQuery();
            }
        }

        public void ПровестиСобрание(Собрание собрание)
        {
            // The database update runs first, and the object is flagged only after it succeeds. A
            // failing update therefore leaves собрание.Проведено unchanged.
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE Assembly SET done = true WHERE assembly_id=@assembly_id";
                cmd.AddWithValue("@assembly_id", new System.Guid(собрание.ID));
                cmd.ExecuteNonQuery();
                собрание.Проведено = true;
            }
        }

        public IEnumerable<Собрание> ВсеСобрания(string procedureID)
        {
            // Lists the procedure's assemblies held on or after procedure_start. ДатаНазначения
            // comes from msgInFedresursDate and stays unset when that column is NULL.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Собрание>();
                    cmd.CommandText = @"SELECT AL.assembly_id, AL.type, AL.manproc_id, AL.assembly_date, AL.done, AL.incomplete,
                    AL.inspection_address, AL.msgInFedresursDate, MP.procedure_start 
                    FROM Assembly AS AL 
                    INNER JOIN ManagerProcedure AS MP ON MP.manproc_id=AL.manproc_id WHERE AL.manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Собрание собрание = new Собрание();
                            собрание.ID = dr.GetGuid(0).ToString();
                            собрание.Дата = dr.GetDateTime(3);
                            if (!dr.IsDBNull(7))
                            {
                                собрание.ДатаНазначения = dr.GetDateTime(7);
                            }
                            собрание.Проведено = dr.GetBoolean(4);
                            собрание.ПроцедураID = dr.GetGuid(2).ToString();
                            if (собрание.Дата >= dr.GetDateTime(8))
                            {
                                data.Add(собрание);
                            }
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Собрание>;
        }

        public Собрание ПоследнееСобрание(string procedureID)
        {
            // Returns the first assembly row the reader yields for the procedure, or null when
            // there is none. The query has no ORDER BY, so the database decides which assembly
            // comes first.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    Собрание собрание = null;
                    cmd.CommandText = @"SELECT AL.assembly_id, AL.type, AL.manproc_id, AL.assembly_date, AL.done, AL.incomplete, AL.inspection_address,
                    AL.msgInFedresursDate, MP.procedure_start 
                    FROM (Assembly AS AL INNER JOIN ManagerProcedure AS MP ON MP.manproc_id=AL.manproc_id) WHERE AL.manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            собрание = new Собрание();
                            собрание.ID = dr.GetGuid(0).ToString();
                            собрание.Дата = dr.GetDateTime(3);
                            собрание.Проведено = dr.GetBoolean(4);
                            if (!dr.IsDBNull(7))
                            {
                                собрание.ДатаНазначения = dr.GetDateTime(7);
                            }
                            if (собрание.ДатаНазначения >= dr.GetDateTime(8))
                            {
                                return собрание;
                            }
                        }
                    }
                    return собрание;
                }
            }) as Собрание;
        }

        public IEnumerable<Счет> ВсеСчета(string procedureID)
        {
            // Lists the debtor's bank accounts that are not closed, reached through the
            // procedure's deptor_id. Банк is the bank contact's lastname and Счёт is the account
            // number. ID is the contact id, which is also what ЗарегистрироватьСчёт returns.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Счет>();
                    cmd.CommandText = @"SELECT C.contact_id, C.lastname, C.middlename, DA.account FROM (Contact AS C 
                INNER JOIN DeptorAccount AS DA ON C.contact_id=DA.account_contact_id)
                INNER JOIN ManagerProcedure AS MR ON MR.deptor_id=DA.deptor_id
                WHERE MR.manproc_id=@manproc_id AND DA.is_close = false";
                    cmd.AddWithValue("manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Счет счет = new Счет();
                            счет.ID = dr.GetGuid(0).ToString();
                            счет.ПроцедураID = procedureID;
                            счет.Банк = dr.GetString(1);
                            счет.Счёт = dr.GetString(3);
                            data.Add(счет);
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Счет>;
        }


        public IEnumerable<Торги> ВсеТорги(string procedureID)
        {
            // Builds sale records from the ManagerProcedure row itself rather than a separate
            // table. The opening date is procedure_start, the end date is declaration_date when
            // set, and closed gives Завершен. ID is a new random Guid on every call, so it cannot
            // be used to find the same record again.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Торги>();
                    cmd.CommandText = "SELECT procedure_start, declaration_date, closed FROM ManagerProcedure WHERE manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Торги торги = new Торги();
                            торги.ID = System.Guid.NewGuid().ToString();
                            торги.ПроцедураID = procedureID;
                            торги.ДатаОткрытия = dr.GetDateTime(0);
                            if (!dr.IsDBNull(1))
                            {
                                торги.ДатаЗавершения = dr.GetDateTime(1);
                            }
                            торги.Завершен = dr.GetBoolean(2);
                            data.Add(торги);
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Торги>;
        }

        public IEnumerable<Анализ> ВсеАнализы(string procedureID)
        {
            // Lists the procedure's financial analyses created on or after procedure_start.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Анализ>();
                    cmd.CommandText = @"SELECT FZ.finanaliz_id, FZ.date_created, MP.procedure_start FROM (Finanaliz AS FZ 
                    INNER JOIN ManagerProcedure AS MP ON MP.manproc_id=FZ.manproc_id ) WHERE FZ.manproc_id=@manproc_id";
                    cmd.AddWithValue("manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Анализ анализ = new Анализ();
                            int i = 0;
                            анализ.ID = dr.GetGuid(i++).ToString();
                            анализ.Дата = dr.GetDateTime(i++);
                            анализ.ПроцедураID = procedureID;
                            if (анализ.Дата >= dr.GetDateTime(i++))
                            {
                                data.Add(анализ);
                            }
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Анализ>;
        }

        public IEnumerable<Инвентаризация> ВсеИнвентаризации(string procedureID)
        {
            // Derives at most one inventory record from the procedure row, with a new random ID on
            // each call. The entry exists only when inventory_data is set and its parsed date
            // falls on or after procedure_start.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<Инвентаризация>();
                    cmd.CommandText = "SELECT inventory_data, estimate_data, procedure_start FROM ManagerProcedure WHERE manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            if (!dr.IsDBNull(0))
                            {
                                Инвентаризация инв = new Инвентаризация();
                                инв.ID = System.Guid.NewGuid().ToString();
                                string invdata = (!dr.IsDBNull(0)) ? (dr.GetString(0)) : ("");
                                string estdata = (!dr.IsDBNull(1)) ? (dr.GetString(1)) : ("");
                                // Both columns are read as text and split on spaces. For each, the
                                // first token that DateTime.TryParse accepts in the current
                                // culture becomes the date, and the rest is ignored. For example,
                                // a value shaped like 'акт от <date>' yields its date token.
                                string[][] dtext = new string[][] {
                                    invdata.Split(' '),
                                    estdata.Split(' ')
                                };
                                if (dtext.Count() > 0)
                                {
                                    foreach (string d in dtext[0])
                                    {
                                        DateTime r;
                                        if (DateTime.TryParse(d, out r))
                                        {
                                            инв.Дата = Convert.ToDateTime(d);
                                            break;
                                        }
                                    }
                                    foreach (string d in dtext[1])
                                    {
                                        DateTime r;
                                        if (DateTime.TryParse(d, out r))
                                        {
                                            инв.ДатаОценки = Convert.ToDateTime(d);
                                            break;
                                        }
                                    }
                                }
                                инв.ПроцедураID = procedureID;
                                // If no token parsed, Дата stays at default(DateTime), which is
                                // earlier than any real procedure_start, so the entry is dropped.
                                if (инв.Дата >= dr.GetDateTime(2))
                                {
                                    data.Add(инв);
                                }
                            }
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Инвентаризация>;
        }



        public void Восстановить_задачу()
        {
            // Deletes one Task row: the first id returned by TOP 1 on MS Access connections or by
            // LIMIT 1 on others, so the database decides which task goes. An empty Task table
            // makes ExecuteScalar return null, and unboxing that to Guid throws
            // NullReferenceException.
            using (var cmd = connection.CreateCommand())
            {
                string SQLServerDelete = "SELECT TOP 1 id_Task FROM Task";
                string MySQLDelete = "SELECT id_Task FROM Task LIMIT 1";
                if (DB.GetConnectionType(connection) == DB.DBConnectionType.MSAccess)
                {
                    cmd.CommandText = SQLServerDelete;
                }
                else
                {
                    cmd.CommandText = MySQLDelete;
                }
                Guid oTask = (Guid)cmd.ExecuteScalar();
                // The same command is reused. Its text is replaced and its only parameter is added
                // after the select, so the select ran without parameters.
                cmd.CommandText = "DELETE FROM Task Where id_task=@id_task";
                cmd.AddWithValue("@id_task", oTask);
                cmd.ExecuteNonQuery();
            }
        }


        /// <summary>
        /// Добавляет в список принятых решений запись о решении
        /// </summary>
        /// <param name="задача"></param>
        public void Зарегистрировать_решение(IЗадача задача, string taskType)
        {
            // Builds the text stored as short_description. 'Запрос в банк' is replaced by a fixed
            // notice text; any other wording gets ' до ' plus the long date form of К_сроку.
            // Формулировка is part of the format string, so braces in it are read as placeholders.
            // Задача_решена rebuilds the ' до ' form to find the record, so the two must change
            // together.
            string taskDescript =
                ((задача.Формулировка == "Запрос в банк") ?
                    string.Format("Уведомить известных кредиторов о реализации имущества до {0}", задача.К_сроку.ToLongDateString()) :
                string.Format(задача.Формулировка + " до {0}", задача.К_сроку.ToLongDateString()));

            // The placeholders follow the column list, and the AddWithValue calls below keep the
            // same order. A positional provider such as OleDb binds by order, so the three lists
            // must stay aligned.
            StringBuilder SQLString = new StringBuilder();
            SQLString.Append("INSERT INTO Appointments ");
            SQLString.Append("(");
            SQLString.Append("appointment_id, author_id, debtor_id, manproc_id, ");
            SQLString.Append("appointment_date, short_description, done, type, ");
            SQLString.Append("debtor_name, ref_id, tag, priority, ");
            SQLString.Append("task_status, assignee_id, histories, appointment_end_date, ");
            SQLString.Append("updated_date");
            SQLString.Append(") ");
            SQLString.Append("VALUES ");
            SQLString.Append("(");
            SQLString.Append("@appointment_id, @author_id, @debtor_id, @manproc_id, ");
            SQLString.Append("@appointment_date, @short_description, @done, @type, ");
            SQLString.Append("@debtor_name, @ref_id, @tag, @priority, ");
            SQLString.Append("@task_status, @assignee_id, @histories, @appointment_end_date, ");
            SQLString.Append("@updated_date");
            SQLString.Append(")");

            // Picks the date recorded for the decision: ДатаРешения, or today from timeProvider
            // when ДатаРешения is DateTime.MinValue. It is passed as a short date string for three
            // date columns.
            string tskDate = ((задача.ДатаРешения != DateTime.MinValue) ? (задача.ДатаРешения.ToShortDateString()) : (timeProvider.Now.ToShortDateString()));
            using (var cmd = connection.CreateCommand())
            {
                {
                    cmd.CommandText = SQLString.ToString();
                    cmd.AddWithValue("@appointment_id", Guid.NewGuid());
                    cmd.AddWithValue("@author_id", задача.ПостановщикЗадачи);
                    cmd.AddWithValue("@debtor_id", Guid.Empty);
                    cmd.AddWithValue("@manproc_id", new System.Guid(задача.ПроцедураID));
                    cmd.AddWithValue("@appointment_date", tskDate);
                    cmd.AddWithValue("@short_description", taskDescript);
                    // The row is written as done, with task_status 3 and a fresh ref_id. debtor_id
                    // is Guid.Empty rather than the procedure's debtor.
                    cmd.AddWithValue("@done", true);
                    // taskType must be numeric text, or int.Parse throws FormatException.
                    // ВсеРешенныеЗадачи reads only rows of type 2, so Задача_решена can find only
                    // decisions registered with taskType '2'.
                    cmd.AddWithValue("@type", int.Parse(taskType));
                    cmd.AddWithValue("@debtor_name", string.Empty);
                    cmd.AddWithValue("@ref_id", Guid.NewGuid());
                    cmd.AddWithValue("@tag", 0);
                    cmd.AddWithValue("@priority", 0);
                    cmd.AddWithValue("@task_status", 3);
                    cmd.AddWithValue("@assignee_id", задача.ОтветственныйЗаВыполнение);
                    cmd.AddWithValue("@histories", @"[]");
                    cmd.AddWithValue("@appointment_end_date", tskDate);
                    cmd.AddWithValue("@updated_date", tskDate);
                    cmd.ExecuteNonQuery();
                }
            };
        }

        public IЗадача Задача_решена(IЗадача задача)
        {
            // Finds a stored decision whose text equals the ' до ' form that
            // Зарегистрировать_решение writes for the same task, comparing ordinally. Returns null
            // when there is none. The long date form depends on the current culture, so
            // registration and lookup must run under the same culture.
            return ВсеРешенныеЗадачи(задача.ПроцедураID).FirstOrDefault(t => t.Формулировка == string.Format(задача.Формулировка + " до {0}", задача.К_сроку.ToLongDateString()));
        }

        public List<IЗадача> ВсеРешенныеЗадачи(string procedureID)
        {
            // Reads the procedure's Appointments rows of type 2 as completed tasks. Only the
            // wording and date are set on them, not ПроцедураID.
            return RepeatIfDeadlock(MaxDeadLockCount, tr =>
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tr;
                    var data = new List<IЗадача>();
                    cmd.CommandText = "SELECT short_description, appointment_date FROM Appointments WHERE type = 2 AND manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            TasksDB задача = new TasksDB();
                            задача.Формулировка = dr.GetString(0);
                            задача.Статус = Статус.Завершена;
                            if (!dr.IsDBNull(1))
                            {
                                задача.ДатаРешения = dr.GetDateTime(1);
                            }
                            data.Add(задача);
                        }
                    }
                    return data;
                }
            }) as List<IЗадача>;
        }

        public object ПроверитьДатуПубликацииКоммерсанта(string manProcId)
        {
            // Returns true when publication_date is set, boxed as object. RepeatIfDeadlock returns
            // false after using up its attempts, so false here can also mean that every attempt
            // failed.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tdata;
                    cmd.CommandText = "SELECT publication_date FROM ManagerProcedure WHERE manproc_id=@manproc_id";
                    cmd.AddWithValue("manproc_id", new System.Guid(manProcId));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            if (!dr.IsDBNull(0))
                            {
                                return true;
                            }
                        }
                    }
                }

                return false;
            });

        }

        public object ПроверитьДатуПубликацииЕфрсб(string manProcId)
        {
            // Same shape as the publication_date check above, applied to fedresurs_date, with the
            // same two meanings of false. ЗарегистрироватьДатуПубликацииЕФРСБ sets the column it
            // checks.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tdata;
                    cmd.CommandText = "SELECT fedresurs_date FROM ManagerProcedure WHERE manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(manProcId));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            if (!dr.IsDBNull(0))
                            {
                                return true;
                            }
                        }
                    }
                }

                return false;
            });

        }

        public List<IЗадача> ВсеПропущенныеЗадачи(string procedureID)
        {
            // Returns every Appointments row of the procedure, whatever its type or done flag, as
            // a task marked Проигнорирована. A NULL description gets a fixed placeholder wording.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tdata;
                    var data = new List<IЗадача>();
                    cmd.CommandText = "SELECT short_description, appointment_date, manproc_id FROM Appointments WHERE manproc_id=@manproc_id";
                    cmd.AddWithValue("@manproc_id", new System.Guid(procedureID));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            try
                            {
                                TasksDB задача = new TasksDB();
                                задача.Статус = Статус.Проигнорирована;
                                if (!dr.IsDBNull(0))
                                {
                                    задача.Формулировка = dr.GetString(0);
                                }
                                else
                                {
                                    задача.Формулировка = "Не указано краткое описание задачи";
                                }
                                задача.ПроцедураID = dr.GetGuid(2).ToString();
                                // GetDateTime throws on a NULL appointment_date before the
                                // comparison is made. The catch below logs it, and the row is left
                                // out of the result.
                                if (!DBNull.Value.Equals(dr.GetDateTime(1)))
                                {
                                    задача.ДатаРешения = dr.GetDateTime(1);
                                }
                                data.Add(задача);
                            }
                            catch (Exception e)
                            {
                                _log.ErrorFormat("Ошибка при получении пропущенных задач: {0}", e);
                            }
                        }
                    }
                    return data;
                }
            }) as List<IЗадача>;
        }


        #region IDisposable Support
        /// <summary>
        /// Set once Dispose has run, so a second Dispose does nothing.
        /// </summary>
        private bool disposedValue = false;

        /// <summary>
        /// Closes the shared connection only on an explicit Dispose; there is no finalizer path.
        /// The connection came from the constructor or from DB.g_Connection, so anything else using
        /// it sees it closed afterwards.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    connection.Close();
                }

                disposedValue = true;
            }
        }

		// Этот код добавлен для правильной реализации шаблона высвобождаемого класса.
		public void Dispose()
        {
            Dispose(true);
        }
        #endregion

      

        


        /// <summary>
        /// Вытаскивает из БД ID контакта или определяет новый ID для добавления новой записи о должнике
        /// </summary>
        /// <param name="proc">Должник</param>
        /// <returns>ID должника</returns>
        private Guid ПолучитьIdДолжника(GARTARO.Robot.Процедура proc)
        {

            // Reuses a debtor whose inn equals the procedure's ИНН and returns its deptor_id; an
            // empty ИНН matches any debtor stored with an empty inn. Only when none exists is a
            // new Deptor row inserted with Должник.Id, in its own committed transaction.
            using (var query = connection.CreateCommand())
            {
                query.CommandText = "SELECT deptor_id FROM Deptor WHERE inn=@inn";
                query.AddWithValue("@inn", proc.Должник.ИНН);
                object result = query.ExecuteScalar();

                if (result != null)
                    return (Guid)result;
            }

            using (var query = connection.CreateCommand())
            {
                query.CommandText = "INSERT INTO Deptor (deptor_id, fullname, name, inn, manager_type) VALUES (@deptor_id,@fullname,@name,@inn,1)";
                query.AddWithValue("@deptor_id", proc.Должник.Id);
                query.AddWithValue("@fullname", proc.Должник.Наименование);
                query.AddWithValue("@name", proc.Должник.Наименование);
                query.AddWithValue("@inn", proc.Должник.ИНН);
                using (var tr = connection.BeginTransaction())
                {
                    query.Transaction = tr;
                    query.ExecuteNonQuery();
                    tr.Commit();
                }
                // The id returned for a new debtor is parsed from Должник.Id, which must hold Guid
                // text. A bad value throws FormatException after the row is already committed.
                return new System.Guid(proc.Должник.Id);

            }
        }


        /// <summary>
        /// Запись о начале новой процедуры
        /// </summary>
        /// <param name="proc">Данные о процедуре</param>
        /// <returns>ID процедуры</returns>
        public string ЗарегистрироватьПроцедуру(GARTARO.Robot.Процедура proc)
        {

            // Order matters here. First, the procedure type id, a contact and a manager are
            // resolved. The debtor is found or inserted while the insert's parameters are bound,
            // then the ManagerProcedure row is committed, and last, four accounts are created.
            // proc.ID is overwritten with a new id from the guid provider, and that id is
            // returned.
            var manID = System.Guid.NewGuid();
            var contactID = System.Guid.NewGuid();
            Guid procedureID = System.Guid.NewGuid();

            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = @"SELECT procedure_id FROM ProcedureList WHERE shortname=@shortname";
                cmd.AddWithValue("@shortname", proc.тип.Кратко);
                // An unknown short name makes ExecuteScalar return null and the Guid unboxing
                // throw, before anything is written.
                procedureID = (Guid)cmd.ExecuteScalar();
            }

            using (var query = connection.CreateCommand())
            {
                string SQLServerDelete = "SELECT TOP 1 contact_id FROM Contact";
                string MySQLDelete = "SELECT contact_id FROM Contact LIMIT 1";
                if (DB.GetConnectionType(connection) == DB.DBConnectionType.MSAccess)
                {
                    query.CommandText = SQLServerDelete;
                }
                else
                {
                    query.CommandText = MySQLDelete;
                }
                // Any existing contact will do: the first one the database returns becomes both
                // contact_id and newspaper_contact_id of the new procedure. An empty Contact table
                // throws here.
                contactID = (Guid)query.ExecuteScalar();
            }


            using (var query = connection.CreateCommand())
            {
                string SQLServerDelete = "SELECT TOP 1 manager_id FROM Manager";
                string MySQLDelete = "SELECT manager_id FROM Manager LIMIT 1";
                if (DB.GetConnectionType(connection) == DB.DBConnectionType.MSAccess)
                {
                    query.CommandText = SQLServerDelete;
                }
                else
                {
                    query.CommandText = MySQLDelete;
                }
                // Likewise, the first manager row is taken, and the new procedure is tied to
                // whichever one the database returns.
                manID = (Guid)query.ExecuteScalar();
            }


            using (var cmd = connection.CreateCommand())
            {
                var ID = guid.New;
                proc.ID = ID.ToString();
                cmd.CommandText = @"INSERT INTO ManagerProcedure (manager_id, procedure_id, deptor_id, procedure_start, procedure_finish, assigned_manager_date,contact_id, closed, manproc_id, newspaper_contact_id,declaration_date, proc_start_resolute, next_session_date) VALUES (@manager_id,@procedure_id,@deptor_id, @procedure_start,@procedure_finish,@assigned_manager_date, @contact_id,@closed,@manproc_id, @newspaper_contact_id,@declaration_date,@proc_start_resolute, @next_session_date)";

                cmd.AddWithValue("@manager_id", manID);
                cmd.AddWithValue("@procedure_id", procedureID);
                // ПолучитьIdДолжника may insert and commit a Deptor row here, during parameter
                // binding. A later failure of the procedure insert then leaves that debtor behind.
                cmd.AddWithValue("@deptor_id", ПолучитьIdДолжника(proc));
                cmd.AddWithValue("@procedure_start", proc.Дата_начала);
                cmd.AddWithValue("@procedure_finish", proc.Дата_окончания);
                cmd.AddWithValue("@assigned_manager_date", proc.Дата_начала);
                cmd.AddWithValue("@contact_id", contactID);
                cmd.AddWithValue("@closed", false);
                cmd.AddWithValue("@manproc_id", proc.ID);
                cmd.AddWithValue("@newspaper_contact_id", contactID);
                cmd.AddWithValue("@declaration_date", proc.Дата_окончания);
                cmd.AddWithValue("@proc_start_resolute", proc.Дата_результативной_части);
                cmd.AddWithValue("@next_session_date", proc.Дата_судебного_заседания);
                using (var query = connection.BeginTransaction())
                {
                    cmd.Transaction = query;
                    cmd.ExecuteNonQuery();
                    query.Commit();
                }
            }

            // These four names are exactly the ones ПолучитьТипУчетнойГруппы recognises, and
            // ВсеУчетныеГруппы also looks up 'Основной' by name. The inserts run without a
            // transaction, so a failure partway leaves the procedure with only some of its
            // accounts.
            string[] accounts = new string[] { "Основной", "Собственные средства АУ", "Залоговый", "Задатки" };

            for (int i = 0; i < 4; i++)
            {
                using (var query = connection.CreateCommand())
                {
                    query.CommandText = "INSERT INTO Account (account_id,manproc_id,account_name,inreport,is_main) VALUES (@account_id,@manproc_id,@account_name,@inreport,@is_main)";
                    query.AddWithValue("@account_id", System.Guid.NewGuid());
                    query.AddWithValue("@manproc_id", proc.ID);
                    query.AddWithValue("@account_name", accounts[i]);
                    query.AddWithValue("@inreport", 0);
                    query.AddWithValue("@is_main", 0);
                    query.ExecuteNonQuery();
                }

            }
            return proc.ID;
        }


        public string ЗарегистрироватьИсходящее(Исходящее msg)
        {
            // mail_number is one more than the count of the procedure's MailOut rows with is_list
            // false. For example, seven such letters give '8'. The count is read and the row
            // inserted by separate commands.
            var count = 0L;
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT COUNT(*) FROM MailOut WHERE manproc_id=@manproc_id AND is_list=false";
                cmd.AddWithValue("@manproc_id", msg.ПроцедураID);
                count = (int)cmd.ExecuteScalar() + 1;
                // A caller-supplied ID is kept. Only a null ID is replaced by a new id from the
                // guid provider, and that id is what the method returns.
                if (msg.ID == null) msg.ID = guid.New.ToString();
            }
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "INSERT INTO MailOut (mail_id, manproc_id, mail_number, sender, send_date, is_list, is_return, type_request, document_name) VALUES (@mail_id,@manproc_id,@mail_number,@sender,@send_date,false,false,@type_request,@document_name)";
                cmd.AddWithValue("@mail_id", msg.ID);
                cmd.AddWithValue("@manproc_id", msg.ПроцедураID);
                cmd.AddWithValue("@mail_number", count.ToString());
                cmd.AddWithValue("@sender", msg.Получатель);
                cmd.AddWithValue("@send_date", msg.ДатаОтправки);
                cmd.AddWithValue("@type_request", type_request(msg.Тип));
                // Code 0 is the only code whose letters also get a fixed document_name.
                // ВсеИсходящие reads that name to tell code 0 apart from other letters stored
                // under 0.
                if (type_request(msg.Тип) == 0)
                {
                    cmd.AddWithValue("document_name", @"Заявка-договор в Коммерсант");
                }
                else
                {
                    cmd.AddWithValue("document_name", DBNull.Value);
                }
                using (var tr = connection.BeginTransaction())
                {
                    cmd.Transaction = tr;
                    cmd.ExecuteNonQuery();
                    tr.Commit();
                }
                return msg.ID;
            }
        }

        public string ЗарегистрироватьВходящее(Ответ ответ)
        {
            // Numbers incoming letters the same way, counting all MailIn rows of the procedure.
            // The return value is this mail number, not the id; the id stays on ответ.ID.
            var count = 0L;
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT COUNT(*) FROM MailIn WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@manproc_id", ответ.ПроцедураID);
                count = (int)cmd.ExecuteScalar() + 1;
                if (ответ.ID == null) ответ.ID = guid.New.ToString();
            }
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "INSERT INTO MailIn (mail_id, manproc_id, mail_number, sender, receipt_date, reply_id, type_reply) VALUES (@mail_id,@manproc_id,@mail_number,@sender,@receipt_date,@reply_id,@type_reply)";
                cmd.AddWithValue("@mail_id", ответ.ID);
                cmd.AddWithValue("@manproc_id", ответ.ПроцедураID);
                cmd.AddWithValue("@mail_number", count.ToString());
                cmd.AddWithValue("@sender", ответ.Отправитель);
                cmd.AddWithValue("@receipt_date", ответ.ДатаПолучения);
                // With a request id, the reply is linked to the loaded outgoing letter: the
                // letter's ID goes to reply_id, which ОтветНа searches, and its template code goes
                // to type_reply. Without one, reply_id is Guid.Empty and the code comes from
                // ответ.Тип, which must then be a known template.
                if (!string.IsNullOrEmpty(ответ.ЗапросID))
                {
                    var child = Исходящее(ответ.ЗапросID);
                    cmd.AddWithValue("@reply_id", child.ID);
                    cmd.AddWithValue("@type_reply", type_request(child.Тип));
                }
                else
                {
                    cmd.AddWithValue("@reply_id", System.Guid.Empty);
                    cmd.AddWithValue("@type_reply", type_request(ответ.Тип));
                }
                using (var query = connection.BeginTransaction())
                {
                    cmd.Transaction = query;
                    cmd.ExecuteNonQuery();
                    query.Commit();
                }
                return count.ToString();
            }
        }


        public string ЗарегистрироватьПубликацию(Публикация pub)
        {
            // Records a publication by setting newspaper_contact_id to a fixed contact id and
            // setting publication_date on the procedure row, in a committed transaction. The
            // return value is always the constant '1'.
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE ManagerProcedure SET newspaper_contact_id=@newspaper_contact_id, publication_date=@publication_date WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@newspaper_contact_id", new System.Guid("{00000095-0000-0000-0000-000000000000}"));
                cmd.AddWithValue("@publication_date", pub.Дата);
                cmd.AddWithValue("@manproc_id", new System.Guid(pub.ПроцедураID));
                using (var tr = connection.BeginTransaction())
                {
                    cmd.Transaction = tr;
                    cmd.ExecuteNonQuery();
                    tr.Commit();
                }
            }
            return "1";
        }

        public string ЗарегистрироватьКредитора(Кредитор creditor)
        {
            // Adds a Contact row with the name in lastname and the ИНН in middlename, then a
            // CreditorRegistry row with queue 3 linking it to the procedure. The stored and
            // returned ID is the contact id, not the new registry_id; getContactId maps one to the
            // other. Neither insert has a transaction, so a failing second insert leaves the
            // contact in place.
            var contactID = guid.New;
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO Contact (contact_id, lastname, middlename,type_id,sex,isAccredited,bank_is_structured) VALUES (@contact_id,@lastname,@middlename,@type_id,0,0,0)";
                cmd.AddWithValue("@contact_id", contactID);
                cmd.AddWithValue("@lastname", creditor.Наименование);
                cmd.AddWithValue("@middlename", creditor.ИНН);
                cmd.AddWithValue("@type_id", new System.Guid("00000006-0000-0000-0000-000000000000"));
                cmd.ExecuteNonQuery();
            }
            using (var qry = connection.CreateCommand())
            {
                qry.CommandText = "INSERT INTO CreditorRegistry (registry_id, contact_id, queue, manproc_id) VALUES (@registry_id,@contact_id,3,@manproc_id)";
                qry.AddWithValue("@registry_id", System.Guid.NewGuid());
                qry.AddWithValue("@contact_id", contactID);
                qry.AddWithValue("@manproc_id", creditor.процедураId);
                qry.ExecuteNonQuery();
            }

            creditor.ID = contactID.ToString();

            return creditor.ID;
        }

        /// <summary>
        /// Returns the registry_id of the CreditorRegistry row for a contact, taking the first row
        /// returned if there are several. When there is none, unboxing the null result throws
        /// NullReferenceException.
        /// </summary>
        private Guid getContactId(string contact_id)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT registry_id FROM CreditorRegistry WHERE contact_id=@contact_id";
                cmd.AddWithValue("@contact_id", new System.Guid(contact_id));
                return (Guid)cmd.ExecuteScalar();
            }
        }

        public string ЗарегистрироватьТребованиеКредитора(Требование claim)
        {
            // First stamps the creditor registry row with the inclusion date. Then it inserts the
            // claim with both voting flags set, claim_date and receipt_date both taken from
            // ДатаПолучения, and the registry_id obtained through getContactId. The new claim id
            // is written back to claim.ID in 'D' format and returned.
            var claim_id = guid.New;

            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE CreditorRegistry SET date_in=@date_in WHERE registry_id=@registry_id";
                cmd.AddWithValue("@date_in", claim.ДатаВключения);
                cmd.AddWithValue("@registry_id", new System.Guid(claim.КредиторID));
                cmd.ExecuteNonQuery();
            }

            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "INSERT INTO CreditorClaim (claim_id, include, canvote, party_building, registry_id, date_in, claim_date, receipt_date, claim_sum) VALUES (@claim_id,@include,@canvote,@party_building,@registry_id,@date_in,@claim_date,@receipt_date,@claim_sum)";
                cmd.AddWithValue("@claim_id", claim_id);
                cmd.AddWithValue("@include", claim.Включено);
                cmd.AddWithValue("@canvote", true);
                cmd.AddWithValue("@party_building", true);
                cmd.AddWithValue("@registry_id", getContactId(claim.КредиторID));
                cmd.AddWithValue("@date_in", claim.ДатаВключения);
                cmd.AddWithValue("@claim_date", claim.ДатаПолучения);
                cmd.AddWithValue("@receipt_date", claim.ДатаПолучения);
                cmd.AddWithValue("@claim_sum", claim.Сумма);
                cmd.ExecuteNonQuery();

            }

            claim.ID = claim_id.ToString("D");
            return claim.ID;
        }

        /// <summary>
        /// Changes only the claim amount, binding id as text.
        /// </summary>
        public void ОбновитьТребования(string id, decimal sum)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE CreditorClaim SET claim_sum=@claim_sum WHERE claim_id=@claim_id";
                cmd.AddWithValue("@claim_sum", sum);
                cmd.AddWithValue("@claim_id", id);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Changes only the inclusion date, which ВсеТребования reads back as ДатаВключения.
        /// </summary>
        public void ОбновитьТребования(string id, DateTime date)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE CreditorClaim SET date_in=@date_in WHERE claim_id=@claim_id";
                cmd.AddWithValue("@date_in", date);
                cmd.AddWithValue("@claim_id", id);
                cmd.ExecuteNonQuery();
            }
        }

        public string ЗарегистрироватьСобрание(Собрание meeting)
        {
            // Both done and incomplete take the value of Проведено, and ДатаНазначения goes to
            // msgInFedresursDate, which ВсеСобрания reads back. The new id is set on meeting and
            // returned.
            using (var cmd = connection.CreateCommand())
            {
                var ID = guid.New;
                cmd.CommandText = @"INSERT INTO Assembly (assembly_id, type, manproc_id, assembly_date, done, incomplete, inspection_address,msgInFedresursDate) VALUES (@assembly_id,@type,@manproc_id,@assembly_date,@done,@incomplete,@inspection_address,@msgInFedresursDate)";
                cmd.AddWithValue("@assembly_id", ID);
                cmd.AddWithValue("@type", 0);
                cmd.AddWithValue("@manproc_id", new System.Guid(meeting.ПроцедураID));
                cmd.AddWithValue("@assembly_date", meeting.Дата);
                cmd.AddWithValue("@done", meeting.Проведено);
                cmd.AddWithValue("@incomplete", meeting.Проведено);
                cmd.AddWithValue("@inspection_address", 0);
                cmd.AddWithValue("@msgInFedresursDate", meeting.ДатаНазначения);
                cmd.ExecuteNonQuery();
                meeting.ID = ID.ToString();
                return ID.ToString();
            }
        }

        public string ЗарегистрироватьСчёт(Счет account)
        {
            // Creates a Contact for the bank, with the name in lastname and the account number in
            // middlename, then a DeptorAccount row linking it to the procedure's debtor. The
            // debtor is found through Процедура and ПолучитьIdДолжника, which matches by INN and
            // may insert a debtor. Returns the contact id, matching the ID that ВсеСчета reports.
            var contactID = System.Guid.NewGuid();
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO Contact (contact_id, lastname, middlename,type_id,sex,isAccredited,bank_is_structured) VALUES (@contact_id,@lastname,@middlename,@type_id,0,0,0)";
                cmd.AddWithValue("@contact_id", contactID);
                cmd.AddWithValue("@lastname", account.Банк);
                cmd.AddWithValue("@middlename", account.Счёт);
                cmd.AddWithValue("@type_id", new System.Guid("00000006-0000-0000-0000-000000000000"));
                cmd.ExecuteNonQuery();
            }
            using (var cmd = connection.CreateCommand())
            {
                var proc = Процедура(account.ПроцедураID);
                cmd.CommandText = "INSERT INTO DeptorAccount (account_contact_id, deptor_id, account, deptor_account_id) VALUES (@account_contact_id,@deptor_id,@account,@deptor_account_id)";
                cmd.AddWithValue("@account_contact_id", contactID);
                cmd.AddWithValue("@deptor_id", ПолучитьIdДолжника(proc));
                cmd.AddWithValue("@account", account.Счёт);
                cmd.AddWithValue("@deptor_account_id", System.Guid.NewGuid());
                cmd.ExecuteNonQuery();

            }
            return contactID.ToString();
        }

        public void ОбновитьСчёт(Счет account, decimal sum)
        {
            using (var cmd = connection.CreateCommand())
            {
                // Writes the amount into notes of every Account row whose account_name equals
                // account.Счёт, in all procedures.
                cmd.CommandText = "UPDATE Account SET notes=@notes WHERE account_name = @account_name";
                cmd.AddWithValue("@notes", sum);
                cmd.AddWithValue("@account_name", account.Счёт);
                cmd.ExecuteNonQuery();
            }
        }

        public string ЗарегистрироватьФинанализ(Анализ analysis)
        {
            // Creates one analysis row whose created, start and finish dates all equal
            // analysis.Дата, with every other column fixed. Returns the constant '1'.
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "INSERT INTO Finanaliz (finanaliz_id, manproc_id, name, date_created, date_start, date_finish, step, active,autocompute, refinancing_rate ) VALUES (@finanaliz_id,@manproc_id,@name,@date_created,@date_start, @date_finish,@step,@active,@autocompute,@refinancing_rate)";
                cmd.AddWithValue("@finanaliz_id", System.Guid.NewGuid());
                cmd.AddWithValue("@manproc_id", analysis.ПроцедураID);
                cmd.AddWithValue("@name", "Финансовый анализ");
                cmd.AddWithValue("@date_created", analysis.Дата);
                cmd.AddWithValue("@date_start", analysis.Дата);
                cmd.AddWithValue("@date_finish", analysis.Дата);
                cmd.AddWithValue("@step", 0);
                cmd.AddWithValue("@active", 0);
                cmd.AddWithValue("@autocompute", -1);
                cmd.AddWithValue("@refinancing_rate", 0.13);
                cmd.ExecuteNonQuery();
                return "1";
            }
        }

        public string ЗарегистрироватьОценкуСчетов(Инвентаризация inv)
        {
            // Sets only estimate_data. ВсеИнвентаризации later reads this column back as text and
            // parses a date out of it.
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE ManagerProcedure SET estimate_data=@estimate_data WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@estimate_data", inv.ДатаОценки);
                cmd.AddWithValue("@manproc_id", new System.Guid(inv.ПроцедураID));
                cmd.ExecuteNonQuery();
            }
            return "1";
        }

        public string ЗарегистрироватьИнвентаризацию(Инвентаризация inv)
        {
            using (var cmd = connection.CreateCommand())
            {
                // Writes both dates in one update. The values are bound as DateTime, while
                // ВсеИнвентаризации splits them back out of text.
                cmd.CommandText = "UPDATE ManagerProcedure SET estimate_data=@estimate_data, inventory_data=@inventory_data WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@estimate_data", inv.ДатаОценки);
                cmd.AddWithValue("@inventory_data", inv.Дата);
                cmd.AddWithValue("@manproc_id", new System.Guid(inv.ПроцедураID));
                cmd.ExecuteNonQuery();
                return "1";
            }
        }

        public string ЗарегистрироватьТорги(Торги sale)
        {
            using (var cmd = connection.CreateCommand())
            {
                // Stores the opening date in inventory_data and returns the procedure id it was
                // given.
                cmd.CommandText = "UPDATE ManagerProcedure SET inventory_data=@inventory_data WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@inventory_data", sale.ДатаОткрытия);
                cmd.AddWithValue("@manproc_id", new System.Guid(sale.ПроцедураID));
                cmd.ExecuteNonQuery();
                return sale.ПроцедураID;
            }
        }

        public void ЗакрытьТорги(Торги sale)
        {
            using (var cmd = connection.CreateCommand())
            {
                // Stores the end date in declaration_date, the column ВсеТорги reports as
                // ДатаЗавершения.
                cmd.CommandText = "UPDATE ManagerProcedure SET declaration_date=@declaration_date WHERE manproc_id=@manproc_id";
                cmd.AddWithValue("@declaration_date", sale.ДатаЗавершения);
                cmd.AddWithValue("@manproc_id", new System.Guid(sale.ПроцедураID));
                cmd.ExecuteNonQuery();
            }
        }

        public int ПолучитьПоследнююРевизииюЕфрсбСообщения(string debtor_id)
        {
            using (var cmd = connection.CreateCommand())
            {
                // MAX over no rows gives NULL, so a debtor with no messages yields 0. debtor_id is
                // bound as text.
                cmd.CommandText = "SELECT MAX(revision) From ElrolorMessages where debtor_id=@debtor_id";
                cmd.AddWithValue("@debtor_id", debtor_id);
                using (var dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        if (!dr.IsDBNull(0)) return dr.GetInt32(0);
                    }
                }
                return 0;
            }

        }

        public void ДобавитьНовоеОбъявлениеЕФРСБ(string debtorId, Efrsb_message_record msg)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO ElrolorMessages (debtor_id,revision,body,publish_date,message_type,message_number) VALUES (@debtor_id, @revision, @body, @publish_date, @message_type, @message_number)";
                cmd.AddWithValue("@debtor_id", debtorId);
                cmd.AddWithValue("@revision", msg.Revision);
                cmd.AddWithValue("@body", msg.Body);
                // The publish date is stored as a short date string in the current culture.
                cmd.AddWithValue("@publish_date", msg.PublishDate.ToShortDateString());
                cmd.AddWithValue("@message_type", msg.MessageType);
                cmd.AddWithValue("@message_number", msg.MessageNumber);
                cmd.ExecuteNonQuery();
            }
        }

        public IEnumerable<Efrsb_message_record> ВсеЕфрсбСообщения(string debtorId)
        {
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tdata;
                    var data = new List<Efrsb_message_record>();
                    // Uses a ? placeholder, which binds by position, so the name given to
                    // AddWithValue plays no part.
                    cmd.CommandText = @"SELECT debtor_id,revision,body,publish_date,message_type,message_number
                    FROM ElrolorMessages
                    WHERE debtor_id=?";
                    cmd.AddWithValue("debtor_id", new System.Guid(debtorId));
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // debtor_id,revision,body,publish_date,message_type,message_number
                            int i = 0;
                            Efrsb_message_record p = new Efrsb_message_record();
                            // Columns are read in select order. A NULL body, type or number makes
                            // GetString throw, and the whole call fails.
                            p.DebtorId = dr.GetGuid(i++).ToString();
                            p.Revision = dr.GetInt32(i++);
                            p.Body = dr.GetString(i++);
                            p.PublishDate = dr.GetDateTime(i++);
                            p.MessageType = dr.GetString(i++);
                            p.MessageNumber = dr.GetString(i++);
                            data.Add(p);
                        }
                    }
                    return data;
                }
            }) as IEnumerable<Efrsb_message_record>;
        }

        public void ЗарегистрироватьДатуПубликацииКоммерсант(string manProcId, DateTime dt)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE ManagerProcedure SET publication_date=@publication_date WHERE manproc_id=@manproc_id";
                // Sets publication_date, the column that the publication_date check and
                // ВсеПубликации read.
                cmd.AddWithValue("publication_date", dt);
                cmd.AddWithValue("manproc_id", new System.Guid(manProcId));
                cmd.ExecuteNonQuery();
            }
        }

        public void ЗарегистрироватьДатуПубликацииЕФРСБ(string manProcId, DateTime dt)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = "UPDATE ManagerProcedure SET fedresurs_date=@fedresurs_date WHERE manproc_id=@manproc_id";
                // Sets fedresurs_date, the column that ПроверитьПубликациюНаЕфрсб and
                // ПроверитьДатуПубликацииЕфрсб test.
                cmd.AddWithValue("fedresurs_date", dt);
                cmd.AddWithValue("manproc_id", new System.Guid(manProcId));
                cmd.ExecuteNonQuery();
            }
        }

        public void ЗарегистрироватьОсновнойСчет(Счет счет, string id_manproc)
        {
        }

        public Efrsb_message_record ПолучитьЕфрсбСообщение(string debtorId, string type)
        {
            // Returns a message only when exactly one row matches both debtor and type. No rows
            // gives null, and a second row makes the delegate return null at once.
            return RepeatIfDeadlock(MaxDeadLockCount, (tr) =>
            {
                using (var tdata = tr)
                using (var cmd = connection.CreateCommand())
                {
                    cmd.Transaction = tdata;

                    Efrsb_message_record msg = null;

                    cmd.CommandText = "SELECT debtor_id,revision,body,publish_date,message_type,message_number From ElrolorMessages WHERE debtor_id = @debtor_id AND message_type = @message_type";
                    cmd.AddWithValue("debtor_id", new System.Guid(debtorId));
                    cmd.AddWithValue("message_type", type);

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        Boolean only_1 = false;
                        while (dr.Read())
                        {
                            if (!only_1)
                            {
                                msg = new Efrsb_message_record();
                                // j starts at 1 to skip debtor_id; DebtorId is copied from the
                                // argument instead.
                                int j = 1;
                                msg.DebtorId = debtorId;
                                msg.Revision = dr.GetInt32(j++);
                                msg.Body = dr.GetString(j++);
                                msg.PublishDate = dr.GetDateTime(j++);
                                msg.MessageType = dr.GetString(j++);
                                msg.MessageNumber = dr.GetString(j++);
                                only_1 = !only_1;
                            }
							else
							{
								return null;
							}
                        }
                    }
                    return msg;
                }
            }) as Efrsb_message_record;
        }
		/// <summary>
		/// Runs a query delegate inside a fresh ReadCommitted transaction, for up to dcount
		/// attempts, and returns the delegate's result as object for the caller to cast back. Only
		/// an OleDbException whose native code ProcessDeadlockMysqlException accepts leads to
		/// another attempt; any other exception propagates at once. Nothing commits the
		/// transaction, which is disposed uncommitted, and every caller here passes a query-only
		/// delegate.
		/// </summary>
		public object RepeatIfDeadlock(int dcount, Func<IDbTransaction, object> do_with_change)
		{
			DeadlockLogger dlog = null;

			for (int i = 0; i < dcount; i++)
			{
				IDbTransaction tr = null;
				// создание новой транзации
				try
				{
					tr = connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				// если не получается (соединение разорвано), то повторная попытка открыть соединение
				catch
				{
					// When BeginTransaction fails, the instance switches for good to
					// DB.g_Connection and tries once more. A second failure is not caught.
					connection = DB.g_Connection;
					tr = connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				// Disposes the attempt's transaction whether the delegate returns or throws, so
				// each retry starts with a new one.
				using (tr)
				{
					// do something with changes and catch the exception
					try
					{
						return do_with_change.Invoke(tr);
					}

					// если в процессе выполнения запроса происходит зависание
					catch (OleDbException e)
					{
						// The transaction is cast to OleDbTransaction for the rollback. When the
						// handler declines, throw rethrows the original exception with its stack.
						if (!ProcessDeadlockMysqlException(e, (OleDbTransaction)tr, ref dlog))
							throw;
					}
				}
			}

			// Reached only when every attempt ended in a retryable error. Most callers cast the
			// result with as, which turns this boxed false into null. The two publication-date
			// checks hand it back as false, which looks the same as 'no date'.
			return false;
		}

		/// <summary>
		/// Logs the error and always rolls back the current attempt before deciding. It returns
		/// true, meaning retry, only for native error 3997, 3988 or 3983. Any other code makes the
		/// caller rethrow the original exception.
		/// </summary>
		private bool ProcessDeadlockMysqlException(OleDbException e, OleDbTransaction tr, ref DeadlockLogger dlog)
		{
			// The error and its ErrorCode are logged for every OleDbException, whether it is
			// retryable or not.
			_log.Error(e);
			_log.ErrorFormat("MySqlException.Number={0}", e.ErrorCode);
			try
			{
				// Rollback runs before the retry decision. InvalidOperationException, raised when
				// the transaction can no longer be rolled back, is ignored.
				tr.Rollback();
			}
			catch (InvalidOperationException)
			{
			}

			// 3996   проблема MSSQL. Смоделировать: запросы с включенное зеркало и отключить принима порты сервера
			// 3997   Конвертация в тип rowversion была остановлена, так как значение DBTYPE ( 128 - binary) не поддерживается.
			// 3988   Ошибка при передаче данных, исключение время ожидания
			// 3983   Время ожидания истекло.
			int nativeError = (e.Errors.Count > 0) ? e.Errors[0].NativeError : e.ErrorCode;
			// The first provider error's NativeError decides the outcome; when there are no error
			// records, ErrorCode is used in its place.
			if ((3997 == nativeError || 3988 == nativeError) || (3983 == nativeError))
			{
				// dlog is created on the first retryable error and passed by ref, so its count
				// grows across the attempts of one RepeatIfDeadlock call.
				if (dlog == null)
				{
					dlog = new DeadlockLogger();
				}
				dlog.count++;
				return true;

			}

			return false;
		}
	}
}
