/*
 * Builds, once per instance, the database commands that report data goes through, on top of
 * AdapterBase. The constructor hands the connection to the base and then runs InitializeCommands.
 * That method maps the table and creates every command from StringTable text. The insert and
 * update commands also get typed, sized parameters, each bound to a source column. Callers use
 * SummaryCommand and DetailCommand directly, and the other commands through the base slots.
 */
using System.Data;
using System.Diagnostics;
using System.Runtime.InteropServices;
using DataSync;
using App.Data4;
using App.Resources;

namespace App.Data
{
    [ComVisible(true)]
    public class ReportCommands : AdapterBase
    {
        public IDbCommand SummaryCommand;

        public IDbCommand DetailCommand;

        /// <summary>
        /// The connection goes to the base by ref, and the commands are built only after the base
        /// constructor has run, so DataAdapter and CreateCommand2 are ready to use.
        /// </summary>
        public ReportCommands(ref IDbConnection connection)
            : base(ref connection)
        {
            InitializeCommands();
        }

        [DebuggerStepThrough]
        private void InitializeCommands()
        {
            // The table mapping is added to the adapter before any command is created.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tn());
            SelectCommand = base.CreateCommand2(StringTable.DMI());
            DetailCommand = base.CreateCommand2(StringTable.DMi());
            SecondaryCommand = base.CreateCommand2(StringTable.DMJ());
            InsertCommand = base.CreateCommand2(StringTable.DMj());
            // Every parameter below is attached to this one insert command object. Sizes follow
            // the types: 0 for Guid and DateTime, 4 for Int32, 8 for Double, and 255 for strings.
            IDbCommand insertCommand = InsertCommand;
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.LocalText644(), DbType.Guid, 0, StringTable.bLB());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DMK(), DbType.Int32, 4, StringTable.bLu());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DMk(), DbType.String, 255, StringTable.bLV());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DML(), DbType.Double, 8, StringTable.DMl());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DMM(), DbType.Double, 8, StringTable.DMm());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DMN(), DbType.Double, 8, StringTable.bLW());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DMn(), DbType.String, 255, StringTable.bLv());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.DMO(), DbType.String, 255, StringTable.bLw());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.apE(), DbType.Guid, 0, StringTable.tP());
            // The update parameters match the insert ones, except that the LocalText644 parameter
            // moves from first place to last.
            UpdateCommand = base.CreateCommand2(StringTable.DMo());
            IDbCommand updateCommand = UpdateCommand;
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DMK(), DbType.Int32, 4, StringTable.bLu());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DMk(), DbType.String, 255, StringTable.bLV());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DML(), DbType.Double, 8, StringTable.DMl());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DMM(), DbType.Double, 8, StringTable.DMm());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DMN(), DbType.Double, 8, StringTable.bLW());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DMn(), DbType.String, 255, StringTable.bLv());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.DMO(), DbType.String, 255, StringTable.bLw());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.apE(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.LocalText644(), DbType.Guid, 0, StringTable.bLB());
            DeleteCommand = base.CreateCommand2(StringTable.DMP());
            // SummaryCommand and DetailCommand are assigned only here and get no parameters.
            SummaryCommand = base.CreateCommand2(StringTable.DMp());
        }
    }
}
