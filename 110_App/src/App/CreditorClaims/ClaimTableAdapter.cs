/*
 * Wraps the claim link table's commands: a public select and insert command used by
 * ClaimRepository directly, plus base insert and delete commands whose parameters map to source
 * columns for row-based updates.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.CreditorClaims
{
    [ComVisible(true)]
    public class ClaimTableAdapter : AdapterBase
    {
        public const string ClaimTableName = "ItemListCreditorClaimTable";
        //Select command
        public new readonly IDbCommand SelectCommand;
        //Insert command
        public new readonly IDbCommand InsertCommand;
        /// <summary>
        /// Builds a second, separate insert command in InitCommands; ClaimRepository.AddClaimLink
        /// adds values to this public one, not to the mapped base command.
        /// </summary>
        public ClaimTableAdapter(IDbConnection AdmSiteConnect) : base(ref AdmSiteConnect)
        {
            this.SelectCommand = this.CreateCommand2(StringTable.dEa());
            this.InsertCommand = this.CreateCommand2(StringTable.dEB());
            InitCommands();
            // Maps the adapter's source table name to the dataset table name used on Fill.
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aUD());
        }

        private void InitCommands()
        {
            //InsertCommand
            base.InsertCommand = this.CreateCommand2(StringTable.dEB());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aFO(), System.Data.DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aeK(), System.Data.DbType.Guid, 0, StringTable.ClX());

            //DeleteCommand
            base.DeleteCommand = this.CreateCommand2(StringTable.dEb());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.aFO(), System.Data.DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.aeK(), System.Data.DbType.Guid, 0, StringTable.ClX());
        }
    }
}
