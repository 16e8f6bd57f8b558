/*
 * Reads manager procedures from the database through plain ADO.NET commands. ReadAll runs one
 * joined query and turns each row into a ProcedureItem via ReadItem, and CountAll returns the row
 * count of the ManagerProcedure table. The connection is used as given and is never opened or
 * closed here.
 */
namespace Dialogs
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using App.Data5;

    /// <summary>
    /// Чтение процедур управляющих из базы данных.
    /// </summary>
    public class ManagerProcedureDao
    {
        /// <summary>
        /// Запрос списка процедур.
        /// </summary>
        private const string SelectSql = "SELECT MP.manproc_id, D.name, D.inn, PL.shortname FROM (ManagerProcedure as MP LEFT JOIN Deptor as D ON MP.deptor_id = D.deptor_id) LEFT JOIN ProcedureList as PL ON MP.procedure_id = PL.procedure_id";

        /// <summary>
        /// Запрос количества процедур.
        /// </summary>
        private const string CountSql = "SELECT COUNT(*) FROM ManagerProcedure";

        /// <summary>
        /// Получить все процедуры.
        /// </summary>
        /// <param name="connection">Подключение к базе данных.</param>
        /// <returns>Список процедур.</returns>
        public List<ProcedureItem> ReadAll(IDbConnection connection)
        {
            // The using blocks dispose the command and the reader even if reading throws. An empty
            // result yields an empty list, not null.
            List<ProcedureItem> result = new List<ProcedureItem>();
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = SelectSql;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        ProcedureItem item = this.ReadItem(reader);
                        result.Add(item);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Получить количество процедур.
        /// </summary>
        /// <param name="connection">Подключение к базе данных.</param>
        /// <returns>Количество процедур.</returns>
        public int CountAll(IDbConnection connection)
        {
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = CountSql;
                object value = command.ExecuteScalar();
                // A missing or DBNull scalar is reported as zero procedures.
                if (value == null || DBNull.Value.Equals(value))
                {
                    return 0;
                }

                // Some providers return COUNT(*) as a boxed 64-bit value, and unboxing that
                // straight to int throws InvalidCastException, so it is unboxed as long first; a
                // boxed 42L becomes 42. A boxed type other than long or int fails the final cast.
                if (value is long)
                {
                    return (int)(long)value;
                }

                return (int)value;
            }
        }

        /// <summary>
        /// Прочитать процедуру из текущей строки.
        /// </summary>
        /// <param name="reader">Читатель данных.</param>
        /// <returns>Процедура.</returns>
        private ProcedureItem ReadItem(IDataReader reader)
        {
            ProcedureItem item = new ProcedureItem();
            // Because of the LEFT JOINs, name, inn and shortname may be NULL when a procedure has
            // no matching debtor or procedure type. Such columns are skipped, so the property
            // keeps its default value.
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                // Columns are matched by name rather than position, so their order does not matter
                // and unknown columns are ignored.
                switch (reader.GetName(i))
                {
                    case "manproc_id":
                        item.ProcedureId = reader.GetGuid(i);
                        break;
                    case "name":
                        item.DebtorName = reader.GetString(i);
                        break;
                    case "inn":
                        item.DebtorInn = reader.GetString(i);
                        break;
                    case "shortname":
                        item.ShortProcedureType = reader.GetString(i);
                        break;
                }
            }

            return item;
        }
    }
}
