/*
 * Reads and writes procedure rows and manager details through a shared IDbConnection, building
 * each SQL text by concatenating StringTable fragments. The insert and the two list loads go
 * through a DatabaseHelpers adapter with a table mapping. The loads fill the typed
 * ProcedureDataSet and copy each row into a DebtorRecord. LoadDetails uses a plain command and
 * data reader instead. Each method catches database failures and throws a new Exception whose
 * message is a StringTable format filled with the original message, so only that message is
 * carried over. None of these methods opens or closes the connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using AmaCore;
using App.Calendar2;
using App.DocumentScanning;
using App.Resources;

namespace Dialogs
{
	internal sealed partial class ProcedureRepository
	{
        /// <summary>
        /// The repository does not own this connection: no method here closes or disposes it.
        /// </summary>
        private readonly IDbConnection db;

        public ProcedureRepository(IDbConnection db)
		{
			// There is no null check, so a null connection fails only at the first query.
			this.db = db;
		}

        /// <summary>Добавляет</summary>
		/// <param name="entity">Объект</param>
		public void InsertRecord(DebtorRecord entity)
		{
            // The insert text is three fragments appended in a fixed order; reordering the Append
            // calls changes the SQL.
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.ProcedureInsertPart1());
            query.Append(StringTable.ProcedureInsertPart2());
            query.Append(StringTable.ProcedureInsertPart3());

            // Here the adapter only holds InsertCommand. No Fill or Update runs, and the command
            // is executed directly.
            IDbDataAdapter cmd = DatabaseHelpers.CreateAdapter(db);
            cmd.TableMappings.Add(StringTable.SourceTableName(), StringTable.ProcedureTableName());
            try
            {
                // The using block disposes the command when it ends, but the adapter's
                // InsertCommand property still points to the disposed object.
                using (cmd.InsertCommand = db.CreateCommand())
                {
                    cmd.InsertCommand.CommandText = query.ToString();
                    // Every value passes through DatabaseHelpers.ToDbValue before it is bound. The
                    // parameters are added in a fixed order.
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.LocalText680(), DatabaseHelpers.ToDbValue(entity.DebtorId));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.DebtorNameParameter(), DatabaseHelpers.ToDbValue(entity.Type));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.ProcedureNameParameter(), DatabaseHelpers.ToDbValue(entity.Title));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.AppointmentParameter(), DatabaseHelpers.ToDbValue(entity.Title));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.DateParameter(), DatabaseHelpers.ToDbValue(entity.Address));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.ManprocIdParameter(), DatabaseHelpers.ToDbValue(entity.Uid));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.ItemIdParameter(), DatabaseHelpers.ToDbValue(entity.Inn));
                    DatabaseHelpers.AddParameter(cmd.InsertCommand, StringTable.IsExistsParameter(), DatabaseHelpers.ToDbValue(entity.SendAllowed));
                    // The affected-row count is ignored. Success means only that no exception was
                    // thrown, and ProcedureService.Add relies on exactly that.
                    cmd.InsertCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // The original exception is not attached as an inner exception; only its message
                // goes into the StringTable format.
                throw new Exception(String.Format(StringTable.InsertProcedureError(), ex.Message));
            }
            
		}

		/// <summary>Возвращает набор объектов согласно условия выборки</summary>
		public IList<DebtorRecord> LoadAll(Guid managerId)
		{
            // The text is the SELECT fragment, then procedure and common fragments in turn, then
            // the manager filter. LoadByIdAndName builds the same text except for the last
            // fragment, so changes to the shared parts affect both methods.
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.SelectSql());
            query.Append(StringTable.ProcedureSelectPart1());
            query.Append(StringTable.CommonSelectPart1());
            query.Append(StringTable.ProcedureSelectPart2());
            query.Append(StringTable.CommonSelectPart2());
            query.Append(StringTable.ProcedureByManagerSql());

            // Rows reach ds.Procedures only if the mapping added below names that table as the
            // target for the adapter's source table.
            ProcedureDataSet ds = new ProcedureDataSet();
            IDbDataAdapter cmd = DatabaseHelpers.CreateAdapter(db);
            cmd.TableMappings.Add(StringTable.SourceTableName(), StringTable.ProcedureTableName());
            try
            {
                using (cmd.SelectCommand = db.CreateCommand())
                {
                    cmd.SelectCommand.CommandText = query.ToString();
                    // managerId is bound under the same parameter name that InsertRecord uses for
                    // DebtorId.
                    DatabaseHelpers.AddParameter(cmd.SelectCommand, StringTable.LocalText680(), DatabaseHelpers.ToDbValue(managerId));

                    // Fill must run inside the using block, because the command is disposed when
                    // the block ends.
                    cmd.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format(StringTable.LoadProceduresError(), ex.Message));
            }

            // When no rows match, the method returns an empty list, not null.
            List<DebtorRecord> list = new List<DebtorRecord>();
            foreach (ProcedureDataSet.ProcedureRow item in ds.Procedures)
            {
                DebtorRecord entity = new DebtorRecord();
                // Id, Address, Type and Title are read without null checks. A typed row throws
                // when a DBNull column is read through its property, and since this loop is
                // outside the try, that exception escapes unwrapped.
                entity.SetId(item.Id);
                entity.Address = item.Address;
                entity.Type = item.Type;
                entity.Title = item.Title;
                // A null send count becomes 0, and a null Inn or Uid becomes an empty string.
                entity.SetSendCount(item.IsSendCountNull() ? 0 : item.SendCount);
                entity.Inn = item.IsInnNull() ? string.Empty : item.Inn;
                entity.Uid = item.IsUidNull() ? string.Empty : item.Uid;
                // Missing owner and debtor ids become Guid.Empty, so Guid.Empty stands both for
                // "no value" and for a stored empty Guid.
                entity.SetOwnerId(item.IsOwnerIdNull() ? Guid.Empty : item.OwnerId);
                entity.DebtorId = item.IsDebtorIdNull() ? Guid.Empty : item.DebtorId;

                list.Add(entity);
            }
            return list;
		}

        /// <summary>Возвращает набор объектов согласно условия выборки</summary>
		public IList<DebtorRecord> LoadByIdAndName(Guid managerId, string itemId)
		{
            // This is the same query shape as LoadAll with an extra item filter.
            // ProcedureService.GetOldItem7 passes a record's DebtorId and Type here.
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.SelectSql());
            query.Append(StringTable.ProcedureSelectPart1());
            query.Append(StringTable.CommonSelectPart1());
            query.Append(StringTable.ProcedureSelectPart2());
            query.Append(StringTable.CommonSelectPart2());
            query.Append(StringTable.ProcedureByManagerAndItemSql());

            ProcedureDataSet ds = new ProcedureDataSet();
            IDbDataAdapter cmd = DatabaseHelpers.CreateAdapter(db);
            cmd.TableMappings.Add(StringTable.SourceTableName(), StringTable.ProcedureTableName());
            try
            {
                using (cmd.SelectCommand = db.CreateCommand())
                {
                    cmd.SelectCommand.CommandText = query.ToString();
                    DatabaseHelpers.AddParameter(cmd.SelectCommand, StringTable.LocalText680(), DatabaseHelpers.ToDbValue(managerId));
                    // The item value is bound under the same parameter name that InsertRecord uses
                    // for the record's Type.
                    DatabaseHelpers.AddParameter(cmd.SelectCommand, StringTable.DebtorNameParameter(), DatabaseHelpers.ToDbValue(itemId));

                    // As in LoadAll, Fill runs before the command is disposed.
                    cmd.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format(StringTable.LoadProcedureItemsError(), ex.Message));
            }

            List<DebtorRecord> list = new List<DebtorRecord>();
            foreach (ProcedureDataSet.ProcedureRow item in ds.Procedures)
            {
                DebtorRecord entity = new DebtorRecord();
                // As in LoadAll, these four columns are read without null checks, outside the try.
                entity.SetId(item.Id);
                entity.Address = item.Address;
                entity.Type = item.Type;
                entity.Title = item.Title;
                entity.SetSendCount(item.IsSendCountNull() ? 0 : item.SendCount);
                entity.Uid = item.IsUidNull() ? string.Empty : item.Uid;
                entity.SetOwnerId(item.IsOwnerIdNull() ? Guid.Empty : item.OwnerId);
                entity.DebtorId = item.IsDebtorIdNull() ? Guid.Empty : item.DebtorId;
                
                list.Add(entity);
            }
            return list;
		}

        /// <summary>
        /// Builds a PersonRecord for one manager id, holding the formatted name, the Inn and the id
        /// as text.
        /// </summary>
        public PersonRecord LoadDetails(Guid managerId)
        {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.SelectSql());
            query.Append(StringTable.ManagerSelectPart1());
            query.Append(StringTable.ManagerSelectPart2());
            query.Append(StringTable.ManagerSelectPart3());
            query.Append(StringTable.ManagerSelectPart4());
            query.Append(StringTable.ManagerSelectPart5());
            query.Append(StringTable.CommonSelectPart1());
            query.Append(StringTable.ManagerSelectPart6());
            query.Append(StringTable.CommonSelectPart2());
            query.Append(StringTable.ManagerWhereSql());

            // The name parts start empty. If no row matches, FormatNameInitials still receives
            // strings, and the record gets an Inn only if a row was read.
            PersonRecord entity = new PersonRecord();
            string lastName = string.Empty;
            string firstName = string.Empty;
            string middleName = string.Empty;
            try
            {
                using (IDbCommand cmd = db.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    // Unlike the adapter-based methods, this parameter is created through
                    // CreateParameter with an explicit DbType.Guid.
                    cmd.Parameters.Add(this.CreateParameter(cmd, StringTable.ManagerIdParameter(), DbType.Guid, managerId));

                    IDataReader rd = null;
                    using (rd = cmd.ExecuteReader())
                    {
                        // If several rows match, each one overwrites the values, so the last row
                        // wins. Column 0 is never read.
                        while (rd.Read())
                        {
                            // GetString throws on a DBNull column, and the catch below wraps that
                            // exception.
                            lastName = rd.GetString(1);
                            middleName = rd.GetString(2);
                            firstName = rd.GetString(3);
                            entity.Inn = rd.GetString(4);
                        }
                    }

                    // The name is formatted after the reader is closed, from the values the last
                    // row left.
                    entity.FullName = TextUtils.FormatNameInitials(middleName, firstName, lastName);
                    // ToString() with no format gives the 36-character hyphenated form of the
                    // Guid.
                    entity.Guid = managerId.ToString();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format(StringTable.LoadManagerError(), ex.Message));
            }
            return entity;
        }


        #region Private

        /// <summary>
        /// Creates the parameter on the given command but does not add it; the caller adds it to
        /// cmd.Parameters.
        /// </summary>
        private IDbDataParameter CreateParameter(IDbCommand cmd, string name, DbType type, object value)
        {
            IDbDataParameter command = cmd.CreateParameter();
            command.ParameterName = name;
            command.DbType = type;
            command.Value = value;
            return command;
        }
        #endregion
	}
}
