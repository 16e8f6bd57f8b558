/*
 * Looks up procedure and process records and answers questions about them within the caller's
 * transaction. The Find and Get methods fill typed DataSets, and FillByGuid shares the
 * command-and-fill step for two of them. FindIdByReference, HasLinkedProcess and CountLinked read
 * a single value using SQL chosen by DatabaseHelpers.IsPostgres. IsFinalProcedure combines two
 * fixed Guid lists with FindProcesses. It tests whether a procedure, or the procedure its first
 * process row points to, is in the constituent set.
 */
namespace App.Persistence
{
    using System;
    using System.Data;
    using System.Linq;
    using System.Text;
    using App.Browsing;
    using App.Dialogs2;
    using App.DocumentScanning;
    using App.Resources;

    internal class ProcedureStore2: DbAccessBase
    {
        /// <summary>
        /// Seven Guids parsed from StringTable when the store is constructed; a malformed string
        /// makes the constructor throw FormatException. The last three entries are exactly the
        /// _constituent set.
        /// </summary>
        private readonly Guid[] _managerScopeCardProcedures = new Guid[] {
            new Guid(StringTable.EcU()),
            new Guid(StringTable.Ecu()),
            new Guid(StringTable.cPZ()),
            new Guid(StringTable.EcV()),
            new Guid(StringTable.CWm()),
            new Guid(StringTable.Or()),
            new Guid(StringTable.CWN())};
        /// <summary>
        /// Subset of _managerScopeCardProcedures; for any manager-scope procedure, IsFinalProcedure
        /// answers from this list alone.
        /// </summary>
        private readonly Guid[] _constituent = {new Guid(StringTable.CWm()), new Guid(StringTable.Or()), new Guid(StringTable.CWN())};


        public ProcedureStore2(IDbConnection connection) : base(connection)  { }

        /// <summary>
        /// Queries table CXc() by column CachedString742() but fills dataset table aTB(). Failures
        /// are rethrown with message Ecv().
        /// </summary>
        public ProcessDataSet FindProcesses(Guid ProcId, IDbTransaction tr)
        {
            try
            {
                 var dsD =    new ProcessDataSet();
                var cmd = DatabaseHelpers.CreateGuidCommand(this.connection, StringTable.CXc(), StringTable.CachedString742(), ProcId);
                using (cmd)
                {
                    cmd.Transaction = tr;
                    DatabaseHelpers.FillDataSet(cmd, StringTable.aTB(), dsD);
                }
                return dsD;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Ecv(), ex);
            }
        }

        public ProcedureInfoDataSet FindProcedureInfo(Guid objId, IDbTransaction tr)
        {
            try {
                var dsA = new ProcedureInfoDataSet();
                this.FillByGuid(StringTable.arJ(), StringTable.bdP(), objId, dsA, tr);
                return dsA;
            } catch (Exception ex) {
                throw new Exception(StringTable.EcW(), ex);
            }
        }

        /// <summary>
        /// Returns Guid.Empty without querying when number, code or type is null or empty.
        /// </summary>
        public Guid FindIdByReference(string number, string code, string type, IDbTransaction tr)
        {
            if (string.IsNullOrEmpty(number) || string.IsNullOrEmpty(code))
            {
                return Guid.Empty;
            }
            if (string.IsNullOrEmpty(type))
            {
                return Guid.Empty;
            }
            var strSql = new StringBuilder();
            strSql.Append(StringTable.Ecw());
            strSql.Append(StringTable.EcX());
            // One of two fragments is formatted into the statement, depending on whether the
            // connection is PostgreSQL.
            strSql.AppendFormat(StringTable.Ecx(), (DatabaseHelpers.IsPostgres(this.connection) ? StringTable.Ks() : StringTable.cNh()));
            strSql.Append(StringTable.EcY());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;
                    DatabaseHelpers.AddParameter(cmd, StringTable.CpS(), number);
                    DatabaseHelpers.AddParameter(cmd, StringTable.aAx(), code);
                    DatabaseHelpers.AddParameter(cmd, StringTable.acy(), type);
                    using (var reader = cmd.ExecuteReader())
                    {
                        // Only the first column of the first row is read. No rows, or a database
                        // null there, also gives Guid.Empty.
                        if (reader.Read() && (!reader.IsDBNull(0)))
                        {
                            return reader.GetGuid(0);
                        }
                        return Guid.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Ecy(), ex);
            }
        }

        /// <summary>
        /// Unlike the other lookups here, errors from this method are not wrapped.
        /// </summary>
        public bool HasLinkedProcess(Guid EfrsbDocId, Guid ManProcId, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            if (DatabaseHelpers.IsPostgres(this.connection))
            {
                strSql.Append(StringTable.EcZ());
            }
            else
            {
                strSql.Append(StringTable.cUC());
            }
            strSql.Append(StringTable.Ecz());

            using (var cmd = this.connection.CreateCommand())
            {
                cmd.CommandText = strSql.ToString();
                cmd.Transaction = tr;
                DatabaseHelpers.AddTypedParameter(cmd, StringTable.CachedString746(), DbType.Guid, EfrsbDocId);
                DatabaseHelpers.AddTypedParameter(cmd, StringTable.vf(), DbType.Guid, ManProcId);
                // A null scalar means false. Otherwise the unboxing cast needs a boxed Int32, and
                // any value above zero means true.
                var result = cmd.ExecuteScalar();
                if (!DatabaseHelpers.IsNull(result))
                {
                    return ((int)result > 0);
                }
                return false;
            }
        }

        public ProcedureDataSet GetProcedures(Guid objId, IDbTransaction tr)
        {
            try
            {
                var dsA = new ProcedureDataSet();
                this.FillByGuid(StringTable.arw(), StringTable.CachedString748(), objId, dsA, tr);
                return dsA;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EDA(), ex);
            }
        }
        public ProcedureListDataSet GetProcedureList(Guid otherGuid, IDbTransaction tr)
        {
            try
            {
                var dsA = new ProcedureListDataSet();
                var cmd = DatabaseHelpers.CreateGuidCommandForColumns(this.connection, StringTable.arY(), new string[] {
                    StringTable.CachedString747(), StringTable.bdP(), StringTable.CachedString742(),
                    StringTable.CachedString748() }, StringTable.CachedString747(),
                otherGuid);
                using (cmd)
                {
                    cmd.Transaction = tr;
                    DatabaseHelpers.FillDataSet(cmd, StringTable.arY(), dsA);
                    return dsA;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EDa(), ex);
            }
        }

        /// <summary>
        /// Uses the same name for the queried table and for the dataset table the rows are filled
        /// into.
        /// </summary>
        private void FillByGuid(string tableName, string columnName, Guid id, DataSet dataSet, IDbTransaction tr)
        {
            var cmd = DatabaseHelpers.CreateGuidCommand(this.connection, tableName, columnName, id);
            using (cmd)
            {
                cmd.Transaction = tr;
                DatabaseHelpers.FillDataSet(cmd, tableName, dataSet);
            }
        }

        /// <summary>
        /// An id among the first four manager-scope entries returns false at once, and one among
        /// the last three returns true. Any other id goes through FindProcesses. When the first
        /// process row's m() is false, its E value is tested; otherwise procedureId itself is
        /// tested.
        /// </summary>
        public bool IsFinalProcedure(Guid procedureId, IDbTransaction tr)
        {
            if (this.IsManagerScopeProcedure(procedureId))
            {
                return this.IsConstituent(procedureId);
            }

            var ds = this.FindProcesses(procedureId, tr);
            var rtDr = ds.A[0];
            Guid guid = Guid.Empty;
            if (!ds.A[0].m())
            {
                guid = rtDr.E;
            }
            else
            {
                guid = procedureId;
            }
            return this.IsConstituent(guid);
        }

        private bool IsManagerScopeProcedure(Guid objId) => this._managerScopeCardProcedures.Contains(objId);

        private bool IsConstituent(Guid objId) => this._constituent.Contains(objId);

        /// <summary>
        /// Works with or without a transaction, because tr is attached only when non-null. A null
        /// scalar gives 0, and failures are wrapped in DataMappingException rather than Exception.
        /// </summary>
        public int CountLinked(Guid procedureId, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            if (DatabaseHelpers.IsPostgres(this.connection))
            {
                strSql.Append(StringTable.EAY());
            }
            else
            {
                strSql.Append(StringTable.EAy());
            }
            strSql.Append(StringTable.bdo());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }
                    cmd.CommandText = strSql.ToString();
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.vf(), DbType.Guid, procedureId);
                    var result = cmd.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(result))
                    {
                        return (int)result;
                    }
                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.EDB(), ex);
            }
        }
    }
}
