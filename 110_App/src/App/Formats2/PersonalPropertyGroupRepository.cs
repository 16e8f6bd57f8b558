using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using PersonalPropertyReports;
using log4net;
using OBVEVO.Domain.PersonalProperty;

namespace App.Formats2
{
    /// <summary>
    /// Every method replaces a command property on the one inherited Adapter, so calls on a single
    /// instance must not overlap.
    /// </summary>
    public class PersonalPropertyGroupRepository : DataAccessBase, IGroupRepository
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(PersonalPropertyGroupRepository));
        
        public PersonalPropertyGroupRepository(IDbConnection connection) : base(connection)
        {
            // Registers a table mapping on the adapter once per instance. The Fill and Update
            // calls below then resolve the source table to the typed data set's table through this
            // mapping.
            Adapter.TableMappings.Add(App.Resources.StringTable.ui(), App.Resources.StringTable.ti());
        }

        /// <summary>
        /// Inserts one group by staging it as an Added row in a new data set and letting
        /// Adapter.Update run InsertCommand for that row. The caller owns the transaction: it is
        /// attached to the command but never committed or rolled back here.
        /// </summary>
        public bool Insert(PersonalPropertyGroup group, IDbTransaction transaction)
        {
            // The fragments are appended in statement order, so reordering these calls changes the
            // SQL text.
            var sql = new StringBuilder();
            sql.Append(App.Resources.StringTable.cTE());
            sql.Append(App.Resources.StringTable.dkV());
            sql.Append(App.Resources.StringTable.dkv());
            sql.Append(App.Resources.StringTable.dlz());
            sql.Append(App.Resources.StringTable.dMA());
            sql.Append(App.Resources.StringTable.dMa());
            sql.Append(App.Resources.StringTable.dMB());
            sql.Append(App.Resources.StringTable.dMb());
            sql.Append(App.Resources.StringTable.DNG());
            sql.Append(App.Resources.StringTable.bFy());
            sql.Append(App.Resources.StringTable.dLH());
            sql.Append(App.Resources.StringTable.dLh());
            sql.Append(App.Resources.StringTable.dMC());
            sql.Append(App.Resources.StringTable.dMc());
            sql.Append(App.Resources.StringTable.dMD());
            sql.Append(App.Resources.StringTable.dMd());
            sql.Append(App.Resources.StringTable.dME());
            sql.Append(App.Resources.StringTable.dMe());

            var dataSet = new PersonalPropertyDataSet();
            var row = dataSet.Groups.NewGroupRecord();
            // The row is filled before it is added to the table, so it enters the table in the
            // Added state with every column already set. Adapter.Update sends Added rows through
            // InsertCommand.
            GroupMapping.ApplyDomainGroup(row, group);
            dataSet.Groups.AddGroupRecord(row);
            try
            {
                Adapter.InsertCommand = Connection.CreateCommand();
                using (Adapter.InsertCommand)
                {
                    Adapter.InsertCommand.CommandText = sql.ToString();
                    Adapter.InsertCommand.Transaction = transaction;
                    // Unlike Update below, no values are passed here, so the parameters get their
                    // values from the staged row when Adapter.Update runs. The eight parameter
                    // types (Guid, String, Boolean, three Int32, two Boolean) match, in count and
                    // order, the eight values that ApplyDomainGroup writes.
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.ajk(), DbType.Guid, 0,
                        App.Resources.StringTable.BII(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.aAx(), DbType.String, 0,
                        App.Resources.StringTable.Ks(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.dMF(), DbType.Boolean, 0,
                        App.Resources.StringTable.DNE(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.akc(), DbType.Int32, 0,
                        App.Resources.StringTable.DNe(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.akG(), DbType.Int32, 0,
                        App.Resources.StringTable.DNF(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.dMf(), DbType.Int32, 0,
                        App.Resources.StringTable.BIJ(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.dMG(), DbType.Boolean, 0,
                        App.Resources.StringTable.DNd(), ParamExtension);
                    DbCommandExtensions.AddParameterWithSize(Adapter.InsertCommand, App.Resources.StringTable.cTD(), DbType.Boolean, 0,
                        App.Resources.StringTable.DNG(), ParamExtension);
                    Adapter.Update(dataSet);
                }
            }
            catch (Exception ex)
            {
                // The error is logged before being wrapped, and callers can reach the cause
                // through InnerException.
                Log.ErrorFormat(App.Resources.StringTable.dkq(), ex);
                throw new Exception(App.Resources.StringTable.dkR(), ex);
            }

            // The method returns true whenever no exception escapes and never returns false.
            return true;
        }

        /// <summary>
        /// Returns one domain group for each row that the parameterless query fills. The result is
        /// a list of groups, not a number.
        /// </summary>
        public IList<PersonalPropertyGroup> GetCount()
        {
            var sql = new StringBuilder();
            sql.Append(App.Resources.StringTable.acP());
            sql.Append(App.Resources.StringTable.dkV());
            sql.Append(App.Resources.StringTable.dkv());
            sql.Append(App.Resources.StringTable.dMB());
            sql.Append(App.Resources.StringTable.dMg());
            sql.Append(App.Resources.StringTable.cTg());
            sql.Append(App.Resources.StringTable.dMH());

            var dataSet = new PersonalPropertyDataSet();

            try
            {
                // No transaction is attached, so this read runs outside any transaction a caller
                // holds.
                Adapter.SelectCommand = Connection.CreateCommand();
                using (Adapter.SelectCommand)
                {
                    Adapter.SelectCommand.CommandText = sql.ToString();
                    Adapter.Fill(dataSet);
                }
            }
            catch (Exception ex)
            {
                // Unlike the other three methods, this path wraps the error without logging it.
                throw new Exception(App.Resources.StringTable.dkS(), ex);
            }

            var list = new List<PersonalPropertyGroup>();
            // If the query returns zero rows, the result is an empty list, not null.
            foreach (PersonalPropertyDataSet.GroupRecord row in dataSet.Groups)
                list.Add(row.ToDomainGroup());

            return list;
        }

        /// <summary>
        /// Looks up one group by id. It returns null when the query yields no row, and it maps only
        /// the first row if several come back.
        /// </summary>
        public PersonalPropertyGroup GetById(Guid groupId)
        {
            var sql = new StringBuilder();
            sql.Append(App.Resources.StringTable.acP());
            sql.Append(App.Resources.StringTable.dkV());
            sql.Append(App.Resources.StringTable.dkv());
            sql.Append(App.Resources.StringTable.dMB());
            sql.Append(App.Resources.StringTable.dMg());
            sql.Append(App.Resources.StringTable.cTg());
            sql.Append(App.Resources.StringTable.dMh());
            sql.Append(App.Resources.StringTable.dMI());


            var dataSet = new PersonalPropertyDataSet();

            try
            {
                Adapter.SelectCommand = Connection.CreateCommand();
                using (Adapter.SelectCommand)
                {
                    Adapter.SelectCommand.CommandText = sql.ToString();
                    // The id is bound as a Guid parameter rather than written into the SQL text.
                    DbCommandExtensions.AddParameter(Adapter.SelectCommand, App.Resources.StringTable.ajk(), DbType.Guid, groupId, ParamExtension);
                    Adapter.Fill(dataSet);
                }

                var row = dataSet.Groups.FirstOrDefault();
                if (row == null)
                    return null;

                return row.ToDomainGroup();
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(App.Resources.StringTable.dMi(), ex);
                throw new Exception(App.Resources.StringTable.dMJ(), ex);
            }
        }

        /// <summary>
        /// Runs the statement directly with ExecuteNonQuery, without a data set. Only Title,
        /// ReportOrderBy and IsCustom are sent as values, with GroupId as the key. It returns true
        /// when at least one row is affected and false when none is.
        /// </summary>
        public bool Update(PersonalPropertyGroup group, IDbTransaction transaction)
        {
            // The last two fragments are the same ones GetById ends with, and both methods bind
            // the group id under the same parameter name.
            var sql = new StringBuilder();
            sql.Append(App.Resources.StringTable.dMj());
            sql.Append(App.Resources.StringTable.dlO());
            sql.Append(App.Resources.StringTable.dMK());
            sql.Append(App.Resources.StringTable.dMk());
            sql.Append(App.Resources.StringTable.dMh());
            sql.Append(App.Resources.StringTable.dMI());

            try
            {
                Adapter.UpdateCommand = Connection.CreateCommand();
                using (Adapter.UpdateCommand)
                {
                    Adapter.UpdateCommand.CommandText = sql.ToString();
                    Adapter.UpdateCommand.Transaction = transaction;
                    DbCommandExtensions.AddParameter(Adapter.UpdateCommand, App.Resources.StringTable.aAx(), DbType.String, group.Title, ParamExtension);
                    DbCommandExtensions.AddParameter(Adapter.UpdateCommand, App.Resources.StringTable.dMf(), DbType.Int32, group.ReportOrderBy, ParamExtension);
                    DbCommandExtensions.AddParameter(Adapter.UpdateCommand, App.Resources.StringTable.dMF(), DbType.Boolean, group.IsCustom, ParamExtension);
                    DbCommandExtensions.AddParameter(Adapter.UpdateCommand, App.Resources.StringTable.ajk(), DbType.Guid, group.GroupId, ParamExtension);
                    // ExecuteNonQuery returns the number of affected rows, so for example 1 gives
                    // true and 0 gives false.
                    return Adapter.UpdateCommand.ExecuteNonQuery() > 0;
                }
            }
            catch (Exception ex)
            {
                // The error is logged and then wrapped, the same way as in Insert and GetById.
                Log.ErrorFormat(App.Resources.StringTable.dML(), ex);
                throw new Exception(App.Resources.StringTable.dMl(), ex);
            }
        }
    }
}
