/*
 * Sets up a data adapter for the "KodNum" table by building its select, secondary, insert, update,
 * delete and write commands, each through CreateCommand2 from a name string. The constructor hands
 * the connection to the base class and then runs InitAdapter, so every command exists before the
 * adapter is used. Insert and update parameters each bind to the source column of the same name.
 */
using System.Data;
using System.Diagnostics;
using System.Runtime.InteropServices;
using App.Data4;
using DataSync;

namespace App.Data2
{
    [ComVisible(true)]
    public class RecordAdapter2 : AdapterBase
    {
        /// <summary>
        /// The connection is passed by reference to the base constructor. InitAdapter runs only
        /// after that call returns, so the base state it builds on is already set.
        /// </summary>
        public RecordAdapter2(ref IDbConnection connection) : base(ref connection)
        {
            InitAdapter();
        }

        [DebuggerStepThrough]
        private void InitAdapter()
        {
            // Maps source table "KodNum" to a DataSet table of the same name, so filling and
            // updating use matching table names.
            DataAdapter.TableMappings.Add("KodNum", "KodNum");
            SelectCommand = CreateCommand2("mainRegExpControlsSelectHash");
            SecondaryCommand = CreateCommand2("false");

            InsertCommand = CreateCommand2("regExpControlsSelectHash");
            // The Guid key gets size 0 because it is a fixed-size type, and each Boolean flag gets
            // size 2.
            DbAdapterHelper.AddSizedParameter(InsertCommand, "cKodNum", DbType.Guid, 0, "cKodNum");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "cPath", DbType.String, 50, "cPath");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "NONAPPLYCHECKSUM", DbType.Boolean, 2, "NONAPPLYCHECKSUM");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "checkPatternCompron", DbType.Boolean, 2, "checkPatternCompron");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "CheckedOnApply", DbType.Boolean, 2, "CheckedOnApply");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "Visible", DbType.Boolean, 2, "Visible");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "Status", DbType.Boolean, 2, "Status");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "Wipe", DbType.Boolean, 2, "Wipe");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "IsModal", DbType.Boolean, 2, "IsModal");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "Menu", DbType.Boolean, 2, "Menu");
            DbAdapterHelper.AddSizedParameter(InsertCommand, "CheckedOffApply", DbType.Boolean, 2, "CheckedOffApply");

            UpdateCommand = CreateCommand2("regExpControlsSelectByCode");
            // Update adds cKodNum last, after the data columns, while insert adds it first. If the
            // provider binds parameters by position, each order must match its own command.
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "cPath", DbType.String, 50, "cPath");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "NONAPPLYCHECKSUM", DbType.Boolean, 2, "NONAPPLYCHECKSUM");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "checkPatternCompron", DbType.Boolean, 2, "checkPatternCompron");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "CheckedOnApply", DbType.Boolean, 2, "CheckedOnApply");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "Visible", DbType.Boolean, 2, "Visible");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "Status", DbType.Boolean, 2, "Status");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "Wipe", DbType.Boolean, 2, "Wipe");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "IsModal", DbType.Boolean, 2, "IsModal");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "Menu", DbType.Boolean, 2, "Menu");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "CheckedOffApply", DbType.Boolean, 2, "CheckedOffApply");
            DbAdapterHelper.AddSizedParameter(UpdateCommand, "cKodNum", DbType.Guid, 0, "cKodNum");

            DeleteCommand = CreateCommand2("regExpControlsSelectMainByCode");
            // Delete takes only the key column.
            DbAdapterHelper.AddSizedParameter(DeleteCommand, "cKodNum", DbType.Guid, 0, "cKodNum");

            // No parameters are added to WriteCommand here.
            WriteCommand = CreateCommand2("regExpControlsSelectMainHash");
        }
    }
}
