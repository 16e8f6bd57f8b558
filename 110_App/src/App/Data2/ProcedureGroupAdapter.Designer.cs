namespace App.Data2 {
    
    
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ProcedureGroupAdapter : global::DataSync.AdapterBase {
        
        private global::System.Data.IDbCommand _selectByGroupCommand;

        private global::System.Data.IDbCommand _selectByManProcCommand;

        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._selectByGroupCommand;
            }
            set {
                this._selectByGroupCommand = value;
            }
        }
        
        public new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this._selectByManProcCommand;
            }
            set {
                this._selectByManProcCommand = value;
            }
        }

        public ProcedureGroupAdapter(ref global::System.Data.IDbConnection conn) : 
                base(ref conn) {
            this.InitExtend();
        }
        
        private void InitExtend() {

            this.DataAdapter.TableMappings.Add("Table", "vSelectFields");

            this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgk());

            base.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.DgL());

            this.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgl());

            base.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.DgM());

            global::System.Data.IDbCommand insertCommand = base.InsertCommand;

            global::App.Data4.DbAdapterHelper.AddSizedParameter(insertCommand, global::App.Resources.StringTable.ClX(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.ClX());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(insertCommand, global::App.Resources.StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString747());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(insertCommand, global::App.Resources.StringTable.aim(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.aim());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(insertCommand, global::App.Resources.StringTable.tP(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.tP());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(insertCommand, global::App.Resources.StringTable.ceB(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.ceB());

            this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgm());

            global::System.Data.IDbCommand updateCommand = base.UpdateCommand;

            global::App.Data4.DbAdapterHelper.AddSizedParameter(updateCommand, global::App.Resources.StringTable.aim(), global::System.Data.DbType.String, 0, global::App.Resources.StringTable.aim());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(updateCommand, global::App.Resources.StringTable.tP(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.tP());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(updateCommand, global::App.Resources.StringTable.ceB(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.ceB());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(updateCommand, global::App.Resources.StringTable.ClX(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.ClX());

            this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.DgN());
        }
    }
}
