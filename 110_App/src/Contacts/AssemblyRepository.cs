/*
 * Reads and writes assembly data tied to a manager procedure through plain ADO.NET commands whose
 * SQL text and parameter names come from StringTable. GetAssemblies and ReadAssembly list the
 * assembly references of a procedure, and InsertAssembly and UpdateAssemblyLink write assembly
 * rows. GetAssemblyId and AssignAssemblyToProcedure read and set the single assembly id stored on
 * the procedure. Every method is static, takes the connection from the caller and wraps any
 * failure in an ApplicationException whose inner exception is the original. Reads accept an
 * optional transaction, while writes always assign the one they are given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.Resources;

namespace Contacts
{
    class AssemblyRepository
    {
        public const string SelectAssembliesSql = "SELECT * FROM Assembly WHERE manproc_id=@manproc_id AND type=0";
        public const string SelectAssemblyIdSql = "SELECT assembly_id FROM ManagerProcedure WHERE manproc_id=@manproc_id";
        public const string AssemblyLookup = "UPDATE ManagerProcedure SET assembly_id=@assembly_id WHERE manproc_id=@manproc_id";
        /// <summary>
        /// Copies the current row by column name, so column order does not matter. Database nulls
        /// and unrecognised columns are skipped and leave the reference's defaults in place. Two
        /// GUID columns and one string column are recognised, and a type mismatch in one of them
        /// throws from GetGuid or GetString.
        /// </summary>
        private static RecordReference ReadAssembly(IDataReader reader)
        {
            RecordReference assembly = new RecordReference();
            for (int index = 0; index < reader.FieldCount; index++)
            {
                if (!reader.IsDBNull(index))
                {
                    string column = reader.GetName(index);
                    if (column == StringTable.aET())
                    {
                        assembly.A(reader.GetGuid(index));
                    }
                    else if (column == StringTable.CachedString747())
                    {
                        assembly.a(reader.GetGuid(index));
                    }
                    else if (column == StringTable.aim())
                    {
                        assembly.A(reader.GetString(index));
                    }
                }
            }
            return assembly;
        }
        /// <summary>
        /// All rows are put into a list before returning, so the reader and command are already
        /// disposed, and an empty list means no matching rows. The transaction is attached only
        /// when supplied, which lets callers read outside one.
        /// </summary>
        public static IEnumerable<RecordReference> GetAssemblies(Guid manprocId, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                List<RecordReference> assemblies = new List<RecordReference>();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.cuq();
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manprocId);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            assemblies.Add(ReadAssembly(reader));
                        }
                    }
                }
                return assemblies;
            }
            catch (Exception ex)
            {
                // The original exception is kept as InnerException, so callers catching
                // ApplicationException can still reach the provider error.
                throw new ApplicationException(StringTable.cuR(), ex);
            }
        }
        /// <summary>
        /// Inserts one row whose two GUID ids and title come from the given reference and whose
        /// owning procedure is procedureId. The ids are not generated here, so the caller must fill
        /// them in. The SQL is joined from StringTable fragments in a fixed order, which must match
        /// the four parameters added below.
        /// </summary>
        public static void InsertAssembly(Guid procedureId, RecordReference assembly, IDbConnection connection, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.cur());
            sql.Append(StringTable.cuS());
            sql.Append(StringTable.cus());
            sql.Append(StringTable.cuT());
            sql.Append(StringTable.cut());
            sql.Append(StringTable.acP());
            sql.Append(StringTable.cuU());
            sql.Append(StringTable.cus());
            sql.Append(StringTable.cuT());
            sql.Append(StringTable.cuu());
            sql.Append(StringTable.cuV());
            sql.Append(StringTable.cuv());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNU(), DbType.Guid, assembly.A());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, assembly.a());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNq(), DbType.String, assembly.Title());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNu(), DbType.Guid, procedureId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cuW(), ex);
            }
        }
        /// <summary>
        /// Sends one update with assemblyId, ownerId and targetId as parameters. The affected-row
        /// count is discarded, so an update that touches no row goes unreported.
        /// </summary>
        public static void UpdateAssemblyLink(Guid targetId, Guid assemblyId, Guid ownerId, IDbConnection connection, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.cuw());
            sql.Append(StringTable.cuX());
            sql.Append(StringTable.cux());
            sql.Append(StringTable.cuY());
            sql.Append(StringTable.acP());
            sql.Append(StringTable.cuy());
            sql.Append(StringTable.cux());
            sql.Append(StringTable.cuZ());
            sql.Append(StringTable.cuz());
            sql.Append(StringTable.cVA());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.cVa(), DbType.Guid, assemblyId);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, ownerId);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNk(), DbType.Guid, targetId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cVB(), ex);
            }
        }
        /// <summary>
        /// Returns Guid.Empty in every not-found case. No row makes ExecuteScalar return null, a
        /// database null becomes an empty string through DBNull.ToString, and text that fails
        /// Guid.TryParse leaves the out value at Guid.Empty.
        /// </summary>
        public static Guid GetAssemblyId(Guid manprocId, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.cVb();
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manprocId);
                    string value = command.ExecuteScalar()?.ToString();
                    if (!string.IsNullOrEmpty(value))
                    {
                        Guid assemblyId;
                        Guid.TryParse(value, out assemblyId);
                        return assemblyId;
                    }
                }
                return Guid.Empty;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cVC(), ex);
            }
        }
        /// <summary>
        /// Like the other writes, it assigns the transaction without a null check and discards the
        /// number of affected rows.
        /// </summary>
        public static void AssignAssemblyToProcedure(Guid assemblyId, Guid manprocId, IDbConnection connection, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.cVc();
                    command.Transaction = transaction;
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText638(), DbType.Guid, assemblyId);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manprocId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cVD(), ex);
            }
        }
    }
}
