/*
 * Reads, inserts, updates and deletes rows of the CreditorRegistry table for current claims,
 * joining Contact for the creditor's name, INN and type when reading. The class translates queue
 * numbers between two forms. Callers work with queues 1 to 5, while the database stores them as 11
 * to 15. Every read converts stored values through MapQueue, and every write converts through
 * MapToDBQueue. All methods share the one connection given to the constructor and can join a
 * caller's transaction. Any failure inside a method's try block is rethrown as DAOException, with
 * the original exception kept as the inner exception.
 */
using GARTARO.CurrentClaims.Data.Models;
using GARTARO.DBHelpers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace GARTARO.CurrentClaims.Data.DAO
{
    /// <summary>
    /// DAO для работы с реестром кредиторов текущих требований
    /// </summary>
    public class CurCreditorRegistryDAO
    {
        /// <summary>
        /// Stored queue codes for queues 1 to 5. MapQueue and MapToDBQueue convert through these
        /// constants, and the read query filters on them, so changing a value changes all three in
        /// step.
        /// </summary>
        private const int DB_QUEUE_1 = 11;
        private const int DB_QUEUE_2 = 12;
        private const int DB_QUEUE_3 = 13;
        private const int DB_QUEUE_4 = 14;
        private const int DB_QUEUE_5 = 15;

        /// <summary>
        /// Ссылка на установленное соединение с БД
        /// </summary>
        private IDbConnection _conn;

        /// <summary>
        /// Id типа контрагента "Физическое лицо"
        /// </summary>
        private readonly Guid PhysicalPersonTypeId = new Guid("00000001-0000-0000-0000-000000000000");


        /// <summary>
        /// Конструктор DAO
        /// </summary>
        /// <param name="conn">Ссылка на установленное соединение с БД</param>
        public CurCreditorRegistryDAO(IDbConnection conn)
        {
            // The connection is kept as given; nothing in this class opens, closes or disposes it,
            // so the caller owns its lifetime and state.
            _conn = conn;
        }


        /// <summary>
        /// Возвращает записи о кредиторах по Id хода выполнения процедуры
        /// </summary>
        /// <param name="manprocId">Id хода выполнения процедуры</param>
        /// <param name="tr">Транзакция</param>
        /// <returns></returns>
        public IEnumerable<CurCreditorRegistry> GetCreditorsByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            // The SELECT lists every column that ReadCurCreditorRegistry recognises by name; a
            // column left out here leaves the matching property at its default.
            StringBuilder sbQuery = new StringBuilder();

            sbQuery.Append("SELECT ");
            sbQuery.Append("CR.registry_id, CR.contact_id, CR.creditor_no, CR.number_line, ");
            sbQuery.Append("CR.queue, CR.manproc_id, CR.save_changed_date, CR.date_in, ");
            sbQuery.Append("C.lastname, C.firstname, C.middlename, C.type_id, C.inn ");
            sbQuery.Append("FROM CreditorRegistry CR ");
            sbQuery.Append("INNER JOIN Contact C ");
            sbQuery.Append("ON C.contact_id = CR.contact_id ");
            sbQuery.Append("WHERE CR.manproc_id = @manproc_id ");
            // The IN list is built from the constants, not from input, giving "IN
            // (11,12,13,14,15)". Rows with any other stored queue are skipped here, so they never
            // reach MapQueue, which would throw on them.
            sbQuery.AppendFormat("AND CR.queue IN ({0},{1},{2},{3},{4})", DB_QUEUE_1, DB_QUEUE_2, DB_QUEUE_3, DB_QUEUE_4, DB_QUEUE_5);

            List<CurCreditorRegistry> resultList = new List<CurCreditorRegistry>();

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();

                    // A command is attached to a transaction only when one is passed; otherwise it
                    // runs without an explicit transaction on the connection.
                    if (tr != null)
                        cmd.Transaction = tr;

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Each row becomes a new object; the whole result is buffered in a
                            // list before return, so the reader is closed when the method returns.
                            CurCreditorRegistry item = ReadCurCreditorRegistry(reader);

                            resultList.Add(item);
                        }
                    }
                }

                return resultList;
            }
            catch (Exception ex)
            {
                // Errors raised while mapping rows, such as an ArgumentException from MapQueue,
                // are wrapped here too.
                throw new DAOException("Произошла ошибка при получении записей о кредиторе по процедуре.", ex);
            }
        }

        /// <summary>
        /// Возвращает записи о кредиторах по Id хода выполнения процедуры и номеру очереди
        /// </summary>
        /// <param name="manprocId">Id хода выполнения процедуры</param>
        /// <param name="queue">1,2,3,4,5.</param>
        /// <param name="tr">Транзакция</param>
        /// <returns></returns>
        public IEnumerable<CurCreditorRegistry> GetCreditorsByManprocIdAndQueue(Guid manprocId, int queue, IDbTransaction tr = null)
        {
            // The query is the same as in GetCreditorsByManprocId except for the queue filter,
            // which compares with one parameter instead of the fixed IN list.
            StringBuilder sbQuery = new StringBuilder();

            sbQuery.Append("SELECT ");
            sbQuery.Append("CR.registry_id, CR.contact_id, CR.creditor_no, CR.number_line, ");
            sbQuery.Append("CR.queue, CR.manproc_id, CR.save_changed_date, CR.date_in, ");
            sbQuery.Append("C.lastname, C.firstname, C.middlename, C.type_id, C.inn ");
            sbQuery.Append("FROM CreditorRegistry CR ");
            sbQuery.Append("INNER JOIN Contact C ");
            sbQuery.Append("ON C.contact_id = CR.contact_id ");
            sbQuery.Append("WHERE CR.manproc_id = @manproc_id ");
            sbQuery.AppendFormat("AND CR.queue = @queue");

            List<CurCreditorRegistry> resultList = new List<CurCreditorRegistry>();

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();

                    if (tr != null) cmd.Transaction = tr;

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    // The caller's queue number (1 to 5) is turned into the stored code first, so
                    // queue 2 queries for 12. A number outside 1 to 5 throws ArgumentException
                    // before the query runs, and the catch below rethrows it as DAOException.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@queue", DbType.Int16, MapToDBQueue(queue));

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            CurCreditorRegistry item = ReadCurCreditorRegistry(reader);

                            resultList.Add(item);
                        }
                    }
                }

                return resultList;
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении записей о кредиторе по процедуре.", ex);
            }
        }

        /// <summary>
        /// Заполняет объект данными из строки результирующего набора SQL-запроса
        /// </summary>
        /// <param name="reader">Строка результирующего набора, содержащая поля в том числе, 
        /// необходимые для инициализации объекта</param>
        /// <returns>Созданный объект</returns>
        private CurCreditorRegistry ReadCurCreditorRegistry(IDataReader reader)
        {
            CurCreditorRegistry item = new CurCreditorRegistry();

            // Columns are matched by name, not by position, so the reader works with any SELECT
            // that uses these column names, and it ignores extra columns.
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // NULL columns are skipped, so the matching property keeps whatever value a new
                // CurCreditorRegistry starts with.
                if (reader.IsDBNull(i)) continue;

                switch (reader.GetName(i))
                {
                    case "registry_id":
                        item.RegistryId = reader.GetGuid(i);
                        break;
                    case "contact_id":
                        item.ContactId = reader.GetGuid(i);
                        break;
                    case "creditor_no":
                        item.CreditorNo = reader.GetInt32(i);
                        break;
                    case "number_line":
                        item.NumberLine = reader.GetInt32(i);
                        break;
                    case "queue":
                        // The stored queue column is read as a 16-bit integer on PostgreSQL and as
                        // a byte on the other provider. Either way the value is widened into the
                        // short Queue property before mapping.
                        if (DBCommandsHelper.IsPostgresql(_conn))
                        {
                            short queue = reader.GetInt16(i);
                            item.Queue = queue;
                        }
                        else //ОРАКЛ
                        {
                            byte queue = reader.GetByte(i);
                            item.Queue = queue;
                        }
                        // Queue is first filled with the raw stored code and then replaced by its
                        // number. For example, a stored 13 becomes 3. An unknown code throws here.
                        item.Queue = MapQueue(item.Queue);
                        break;
                    case "manproc_id":
                        item.ManprocId = reader.GetGuid(i);
                        break;
                    case "save_changed_date":
                        item.SaveChangedDate = reader.GetDateTime(i);
                        break;
                    case "lastname":
                        item.ContactLastName = reader.GetString(i);
                        break;
                    case "firstname":
                        item.ContactFirstName = reader.GetString(i);
                        break;
                    case "middlename":
                        item.ContactMiddleName = reader.GetString(i);
                        break;
                    case "type_id":
                        // Only the type identifier is compared; a creditor is flagged as a
                        // physical person when type_id equals PhysicalPersonTypeId. A NULL type_id
                        // leaves the flag at its default.
                        item.IsPhysicalPerson = reader.GetGuid(i) == PhysicalPersonTypeId;
                        break;
                    case "date_in":
                        item.DateIn = reader.GetDateTime(i);
                        break;
                    case "inn":
                        item.INN = reader.GetString(i);
                        break;
                }
            }

            return item;
        }

        /// <summary>
        /// Преобразует значение очереди из БД в номер очереди: 1,2,3,4,5.
        /// </summary>
        /// <param name="dbQueue">Значение очереди в БД: 11,12,13,14,15.</param>
        /// <returns>1,2,3,4,5.</returns>
        private short MapQueue(short dbQueue)
        {
            // The mapping is one to one: 11 to 1, 12 to 2, up to 15 to 5. The case labels use the
            // constants, so they follow any change to them.
            switch (dbQueue)
            {
                case DB_QUEUE_1:
                    return 1;

                case DB_QUEUE_2:
                    return 2;

                case DB_QUEUE_3:
                    return 3;

                case DB_QUEUE_4:
                    return 4;

                case DB_QUEUE_5:
                    return 5;

                default:
                    // Any other code, including 0, throws instead of returning a default queue.
                    throw new ArgumentException(string.Format("Неверный номер очереди реестра текущих требований (очередь в базе: {0}).", dbQueue));
            }
        }

        /// <summary>
        /// Преобразует номер очереди в значение, записываемое в очередь в БД.
        /// </summary>
        /// <param name="queue">1,2,3,4,5.</param>
        /// <returns>11,12,13,14,15.</returns>
        private short MapToDBQueue(int queue)
        {
            // The int overload casts to short and then uses the same switch, so both overloads
            // accept only 1 to 5.
            return MapToDBQueue((short)queue);
        }

        /// <summary>
        /// Преобразует номер очереди в значение, записываемое в очередь в БД.
        /// </summary>
        /// <param name="queue">1,2,3,4,5.</param>
        /// <returns>11,12,13,14,15.</returns>
        private short MapToDBQueue(short queue)
        {
            // This is the inverse of MapQueue: 1 to 11 through 5 to 15. A queue of 0, such as one
            // never set on a new object, throws.
            switch (queue)
            {
                case 1:
                    return DB_QUEUE_1;

                case 2:
                    return DB_QUEUE_2;

                case 3:
                    return DB_QUEUE_3;

                case 4:
                    return DB_QUEUE_4;

                case 5:
                    return DB_QUEUE_5;

                default:
                    throw new ArgumentException(string.Format("Неверный номер очереди реестра текущих требований (очередь: {0}).", queue));
            }
        }

        /// <summary>
        /// Добавляет запись о кредиторе
        /// </summary>
        /// <param name="creditor">Объект</param>
        /// <param name="tr">Транзакция</param>
        /// <returns>Возвращает Id новой записи</returns>
        public Guid AddCreditor(CurCreditorRegistry creditor, IDbTransaction tr = null)
        {
            // The INSERT also writes root_id and part, which are not in the model. date_in is not
            // written, so the database decides its value.
            StringBuilder sbQuery = new StringBuilder();

            sbQuery.Append("INSERT INTO CreditorRegistry ( ");
            sbQuery.Append("registry_id, contact_id, creditor_no, number_line, ");
            sbQuery.Append("queue, manproc_id, save_changed_date, root_id, part ");
            sbQuery.Append(") VALUES (");
            sbQuery.Append("@registry_id, @contact_id, @creditor_no, @number_line, ");
            sbQuery.Append("@queue, @manproc_id, @save_changed_date, @root_id, @part");
            sbQuery.Append(")");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();

                    if (tr != null)
                        cmd.Transaction = tr;

                    // An identifier the caller already set is kept, so links built to it before
                    // saving stay valid. Only Guid.Empty gets a fresh Guid, which is written back
                    // to the object so the caller sees the stored key.
                    var id = creditor.RegistryId != Guid.Empty ? creditor.RegistryId : Guid.NewGuid();
                    if (creditor.RegistryId == Guid.Empty) // RegistryId может быть проинициализирован для связи при создании объекта в методе FormData
                        creditor.RegistryId = id;

                    DBCommandsHelper.AddParameterWithValue(cmd, "@registry_id", DbType.Guid, id);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@contact_id", DbType.Guid, creditor.ContactId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_no", DbType.Int64, creditor.CreditorNo);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@number_line", DbType.Int64, creditor.NumberLine);
                    // MapToDBQueue runs while the parameters are built, before ExecuteNonQuery. An
                    // invalid Queue therefore aborts the insert without touching the table.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@queue", DbType.Int16, MapToDBQueue(creditor.Queue));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, creditor.ManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@save_changed_date", DbType.DateTime, DBCommandsHelper.DbValue(creditor.SaveChangedDate));
                    // A new record is its own root: root_id repeats registry_id, and part is fixed
                    // at 0.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@root_id", DbType.Guid, id);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@part", DbType.Int32, 0);

                    cmd.ExecuteNonQuery();

                    // The returned id is the same value that was written to the object's
                    // RegistryId when that property was empty.
                    return id;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при добавлении записи о кредиторе.", ex);
            }
        }

        /// <summary>
        /// Редактирование записи о кредиторе (редактируются следующие поля: CONTACT_ID, CREDITOR_NO, 
        /// NUMBER_LINE, QUEUE, SAVE_CHANGED_DATE, MANPROC_ID)
        /// </summary>
        /// <param name="creditor">Объект</param>
        /// <param name="tr">Транзакция</param>
        public void EditCreditor(CurCreditorRegistry creditor, IDbTransaction tr = null)
        {
            StringBuilder sbQuery = new StringBuilder();

            // Only the listed columns change. root_id, part and date_in are left as they were set
            // on insert.
            sbQuery.Append("UPDATE CreditorRegistry SET ");
            sbQuery.Append("contact_id = @contact_id, ");
            sbQuery.Append("creditor_no = @creditor_no, ");
            sbQuery.Append("number_line = @number_line, ");
            sbQuery.Append("queue = @queue, ");
            sbQuery.Append("manproc_id = @manproc_id, ");
            sbQuery.Append("save_changed_date = @save_changed_date ");
            sbQuery.Append("WHERE registry_id = @registry_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();

                    if (tr != null) cmd.Transaction = tr;

                    DBCommandsHelper.AddParameterWithValue(cmd, "@contact_id", DbType.Guid, creditor.ContactId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@creditor_no", DbType.Int64, creditor.CreditorNo);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@number_line", DbType.Int64, creditor.NumberLine);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@queue", DbType.Int16, MapToDBQueue(creditor.Queue));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, creditor.ManprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@save_changed_date", DbType.DateTime, DBCommandsHelper.DbValue(creditor.SaveChangedDate));
                    DBCommandsHelper.AddParameterWithValue(cmd, "@registry_id", DbType.Guid, creditor.RegistryId);

                    // The affected-row count is ignored, so an unknown RegistryId updates nothing
                    // and raises no error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при редактировании записи о кредиторе.", ex);
            }
        }

        /// <summary>
        /// Удаляет записи кредиторов из реестра
        /// </summary>
        /// <param name="registryIdList">Коллекция Id записей о кредиторах</param>
        /// <returns></returns>
        public int DeleteCreditorsList(IEnumerable<Guid> registryIdList)
        {
            IDbTransaction tr = null;
            try
            {
                // This overload owns its transaction. It opens one at ReadCommitted, so the delete
                // either commits as a whole or is rolled back.
                tr = _conn.BeginTransaction(IsolationLevel.ReadCommitted);

                var result = DeleteCreditorsList(registryIdList, tr);

                //Закрытие транзакции
                tr.Commit();
                return result;
            }
            catch (DAOException ex)
            {
                // A DAOException can only come from the inner delete, which runs after
                // BeginTransaction, so tr is set here. The exception is passed on unwrapped after
                // rollback.
                tr.Rollback();
                throw ex;
            }
            catch (Exception ex)
            {
                // The null check covers a failure in BeginTransaction itself, when no transaction
                // exists to roll back.
                if (tr != null) tr.Rollback();

                throw new DAOException("Произошла ошибка при удалении кредиторов текущих требований.", ex);
            }
        }

        /// <summary>
        /// Удаляет записи кредиторов из реестра (метод используется для удаления записей в транзакции вне класса, напр., из TextLoader)
        /// </summary>
        /// <param name="registryIdList">Коллекция Id записей о кредиторах</param>
        /// <param name="tr">Транзакция</param>
        /// <returns></returns>
        public int DeleteCreditorsList(IEnumerable<Guid> registryIdList, IDbTransaction tr)
        {
            // A null or empty list returns 0 without building a command or touching the database.
            if (registryIdList == null || !registryIdList.Any())
                return 0; // если список пустой, то нет смысла удалять записи (вернее выполнять DELETE запрос, 
                          // т.к. пользователь возможно удалил все записи, и зачем тогда было выполнять запрос?)
            

            IDbCommand cmd = _conn.CreateCommand();
            // The transaction is assigned unconditionally. Passing null runs the delete outside
            // any transaction.
            cmd.Transaction = tr;

            StringBuilder sbQuery = new StringBuilder();
            sbQuery.Append("DELETE FROM CreditorRegistry ");

            // The sequence is enumerated several times here: by Any, by Count, and then by the
            // loop or by First.
            int count = registryIdList.Count();
            if (count > 1) //несколько условий
            {
                List<string> conditionList = new List<string>();

                int i = 0;
                //Исп. i, потому что paramName должен быть уникальным для каждого элемента в этом конкретном запросе
                //при одном вызове метода.
                foreach (var item in registryIdList)
                {
                    // Parameter names get the item's index, so three ids give "WHERE registry_id
                    // IN (@registry_id0, @registry_id1, @registry_id2)". Every id is bound as a
                    // parameter and never pasted into the SQL text. Duplicate ids just repeat in
                    // the list.
                    string paramName = string.Format("@registry_id{0}", i);

                    DBCommandsHelper.AddParameterWithValue(cmd, paramName, DbType.Guid, item);

                    conditionList.Add(paramName);

                    i++;
                }

                sbQuery.Append("WHERE registry_id IN (");
                sbQuery.Append(string.Join(", ", conditionList));
                sbQuery.Append(")");
            }
            else //одно условие
            {
                // With exactly one id, a plain equality is used, with the same parameter name the
                // list form gives its first item.
                sbQuery.Append("WHERE registry_id = @registry_id0");

                DBCommandsHelper.AddParameterWithValue(cmd, "@registry_id0", DbType.Guid, registryIdList.First());
            }

            //Финал
            cmd.CommandText = sbQuery.ToString();

            try
            {
                // The command is disposed once it has run. Only exceptions from executing it are
                // wrapped in DAOException below.
                using (cmd)
                {
                    // The result is the number of rows the database reports as deleted, which can
                    // be less than the number of ids given.
                    return cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при удалении кредиторов текущих требований.", ex);
            }
        }

        /// <summary>
        /// Удаление записи о кредиторе
        /// </summary>
        /// <param name="registryId">Id записи в реестре кредиторов</param>
        /// <param name="tr">Транзакция</param>
        public void DeleteCreditor(Guid registryId, IDbTransaction tr = null)
        {
            // This deletes by primary key alone. Rows sharing this record's root_id are not
            // touched.
            string sbQuery = "DELETE FROM CreditorRegistry WHERE registry_id = @registry_id";

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbQuery;

                    if (tr != null)
                        cmd.Transaction = tr;

                    DBCommandsHelper.AddParameterWithValue(cmd, "@registry_id", DbType.Guid, registryId);

                    // No check is made on the affected count, so deleting a missing id completes
                    // silently.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при удалении записи о кредиторе.", ex);
            }
        }
    }
}
