using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GARTARO.Data.CS;
using GARTARO.Data.CS.ProcedureRegister.DAO;

namespace AccountCreation
{
    using OBVEVO.Data;

    /// <summary>
    /// Класс, представляющий доступ к данным по процедурам
    /// </summary>
    class ProcedureDao : RegisterDAO
    {
        /// <summary>
        /// Типы процедур из "Наблюдение"/"1918-Временн"/"1918-Временн"
        /// </summary>
        private readonly Guid[] CourtProcedureTypesFromMonitoring = new Guid[] 
        { 
            new Guid("{00000005-0000-0000-0000-000000000000}"),
            new Guid("{00000006-0000-0000-0000-000000000000}"),
            new Guid("{00000007-0000-0000-0000-000000000000}"), 
            new Guid("{00000008-0000-0000-0000-000000000000}"),
            new Guid("{00000009-0000-0000-0000-000000000000}"),
            new Guid("{0000000A-0000-0000-0000-000000000000}"), 
            new Guid("{0000000B-0000-0000-0000-000000000000}") 
        };

        /// <summary>
        /// Полный список типов процедур для банротства физических лиц(4.0)
        /// </summary>
        private readonly Guid[] PhysicalBankruptcyTypes = new Guid[]
        {
            new Guid("{00000009-0000-0000-0000-000000000000}"),
            new Guid("{0000000A-0000-0000-0000-000000000000}"),
            new Guid("{0000000B-0000-0000-0000-000000000000}")
        };

        /// <summary>
        /// Инициализирует новый экземпляр класса, представляющего доступ к данным по процедурам
        /// </summary>
        /// <param name="conn">Подключение к функциональному архиву</param>
        public ProcedureDao(IDbConnection conn)
            : base(conn)
        {
        }

        /// <summary>
        /// Получает сведения о процедуре по ее идентификатору
        /// </summary>
        /// <param name="procId">Идентификатор процедуры</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывает исключение, если возникла ошибка при получении типа процедуры по идентификатору</exception>
        public ProcedureDS GetProcedureById(Guid procId, IDbTransaction trans)
        {
            // The same Guid list repeats three types also held in PhysicalBankruptcyTypes; the two
            // arrays must be kept consistent.
            try
            {
                ProcedureDS ds = new ProcedureDS();
                // The query reads the ProcedureList table but fills the dataset table named
                // Procedure.
                IDbCommand selCmd = Common.CreateSelectByGuidCommand(_connection, "ProcedureList", "procedure_id", procId);
                using (selCmd)
                {
                    selCmd.Transaction = trans;
                    // The command is disposed after the fill; the dataset stays usable because it
                    // holds the data in memory.
                    Common.FillDataSet(selCmd, "Procedure", ds);
                }
                return ds;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении сведений о типе процедуры по идентификатору", ex);
            }
        }

        /// <summary>
        /// Получает сведения о должнике по его идентификатору
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывает исключение, если возникла ошибка при получении сведений о должнике по идентификатору</exception>
        public DeptorDS GetDebtorById(Guid debtorId, IDbTransaction trans)
        {
            try
            {
                DeptorDS ds = new DeptorDS();
                // заполним сведения о должнике
                // заполнение FillDataSetByGuidID используется для типизированного набора данных
                FillDataSetByGuidID("Deptor", "deptor_id", debtorId, ds, trans);
                return ds;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении сведений о должнике по идентификатору", ex);
            }
        }

        /// <summary>
        /// Получает идентификатор должника по его ИНН и наименованию
        /// </summary>
        /// <param name="fullName">Полное наименование должника</param>
        /// <param name="name">Наименование должника</param>
        /// <param name="innNumber">ИНН должника</param>
        /// <param name="trans">Транзакция</param>
        public System.Guid FindDebtorIdByInnAndName(string fullName, string name, string innNumber, IDbTransaction trans)
        {
            // Either empty name or an empty INN gives Guid.Empty without touching the database, so
            // Guid.Empty means "not found" to callers.
            if (String.IsNullOrEmpty(fullName) || String.IsNullOrEmpty(name))
                return Guid.Empty;

            if (String.IsNullOrEmpty(innNumber))
                return Guid.Empty;

            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT deptor_id FROM Deptor ");
            sql.Append("WHERE (fullname = @fullname ");
            // "name" needs brackets on SQL Server but not on PostgreSQL, so the quoting depends on
            // the provider.
            sql.AppendFormat("OR {0} = @name) ", Common.IsNpgsqlConnection(_connection) ? "name" : "[name]");
            sql.Append("AND inn = @inn");

            try
            {
                using (IDbCommand selCmd = _connection.CreateCommand())
                {
                    selCmd.CommandText = sql.ToString();
                    selCmd.Transaction = trans;
                    Common.AddParameter(selCmd, "@fullname", fullName);
                    Common.AddParameter(selCmd, "@name", name);
                    Common.AddParameter(selCmd, "@inn", innNumber);
                    using (IDataReader dataReader = selCmd.ExecuteReader())
                    {
                        // With several matches only the first row read is returned, and the query
                        // has no ORDER BY.
                        return (dataReader.Read() && !dataReader.IsDBNull(0)) ? dataReader.GetGuid(0) : Guid.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении ID должника по ИНН и наименованию", ex);
            }
        }

        /// <summary>
        /// Определяет наличие процедуры для указанного арбитражного управляющего и должника
        /// </summary>
        /// <param name="managerId">Идентификатор арбитражного управляющего</param>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="trans">Транзакция</param>
        public Boolean HasManagerDebtorLink(Guid managerId, Guid debtorId, IDbTransaction trans)
        {
            StringBuilder sql = new StringBuilder();

            // PostgreSQL COUNT(*) is bigint; the cast keeps the (int) unboxing below valid.
            if (Common.IsNpgsqlConnection(_connection))
                sql.Append("SELECT COUNT(*)::int FROM ManagerDeptor ");
            else
                sql.Append("SELECT COUNT(*) FROM ManagerDeptor ");

            sql.Append("WHERE manager_id = @manager_id AND deptor_id = @deptor_id");

            // This method has no try/catch, so provider exceptions reach the caller unwrapped,
            // unlike the other methods here.
            using (IDbCommand selCmd = _connection.CreateCommand())
            {
                selCmd.CommandText = sql.ToString();
                selCmd.Transaction = trans;
                Common.AddTypedParameter(selCmd, "@manager_id", DbType.Guid, managerId);
                Common.AddTypedParameter(selCmd, "@deptor_id", DbType.Guid, debtorId);
                Object value = selCmd.ExecuteScalar();
                if (!Common.IsDBNull(value))
                    return (int)value > 0;
                else
                    return false;
            }
        }

        /// <summary>
        /// Получает сведения об управляющем по его идентификатору
        /// </summary>
        /// <param name="managerId">Идентификатор управляющего</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывает исключение, если возникла ошибка при получении сведений об управляющем по идентификатору</exception>
        public ManagerDS GetManagerById(Guid managerId, IDbTransaction trans)
        {
            try
            {
                ManagerDS ds = new ManagerDS();
                FillDataSetByGuidID("Manager", "manager_id", managerId, ds, trans);
                return ds;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении сведений об управляющем по идентификатору", ex);
            }
        }

        /// <summary>
        /// Получает основные идентификаторы процедуры по идентификатору арбитража
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывает исключение, если возникла ошибка при получении идентификаторов процедуры по идентификатору арбитража</exception>
        public ManagerProcedureDS GetManagerProcedureKeys(Guid manProcId, IDbTransaction trans)
        {
            try
            {
                ManagerProcedureDS ds = new ManagerProcedureDS();
                string[] fieldNames = new string[] { "manproc_id", "deptor_id", "procedure_id", "manager_id" };
                // Only the four key columns are selected; other ManagerProcedure columns stay
                // empty in the dataset.
                IDbCommand selCmd = Common.CreateSelectByGuidCommandWithColumns(_connection, "ManagerProcedure", (IEnumerable<String>)fieldNames, "manproc_id", manProcId);
                using (selCmd)
                {
                    selCmd.Transaction = trans;
                    Common.FillDataSet(selCmd, "ManagerProcedure", ds);
                }
                return ds;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении основных идентификаторов процедуры", ex);
            }
        }

        /// <summary>
        /// Заполняет набор данных по идентификатору типа Guid
        /// </summary>
        /// <param name="tableName">Наименование таблицы</param>
        /// <param name="fieldName">Наименование поля идентификатора таблицы</param>
        /// <param name="id">Идентификатор для применения в условиях WHERE</param>
        /// <param name="ds"><see cref="System.Data.DataSet"/> для которого будет заполняться набор данных</param>
        /// <param name="trans">Транзакция</param>
        private void FillDataSetByGuidID(string tableName, string fieldName, Guid id, DataSet ds, IDbTransaction trans)
        {
            // The dataset table filled is named the same as the database table.
            IDbCommand selCmd = Common.CreateSelectByGuidCommand(_connection, tableName, fieldName, id);
            using (selCmd)
            {
                selCmd.Transaction = trans;
                Common.FillDataSet(selCmd, tableName, ds);
            }
        }

        /// <summary>
        /// Проверяет процедуру банкротство физических лиц? (Тип процедуры из "Наблюдение"/"1918-Временн"/"1918-Временн")
        /// </summary>
        /// <param name="procId">Идентификатор процедуры</param>
        /// <param name="trans">Транзакция</param>
        /// <returns>True - это процедура банкротство физических лиц, False - прочие процедуры</returns>
        public Boolean IsSpecialProcedure(Guid procId, IDbTransaction trans)
        {
            // A recognised court procedure type is judged directly, without a database read.
            if (IsCourtProcedure(procId))
            {
                return IsPhysicalBankruptcy(procId);
            }

            // Тип проводимой процедуры — Наблюдение
            // Или введена любая из процедур внешнего управления
            // У должника статус - ‘Банкрот физ.лицо’

            ProcedureDS procedureDS = GetProcedureById(procId, trans);
            // An unknown procedure id leaves the table empty and this index throws.
            ProcedureDS.ProcedureRow procedureRow = procedureDS.Procedure[0];
            Guid parentId = System.Guid.Empty;
            if (!procedureDS.Procedure[0].Isparent_idNull())
            {
                parentId = procedureRow.parent_id;
            }
            else
            {
                // A procedure with no parent is checked against its own id.
                parentId = procId;
            }

            // Child procedures are classified by their parent's type.
            return IsPhysicalBankruptcy(parentId);
        }

        /// <summary>
        /// Является ли процедурой введения ФО?
        /// </summary>
        /// <param name="procId">Идентификатор процедуры</param>
        private bool IsCourtProcedure(Guid procId)
        {
            // The list is a linear scan over seven ids, so cost does not matter.
            return CourtProcedureTypesFromMonitoring.Contains(procId);
        }

        /// <summary>
        /// Является ли процедурой Банкротство физических лиц
        /// </summary>
        /// <param name="procId">Идентификатор процедуры</param>
        private bool IsPhysicalBankruptcy(Guid procId)
        {
            return PhysicalBankruptcyTypes.Contains(procId);
        }

        #region Временные функции
        /// <summary>
        /// Возвращает количество процедур по должнику
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="trans">Транзакция</param>
        public int CountProceduresByDebtor(Guid debtorId, IDbTransaction trans)
        {
            StringBuilder sql = new StringBuilder();

            // The cast keeps ExecuteScalar's result an Int32 on PostgreSQL so the unboxing below
            // works.
            if (Common.IsNpgsqlConnection(_connection))
                sql.Append("SELECT COUNT(*)::int FROM ManagerProcedure ");
            else
                sql.Append("SELECT COUNT(*) FROM ManagerProcedure ");

            sql.Append("WHERE deptor_id = @deptor_id");
            try
            {
                using (IDbCommand selCmd = _connection.CreateCommand())
                {
                    // A null transaction is simply not assigned, so the count then runs outside
                    // any transaction.
                    if (trans != null)
                        selCmd.Transaction = trans;

                    selCmd.CommandText = sql.ToString();
                    Common.AddTypedParameter(selCmd, "@deptor_id", DbType.Guid, debtorId);
                    Object value = selCmd.ExecuteScalar();
                    if (!Common.IsDBNull(value))
                        return (int)value;
                    else
                        return 0;
                }
            }
            catch (Exception ex)
            {
                // Unlike the other methods, this one wraps failures in DAOException.
                throw new DAOException("Произошла ошибка при получении количества процедур по должнику", ex);
            }
        }
        #endregion // Временные функции
    }
}
