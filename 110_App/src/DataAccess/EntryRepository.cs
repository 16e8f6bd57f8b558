using System;
using System.Collections;
using System.Data;
using System.Xml.Serialization;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using GARTARO.DBHelpers;
using log4net;
using System.Collections.Generic;
using GARTARO.Domain;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
namespace DataAccess
{
    /// <summary>
    /// Summary description for Справочник_блокировщика.
    /// </summary>
    [ComVisible(true)]
    public class EntryRepository
    {
        /// <summary>
        /// One logger is shared by all calls, since every member here is static.
        /// </summary>
        private static readonly ILog Log = LogFactory.GetLogger(); 
        /// <summary>
        /// Конструктор
        /// </summary>
        public EntryRepository(){}
        /// <summary>
        /// Создает пустую строку для вставки одной записи в таблицу СведеницВнесенные
        /// </summary>
        /// <param name="aa">Справочник в котром создается запись</param>
        /// <returns>Новая запись</returns>
        public static AccountSet.AccountEntry NewEntry(AccountSet aa)
        {
            // The new row is detached; it is written only after the caller adds it to the table.
            // The Id is set here so the key is known before the insert.
            AccountSet.AccountEntry ab = aa.Entries.NewEntryRow();
            ab.Id = Guid.NewGuid();
            return ab;
        }
        /// <summary>
        /// Объявляет транзакцию и вставляет запись
        /// </summary>
        /// <param name="aa">Заполненная запись</param>
        /// <returns>Идентификатор вставленной записи</returns>
        public static Guid InsertEntry(AccountSet aa, IDbTransaction ab = null)
        {
            DebtorAdapter ac = new DebtorAdapter(ref DbConnectionManager.Connection); 
            DataTable ad;
            Guid ae = default(Guid);
            
            try
            {
                // объявляем транзакцию
                if (ab == null)
                {
                    // The transaction is opened on the shared connection, so every other command
                    // on that connection must also join it until the commit.
                    ac.Transaction = ac.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                    ac.DataAdapter.InsertCommand.Transaction = ac.Transaction;
                }
                else
                {
                    ac.Transaction = ab;
                    ac.DataAdapter.InsertCommand.Transaction = ac.Transaction;
                }
                //
                ad = aa.Entries.GetChanges(DataRowState.Added);
                // GetChanges returns null when no rows are in the Added state. Then nothing is
                // written and Guid.Empty is returned.
                if (!Microsoft.VisualBasic.Information.IsNothing(ad))
                {
                    ac.DataAdapter.Update(aa);
                    // The Id is read from the change copy taken before Update, and only from its
                    // first row. With several added rows, only the first one's Id is returned.
                    ae = ((AccountSet.AccountEntry)ad.Rows[0]).Id;
                }
                // Commit only a transaction this method opened itself. A transaction passed in by
                // the caller is left open for the caller to commit or roll back.
                if (ab == null)
                {
                    ac.Transaction.Commit();
                }
            }
            catch (Exception ag)
            {
                // This records the error in the VB runtime's error state before the exception is
                // wrapped.
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ag);
                Exception af = ag;
                // Roll back only a transaction this method owns, so a failure does not undo the
                // caller's other work in its shared transaction.
                if (ab == null)
                {
                    // если произошла ошибка рвм транзакцию
                    if (ac.Transaction != null)
                    {
                        ac.Transaction.Rollback();
                    }
                }
                // The original exception is kept as the inner exception, so the database error
                // reaches the log under the generic message.
                throw new DataAccessException(StringTable.InsertFailedText(), af);
            }

            return ae;
        }

        /// <summary>
        /// Обновляет записи в таблице СведенияВнесенные
        /// </summary>
        /// <param name="aa">таблица со записями</param>
        public static void UpdateEntries(AccountSet aa)
        {
            DebtorAdapter ab = null;

            try
            {
                ab = new DebtorAdapter(ref DbConnectionManager.Connection); //  Объявляем объект доступа к данным
                ab.Transaction = ab.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted); // объявляем транзакцию
                // Only the update command joins the transaction, so the set passed in should carry
                // modified rows only.
                ab.DataAdapter.UpdateCommand.Transaction = ab.Transaction;
                ab.DataAdapter.Update(aa);
                ab.Transaction.Commit();
            }
            catch (Exception ad)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ad);
                Exception ac = ad;
                ab.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateFailedText(), ac);
            }
        }

        /// <summary>
        /// Обновляет записи в таблице СведенияВнесенные
        /// </summary>
        /// <param name="aa">таблица со записями</param>
        public static void SaveEntries(AccountSet aa)
        {
            DebtorAdapter ab = null;

            try
            {
                ab = new DebtorAdapter(ref DbConnectionManager.Connection); //  Объявляем объект доступа к данным
                ab.Transaction = ab.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted); // объявляем транзакцию
                // All three commands join the transaction because Update may run inserts, updates
                // and deletes in one call; the commit then covers them together.
                ab.DataAdapter.InsertCommand.Transaction = ab.Transaction;
                ab.DataAdapter.UpdateCommand.Transaction = ab.Transaction;
                ab.DataAdapter.DeleteCommand.Transaction = ab.Transaction;
                ab.DataAdapter.Update(aa);
                ab.Transaction.Commit();
            }
            catch (Exception ad)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ad);
                Exception ac = ad;
                ab.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateFailedText(), ac);
            }
        }

        /// <summary>
        /// Запоняет таблицу Сведения внесенные
        /// </summary>
        /// <returns>Таблица Сведения внесенные</returns>
        public static AccountSet LoadAll()
        {
            try
            {
                DebtorAdapter aa = new DebtorAdapter(ref DbConnectionManager.Connection);
                AccountSet ab = new AccountSet();
                aa.DataAdapter.SelectCommand = aa.SecondaryCommand;
                aa.DataAdapter.Fill(ab);
                return ab;
            }
            catch (Exception ae)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ae);
                Exception ad = ae;
                throw new DataAccessException(StringTable.LoadAllFailedText(), ad);
            }
        }

        //---------------------- Выборка сведений внесенных по идентификатору сведения

        /// <summary>
        /// Запоняет таблицу Сведения внесенные выборкой по идентификатору Сведения, созданный в этом же справочнике
        /// </summary>
        /// <param name="aa">идентификатор сведения</param>
        /// <returns>Таблица Сведенияы</returns>
        public static AccountSet LoadById(Guid aa, IDbConnection ab = null)
        {
            
            try
            {
                if (ab == null)
                {
                    // With no connection given, the shared connection is used.
                    ab = DbConnectionManager.Connection;
                }
                DebtorAdapter ac = new DebtorAdapter(ref ab);
                AccountSet ad = new AccountSet();
                ac.DataAdapter.SelectCommand = ac.get_SelectCommand();
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.RequestIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception ag)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ag);
                Exception af = ag;
                throw new DataAccessException(StringTable.LoadFailedText(), af);
            }
        }

        /// <summary>
        /// Запоняет таблицу Сведения внесенные выборкой по идентификтору сведения
        /// и идентификатору заявления
        /// </summary>
        /// <param name="aa">идентификатор сведения</param>
        /// <param name="ab">идентификатор заявки</param>
        /// <returns>Таблица Сведенияы</returns>
        public static AccountSet LoadByIds(Guid aa, Guid ab)
        {
            try
            {
                DebtorAdapter ac = new DebtorAdapter(ref DbConnectionManager.Connection);
                AccountSet ad = new AccountSet();
                ac.DataAdapter.SelectCommand = ac.get_InsertCommand();
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.RequestIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.SecondIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ab)));
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception ag)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ag);
                Exception af = ag;
                throw new DataAccessException(StringTable.LoadFailedText(), af);
            }
        }

        //---------------------- Выборка сведений внесенных по идентификатору сведения
        //---------------------- получение при формировании заявлений-требований в конкурсной массе

        /// <summary>
        /// Запоняет таблицу Сведения внесенные выборкой по идентификтору сведения
        /// и идентификатору транзакции
        /// </summary>
        /// <param name="aa">идентификатор сведения</param>
        /// <param name="ab">идентификатор транзакции</param>
        /// <returns>Таблица Сведенияы</returns>
        public static AccountSet LoadWithTransaction(Guid aa, IDbTransaction ab = null)
        {
           
            // A warning is logged on every call, before any query runs.
            Log.WarnFormat(StringTable.LoadWarningFormat(), (object)(typeof(EntryRepository).Name));

            try
            {
                DebtorAdapter ac = new DebtorAdapter(ref DbConnectionManager.Connection);
                AccountSet ad = new AccountSet();
                ac.DataAdapter.SelectCommand = ((AdapterBase)ac).get_SelectCommand();
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.KeyIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                // When a transaction is passed, the select joins it, so rows written earlier in
                // that same transaction are read before they are committed. The transaction must
                // belong to the shared connection the adapter is built on.
                if (ab != null) { ac.DataAdapter.SelectCommand.Transaction = ab; }	// сделано 26 мая, что бы при формировании документов подтягивался редактриуемый сведения, который может быть не закоммичен
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception ag)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ag);
                Exception af = ag;
                throw new DataAccessException(StringTable.LoadWithTransactionFailedText(), af);
            }
        }

        //---------------------- Метод получения идентификаторов документов для сведения с указанным идентификатором  

        /// <summary>
        /// Метод получения идентификаторов документов для сведения с указанным идентификатором  
        /// </summary>
        /// <param name="aa">Идентификатор сведения для которого требуется получить перечень идентификаторов его документов</param>
        /// <returns>Список идентификаторов</returns>
        public static IEnumerable<string> ReadNames(Guid aa)
        {
            string ab = StringTable.DocumentIdsQuery();
            try
            {
                using (IDbCommand ac = DbConnectionManager.Connection.CreateCommand())
                {
                    ac.CommandText = ab;
                    DbAdapterHelper.AddValueParameter(ac, StringTable.DocumentOwnerParameter(), aa);
                    // Each value is converted with the VB runtime conversion, so the list holds
                    // text even when the column is not a string.
                    using IDataReader ad = ac.ExecuteReader();
                    List<string> ae = new List<string>();
                    while (ad.Read())
                    {
                        object af = RuntimeHelpers.GetObjectValue(ad[StringTable.DocumentIdColumn()]);
                        ae.Add(Conversions.ToString(af));
                    }
                    return ae;
                }
            }
            catch (Exception ai)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ai);
                Exception ah = ai;
                throw new DataAccessException(StringTable.DocumentIdsFailedText(), ah);
            }
        }

        //---------------------- Выборка сведений внесенных по идентификатору элемента Конкурсная масса
        /// <summary>
        /// Запоняет таблицу Сведения внесенные выборкой по идентификатору Конкурсной массы
        /// </summary>
        /// <param name="aa">идентификатор сведения</param>
        /// <returns>Таблица Сведенияы</returns>
        public static AccountSet FindByKey(Guid aa)
        {
            try
            {
                DebtorAdapter ab = new DebtorAdapter(ref DbConnectionManager.Connection);
                AccountSet ac = new AccountSet();
                ab.DataAdapter.SelectCommand = ab.get_UpdateCommand();
                DbAdapterHelper.AddValueParameter(ab.DataAdapter.SelectCommand, StringTable.RequestIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                ab.DataAdapter.Fill(ac);
                return ac;
            }
            catch (Exception af)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(af);
                Exception ae = af;
                throw new DataAccessException(StringTable.LoadFailedText(), ae);
            }
        }

        //---------------------- Получение всех сведений заявки с достораенными именами для активов и обязательств

        /// <summary>
        /// мнотда возвращает список соаржащий СВЕДЕНИЯ ВНЕСЕННЫЕ + ИМЕНА СВЕДЕНИЙ (ЭЛЕМЕНТОВ КОНКУРСНОЙ МАССЫ)
        /// </summary>
        /// <param name="aa">Идентификатор заявки</param>
        /// <returns>Список объектов object</returns>
        public static List<object> BuildItemList(Guid aa)
        {
            AccountSet ab = new AccountSet();
            DebtorAdapter ac;
            Exception ad;
            try
            {
                ac = new DebtorAdapter(ref DbConnectionManager.Connection);
                ac.DataAdapter.SelectCommand = ac.get_SelectCommand();
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.RequestIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                // Load errors are wrapped and rethrown here. Errors while building the list below
                // are not wrapped and reach the caller as they are.
                ac.DataAdapter.Fill(ab);
            }
            catch (Exception aj)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(aj);
                ad = aj;
                throw new DataAccessException(StringTable.LoadFailedText(), ad);
            }

            List<object> ae = new List<object>();
            IEnumerator af = default(IEnumerator);
            try
            {
                // Only the first table of the filled set is walked.
                af = ab.EntryTables[0].Rows.GetEnumerator();
                while (af.MoveNext())
                {
                    AccountSet.AccountEntry ag = (AccountSet.AccountEntry)af.Current;
                    // This runs one contact lookup per entry and takes the first contact row, so
                    // every entry needs an existing contact or the indexer throws.
                    BankContactCollection.ContactRow ah = AddressRepository.LoadByKey(ag.ContactId, (IDbTransaction)null, (IDbConnection)null).Contacts[0];
                    // The bools become the boxed integers 1 and 0. The balance text is filled only
                    // when HasBalance is true and the column is not null; otherwise it is null.
                    // The address is joined from postal code, region, city and street.
                    object ai = new Record10<string, string, string, string, string, string, string, object, object, string>(ag.Number, ah.Name, ah.ShortName, TextUtils.JoinParts(ah.PostalCode, ah.Region, ah.City, ah.Street, TextUtils.JoinMode.Standard), ah.TaxNumber, ah.RegistrationNumber, ah.Phone, Interaction.IIf(ag.IsSecured, (object)1, (object)0), Interaction.IIf(ag.HasBalance, (object)1, (object)0), (ag.HasBalance && !ag.IsBalanceNull()) ? RecordHelper.GetRowString((DataRow)ag, StringTable.BalanceColumn(), RecordHelper.AuditKind.Empty) : null);
                    // Secured entries go to the front of the list, others to the end. Because each
                    // secured row is inserted at index 0, secured rows come out in reverse load
                    // order: rows A, B, C with A and C secured give C, A, B.
                    if (ag.IsSecured)
                    {
                        ae.Insert(0, RuntimeHelpers.GetObjectValue(ai));
                    }
                    else
                    {
                        ae.Add(RuntimeHelpers.GetObjectValue(ai));
                    }
                }
            }
            finally
            {
                // The non-generic enumerator is disposed only if it implements IDisposable, which
                // matches the pattern foreach would produce.
                if (af is IDisposable)
                {
                    (af as IDisposable).Dispose();
                }
            }
            return ae;
        }

        //---------------------- Получение сведений по идентификатору заявки и порядковому номеру внесенного документа во вкладке документ

        /// <summary>
        /// Запоняет таблицу Сведения внесенные выборкой по идентификатору Конкурсной массы
        /// и проядковому номеру документа во вкладке Документ страницы заявки
        /// </summary>
        /// <param name="aa">идентификатор сведения</param>
        /// <param name="ab">порядковый номер документа</param>
        /// <returns>Таблица Сведенияы</returns>
        public static AccountSet LoadByIdAndCode(Guid aa, int ab)
        {
            DebtorAdapter ac = null;

            try
            {
                ac = new DebtorAdapter(ref DbConnectionManager.Connection); //  Объявляем объект доступа к данным
                AccountSet ad = new AccountSet();
                ac.DataAdapter.SelectCommand = ac.SelectDebtorCommand;
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.RequestIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.DocumentNumberParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ab)));
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception af)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(af);
                Exception ae = af;
                throw new DataAccessException(StringTable.LoadByNumberFailedText(), ae);
            }
        }

        //---------------------- получение состояния записи сведения внесенного 

        /// <summary>
        /// Возвращает состояние записи Сведения внесенные (содержит удаленную строку или нет)
        /// </summary>
        /// <param name="aa">идентификатор сведения в заявке</param>
        /// <returns>Логическое состояние</returns>
        public static bool Exists(Guid aa)
        {
            try
            {
                DebtorAdapter ae = new DebtorAdapter(ref DbConnectionManager.Connection);
                // The parameter is added to the adapter's own delete command, and that command is
                // run directly as a scalar query.
                DbAdapterHelper.AddValueParameter(ae.get_DeleteCommand(), StringTable.LocalText649(), aa);
                object ab = RuntimeHelpers.GetObjectValue(ae.get_DeleteCommand().ExecuteScalar());
                // A missing row (null) and a NULL column value (DBNull) both count as false; any
                // other scalar counts as true.
                return ab != null && !ab.Equals(DBNull.Value);
            }
            catch (Exception ag)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ag);
                Exception ad = ag;
                throw new DataAccessException(StringTable.ExistsFailedText(), ad);
            }
        }

        /// <summary>
        /// Загружает сведения по идентификатору
        /// </summary>
        /// <param name="aa">Идентификатор сведения</param>
        /// <returns>Набор данных со сведениями</returns>
        public static AccountSet LoadByFilter(Guid aa)
        {
            DebtorAdapter ab = null;
            try
            {
                ab = new DebtorAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(ab.UpdateCommand, StringTable.LocalText649(), aa);
                AccountSet ac = new AccountSet();
                ab.DataAdapter.SelectCommand = ab.UpdateCommand;
                ab.DataAdapter.Fill(ac);
                return ac;
            }
            catch (Exception af)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(af);
                Exception ae = af;
                throw new DataAccessException(StringTable.LoadByFilterFailedText(), ae);
            }
        }

        //---------------------- Работа с таблицей сведений вносимых в реестр
        /// <summary>
        /// Загружает все сведения вносимые в реестр
        /// </summary>
        /// <param name="aa">Идентификатор сведения</param>
        /// <returns>Набор данных со сведениями</returns>
        public static AccountSet LoadFiltered(Guid aa)
        {
            try
            {
                DebtorAdapter ab = new DebtorAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(ab.DeleteCommand, StringTable.LocalText649(), aa);
                AccountSet ac = new AccountSet();
                ab.DataAdapter.SelectCommand = ab.DeleteCommand;
                DbAdapterHelper.AddValueParameter(ab.DataAdapter.SelectCommand, StringTable.LocalText649(), aa);
                ab.DataAdapter.Fill(ac);
                return ac;
            }
            catch (Exception af)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(af);
                Exception ae = af;
                throw new DataAccessException(StringTable.LoadFilteredFailedText(), ae);
            }
        }
        /// <summary>
        /// Возвращает записи о кредиторах и дебиторах по заявке (возможно нужно будет возвращать и дебиторов/кредиторов для списка состава имущества/обязательств)
        /// </summary>
        /// <param name="aa">Идентификатор заявки</param>
        /// <returns>Таблица записей СведенияВнесенные</returns>
        private static AccountSet LoadCategorizedEntries(Guid aa)
        {
            DebtorAdapter ab = null;
            try
            {
                ab = new DebtorAdapter(ref DbConnectionManager.Connection);
                ab.DataAdapter.SelectCommand = ab.SelectWithAppointNotClosedByManprocIdCommand();
                DbAdapterHelper.AddValueParameter(ab.DataAdapter.SelectCommand, StringTable.LocalText649(), aa);
                AccountSet ac = new AccountSet();
                ab.DataAdapter.Fill(ac);
                return ac;
            }
            catch (Exception af)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(af);
                Exception ae = af;
                // The message is built from two resource texts joined together, with no separator
                // between them.
                var message = new System.Text.StringBuilder();
                message.Append(StringTable.LoadCategorizedFailedText());
                message.Append(StringTable.LoadCategorizedFailedDetails());
                throw new DataAccessException(message.ToString(), ae);
            }
        }

        /// <summary>
        /// Возвращает все записи для сведения кредиторов и дебиторов по заявке всех составов имущества
        /// </summary>
        /// <param name="aa">Идентификатор заявки</param>
        /// <returns>Таблица записей уже сгенерированных по определенному алгоритму</returns>
        public static AccountSet LoadWithGroups(Guid aa)
        {
            return SelectByGroups(LoadCategorizedEntries(aa), aa);
        }
        /// <summary>
        /// Возвращает все записи для сведения кредиторов и дебиторов по заявке первого состава имущества
        /// </summary>
        /// <param name="aa">Таблица записей уже сгенерированных по определенному алгоритму</param>
        /// <param name="ab">Идентификатор заявки</param>
        /// <returns>Возвращает все записи для сведения кредиторов и дебиторов по заявке первого состава имущества</returns>
        private static AccountSet SelectByGroups(AccountSet aa, Guid ab)
        {
            AccountSet ad = new AccountSet();
            AccountDataSet ac = AccountRepository.LoadAccountDataOnConnection(ab, (IDbTransaction)null, (IDbConnection)null);
            IEnumerator<AccountDataSet.AccountRow> ae = default(IEnumerator<AccountDataSet.AccountRow>);
            try
            {
                ae = ac.Accounts.GetEnumerator();
                while (ae.MoveNext())
                {
                    AccountDataSet.AccountRow af = ae.Current;
                    if ((!af.IsGroupNull()))
                    {
                        // GroupCode is cast straight to the enum. Codes other than zero,
                        // NotDefined, Cashbox and the three mapped groups make ToProcessStage
                        // throw ArgumentException, and that exception leaves LoadWithGroups
                        // unwrapped.
                        AccountingGroupsEnum ag = (AccountingGroupsEnum)af.GroupCode;
                        // The result follows the order of the accounts, not of the entries. Two
                        // accounts with the same group copy the same entry twice.
                        AccountSet.AccountEntry ah = FindByGroup(aa, ag);
                        if (ah!=null)
                        {
                            AccountSet.AccountEntry ai = ad.Entries.NewEntryRow();
                            // The values are copied into a new row of a separate set, so the
                            // source set is not changed. The copy is in the Added state.
                            ai.ItemArray = ah.ItemArray;
                            ad.Entries.AddEntryRow(ai);
                        }
                    }
                }
            }
            finally
            {
                if (ae != null)
                {
                    ae.Dispose();
                }
            }
            return ad;
        }
        /// <summary>
        /// Возвращает запись для сведения кредиторов и дебиторов
        /// определенной категории (возможно нужно будет возвращать и дебиторов/кредиторов для списка состава имущества/обязательств)
        /// </summary>
        /// <param name="aa">Таблица записей, для сортировки</param>
        /// <param name="ab">Идентификатор категории записи</param>
        /// <returns>Запись соответствующая категории или null</returns>
        private static AccountSet.AccountEntry FindByGroup(AccountSet aa, AccountingGroupsEnum ab)
        {
            IEnumerator<AccountSet.AccountEntry> ae = default(IEnumerator<AccountSet.AccountEntry>);
            AccountSet.AccountEntry ac;
            // A zero group and the NotDefined and Cashbox groups have no matching entry and return
            // null without a scan.
            if (ab == 0)
            {
                ac = null;
            }
            else
            {
                // пересекаемся по категоиям как числами
                if (ab == AccountingGroupsEnum.NotDefined || ab == AccountingGroupsEnum.Cashbox)
                {
                    ac=null;
                }
                else
                {
                    // The mapping is done once before the scan so it is not repeated for every
                    // row.
                    RecordHelper.ProcessStage af = ToProcessStage(ab);
                    try
                    {
                        ae = aa.Entries.GetEnumerator();
                        while (ae.MoveNext())
                        {
                            AccountSet.AccountEntry ag = ae.Current;
                            // Categories are compared as integers, so a change to the ProcessStage
                            // numbering changes which entries match. Rows with a null category are
                            // skipped, and the first match wins.
                            if ((!ag.IsCategoryCodeNull()) && ag.CategoryCode==(int)af)
                            {
                                return ag;
                            }
                        }
                    }
                    finally
                    {
                        if (ae != null)
                        {
                            ae.Dispose();
                        }
                    }
                    ac = null;
                }
            }
            return ac;
        }

        /// <summary>
        /// Преобразует общий enum категорий в кредиторов, дебиторов и обеспеченных требований
        /// </summary>
        /// <param name="aa">Категория как enum</param>
        /// <returns>Категория как перечисление</returns>
        private static RecordHelper.ProcessStage ToProcessStage(AccountingGroupsEnum aa)
        {
            AccountingGroupsEnum ab = aa;
            RecordHelper.ProcessStage ac;
            // Only these three groups map to a stage. Every other value throws, so callers must
            // filter out the groups they do not handle first.
            switch (ab)
            {
                case AccountingGroupsEnum.DebtorsFounds:
                    ac = RecordHelper.ProcessStage.Debtors;
                    break;
                case AccountingGroupsEnum.Makings:
                    ac = RecordHelper.ProcessStage.Creditors;
                    break;
                case AccountingGroupsEnum.Mortgage:
                    ac = RecordHelper.ProcessStage.Secured;
                    break;
                default:
                    throw new ArgumentException(StringTable.UnknownGroupText());
            }
            return ac;
        }
        //---------------------- получение сведений делаанл выборки по категории кредиторы, дебиторы, обеспеченные

        /// <summary>
        /// Запоняет таблицу Сведения внесенные выборкой по категории кредиторы, дебиторы, обеспеченные
        /// и идентификатору заявления
        /// </summary>
        /// <param name="aa">категория как строка</param>
        /// <param name="ab">идентификатор заявки</param>
        /// <returns>Таблица Сведенияы</returns>
        public static AccountSet LoadByNameAndId(string aa, Guid ab)
        {
            try
            {
                DebtorAdapter ac = new DebtorAdapter(ref DbConnectionManager.Connection);
                AccountSet ad = new AccountSet();
                ac.DataAdapter.SelectCommand = ac.InsertCommand;
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.CategoryParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(aa)));
                DbAdapterHelper.AddValueParameter(ac.DataAdapter.SelectCommand, StringTable.RequestIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ab)));
                ac.DataAdapter.Fill(ad);
                return ad;
            }
            catch (Exception ag)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ag);
                Exception af = ag;
                throw new DataAccessException(StringTable.LoadFailedText(), af);
            }
        }
    }

    /// <summary>
    /// Summary description for Дебитор.
    /// </summary>
    [ComVisible(true)]
    public class DebtorCategories
    {
        /// <summary>
        /// These are const strings, so their values are compiled into the assemblies that use them.
        /// Changing a label requires rebuilding those callers.
        /// </summary>
        public const string LiquidatedDebtor = "ликвидируемый должник";
        public const string AbsentDebtor = "отсутствующий должник";
        public const string TownFormingOrganization = "градообразующая организация";
        public const string AgriculturalOrganization = "сельскохозяйственная организация";
        public const string StrategicOrganization = "стратегическая организация";
        public const string UncategorizedDebtor = "должник не относится к отдельным категориям должников-юридических лиц";
        public const string Developer = "застройщик";
        public const string IndividualPerson = "Физическое лицо";
    }

    /// <summary>
    /// Summary description for Кредитор.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class DebtorRecord
    {
        public string Code;
        public string Title;
        public Guid Key;
        public DebtorRecord(){}
        /// <summary>
        /// The values are stored exactly as given, without checks.
        /// </summary>
        public DebtorRecord(string aa, string ab, Guid ac)
        {
            this.Code = aa;
            this.Title = ab;
            this.Key = ac;
        }
    }

    /// <summary>
    /// Public fields and a parameterless constructor are what XmlSerializer needs to read and write
    /// this type.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class RecordList
    {
        /// <summary>
        /// Each item of the ArrayList is written as a "list" element typed as DebtorRecord. An item
        /// of any other type fails serialization.
        /// </summary>
        [XmlElement("list", typeof(DebtorRecord))]
        public ArrayList Items;
    }

    /// <summary>
    /// Summary description for Сравнитель_кредиторов.
    /// </summary>
    [ComVisible(true)]
    public class GuidComparer : IComparer
    {
        public int Compare(object aa, object ab)
        {
            DebtorRecord ad = (DebtorRecord)aa;
            DebtorRecord ac = (DebtorRecord)ab;
            // Sorting is by Guid value order only, not by Code or Title. Items that are not
            // DebtorRecord throw InvalidCastException.
            return ad.Key.CompareTo(ac.Key);
        }
    }
}
