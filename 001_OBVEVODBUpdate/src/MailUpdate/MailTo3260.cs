using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Text;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using log4net;

namespace OBVEVO.DBUpdate.MailUpdate
{
    /// <summary>
    /// Класс обновляющий структуру для устранения рассинхронизации связей 
    /// между контрагентами и исходящими
    /// </summary>
    public class MailTo3260
    {
        /// <summary>
        /// Объект записи событий 
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof (MailTo3260));

        /// <summary>
        /// соединение с БД постоянно меняется от расположения выбранной БД
        /// </summary>
        private IDbConnection conn;

        /// <summary>
        /// Транзакция
        /// </summary>
        private IDbTransaction trans;

        /// <summary>
        /// Список идентификаторов исходящих, которые не связаны с контрагентами
        /// </summary>
        private List<Guid> missingMailOutList;



        /// <summary>
        /// Метод обновлении структуры
        /// </summary>
        /// <param name="connection">Текущее подключение к, как правило,  Firebird'у </param>
        /// <param name="updateTrans">Транзакция обновления</param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            // The logged version range is text only and is not checked.
            log.Info("Начало обновления данных делопроизводства 3.250.1--3.260");

            conn = connection;
            trans = updateTrans;

            // обновляем данные таблицы MailOut
            missingMailOutList = GetMissingMailOuts();
            RemoveIncorrectContactMailOut();
            AddMailOutContactFK();

            log.Info("Завершили обновление данных делопроизводства");
        }

        #region Работа с БД

        /// <summary>
        /// Обновление таблицы исходящих писем 
        /// </summary>
        private void RemoveIncorrectContactMailOut()
        {
            try
            {
                // One UPDATE per letter inside the same transaction; an empty list means no
                // statements and the key is added directly.
                foreach (var mailOutID in missingMailOutList)
                {
                    RemoveContactFromMailOut(mailOutID);
                }
            }
            catch (Exception ex)
            {
                // The inner DBUpdateException is wrapped again, and the first failing letter stops
                // the loop.
                throw new Exception("Ошибка при обновлении данных делопроизводства до версии 3.26", ex);
            }
        }

        /// <summary>
        /// Сбрасываем контрагента у исходящего письма
        /// </summary>
        /// <param name="mailID">Идентификатор письма</param>
        private void RemoveContactFromMailOut(Guid mailID)
        {
            try
            {
                using (IDbCommand cmd = GetRemMailOutContactCmd(mailID))
                {
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при обновлении исходящего", ex);
            }
        }

        /// <summary>
        /// Получаем список исходящих писем, необходимых обновить
        /// </summary>
        /// <returns></returns>
        private List<Guid> GetMissingMailOuts()
        {
            var retVal = new List<Guid>();

            // Picks letters that have a contact_id with no matching Contact row; letters whose
            // contact_id is null are excluded, since they need no change.
            string cmdStr = "SELECT MO.mail_id " +
                "FROM MailOut AS MO " +
                "LEFT JOIN Contact AS C ON C.contact_id = MO.contact_id " +
                "WHERE C.contact_id is null AND MO.contact_id is not null";
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = cmdStr;
                    cmd.Transaction = trans;
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Casting to Guid assumes the provider returns mail_id as a Guid.
                            var id = (Guid)reader[0];
                            retVal.Add(id);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException(
                    "Произошла ошибка при получении исходящих", ex);
            }
            return retVal;
        }

        /// <summary>
        /// Добавление целостности связи между исходящими и контрагентами
        /// </summary>
        private void AddMailOutContactFK()
        {
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.Transaction = trans;
                    // An OleDb connection is treated as Firebird and any other connection as
                    // PostgreSQL. The two scripts differ only in the DEFERRABLE clause.
                    if (conn is OleDbConnection)
                        cmd.CommandText = GetDropRelQueryFb();
                    else
                        cmd.CommandText = GetDropRelQueryPgSQL();
                    // Adding the constraint fails if it already exists, so running this step again
                    // throws.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании связи исходящих и контрагентов", ex);
            }
        }

        #endregion

        #region Создание Query для обновления БД

        /// <summary>
        /// Query для уточнения связи в таблице колонки исходящих между исходящими и контрагентами
        /// </summary>
        /// <param name="mailID">иднтификатор исходящего письма</param>
        /// <returns>Запровление на выполнение</returns>
        private IDbCommand GetRemMailOutContactCmd(Guid mailID)
        {
            // The caller disposes the command after running it.
            IDbCommand cmd = conn.CreateCommand();
            // иногда контрагента полностью удалить никак нельзя и остаются 
            // записи в MailOut которые указывают не существующего контрагента
            // ставим поле контрагента по-умолчанию null
            cmd.CommandText = "UPDATE MailOut SET contact_id = null WHERE mail_id = @mail_id";
            // The parameter is added by name, so the provider must support named parameters.
            AddParameter(cmd, "@mail_id", DbType.Guid, mailID);
            cmd.Transaction = trans;
            return cmd;
        }

        /// Query на создание внешнего ключа между таблицами распоряжений (mailOut)
        /// и таблицы контрагентов (Contact). Следствие обновление - при обновлении
        /// идентификатора контрагента из таблицы Contact, данные 
        /// автоматически обновятся (on update cascade), 
        /// так же при удалении контрагента из сравочника контрагентов
        /// контрагент не удалится, так как есть ссылка на тондт контрагента в исходящих,
        /// у этого же распоряжения в таблице исходящий аналогичный контрагент стоит null
        private string GetDropRelQueryFb()
        {
            // ON DELETE SET NULL means deleting a contact clears the link in MailOut instead of
            // blocking the delete; ON UPDATE CASCADE carries a changed contact_id into MailOut.
            var sb = new StringBuilder();
            sb.Append("ALTER TABLE MailOut ");
            sb.Append("ADD CONSTRAINT MailOut_FK_Contact ");
            sb.Append("FOREIGN KEY (contact_id) REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE SET NULL;");
            return sb.ToString();
        }

        /// Query на создание внешнего ключа между таблицами распоряжений (mailOut)
        /// и таблицы контрагентов (Contact). Следствие обновление - при обновлении
        /// идентификатора контрагента из таблицы Contact, данные 
        /// автоматически обновятся (on update cascade), 
        /// так же при удалении контрагента из сравочника контрагентов
        /// контрагент не удалится, так как есть ссылка на тондт контрагента в исходящих,
        /// у этого же распоряжения в таблице исходящий аналогичный контрагент стоит null
        private string GetDropRelQueryPgSQL()
        {
            var sb = new StringBuilder();
            sb.Append("ALTER TABLE MailOut ");
            sb.Append("ADD CONSTRAINT MailOut_FK_Contact ");
            // INITIALLY IMMEDIATE checks at each statement by default; a transaction may defer the
            // check until commit.
            sb.Append("FOREIGN KEY (contact_id) REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE SET NULL DEFERRABLE INITIALLY IMMEDIATE;");
            return sb.ToString();
        }

        #endregion Создание Query для обновления БД

        /// <summary>
        /// Добавляем параметр (для обновления БД)
        /// </summary>
        /// <param name="cmd">комманда к которой добавляем параметр</param>
        /// <param name="parName">имя параметра</param>
        /// <param name="dbType">тип данных параметра</param>
        /// <param name="val">значение параметра</param>
        private void AddParameter(IDbCommand cmd, string parName, DbType dbType, object val)
        {
            // Sets the value directly, unlike the SourceColumn binding used with DataAdapter
            // updates.
            IDbDataParameter dp = cmd.CreateParameter();
            dp.ParameterName = parName;
            dp.DbType = dbType;
            dp.Value = val;
            cmd.Parameters.Add(dp);
        }
    }
}
