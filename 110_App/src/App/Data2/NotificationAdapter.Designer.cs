namespace App.Data2 {
    
    
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class NotificationAdapter : global::DataSync.AdapterBase {
        private global::System.Data.IDbCommand _selectByTypeUserCommand;
        
        private global::System.Data.IDbCommand _selectByTypeAndDateUserCommand;
        
        private global::System.Data.IDbCommand _setReadedCommand;
        
        private global::System.Data.IDbCommand _setDeletedByIdCommand;
        
        private global::System.Data.IDbCommand _setDeletedByUserIdCommand;
        
        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._selectByTypeUserCommand;
            }
            set {
                this._selectByTypeUserCommand = value;
            }
        }
        
        public new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this._selectByTypeAndDateUserCommand;
            }
            set {
                this._selectByTypeAndDateUserCommand = value;
            }
        }
        
        public new virtual global::System.Data.IDbCommand UpdateCommand {
            get {
                return this._setReadedCommand;
            }
            set {
                this._setReadedCommand = value;
            }
        }
        
        public new virtual global::System.Data.IDbCommand DeleteCommand {
            get {
                return this._setDeletedByIdCommand;
            }
            set {
                this._setDeletedByIdCommand = value;
            }
        }
        
        public virtual global::System.Data.IDbCommand SetDeletedByUserIdCommand {
            get {
                return this._setDeletedByUserIdCommand;
            }
            set {
                this._setDeletedByUserIdCommand = value;
            }
        }
        
        public NotificationAdapter(ref global::System.Data.IDbConnection conn) : 
                base(ref conn) {
            this.InitExtend();
        }
        
        private object getTableName(string tblBase) {
            if ((global::App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == global::App.Data4.DbConnectionManager.ConnectionKind.OleDb)) {
                return string.Format("{0}", tblBase);
            }
            else {
                return string.Format("messages_from_server_db.dbo.{0}", tblBase);
            }
        }
        
        private void InitExtend() {

            this.DataAdapter.TableMappings.Add("Table", "MessageCategory");

            base.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.Dge());

            this.SecondaryCommand = this.CreateCommand2(global::App.Resources.StringTable.DgF());

            this.SelectCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgf());

            this.InsertCommand = this.CreateCommand2((global::App.Resources.StringTable.DgG() 

                            + this.getTableName(global::App.Resources.StringTable.Cmf()) + global::App.Resources.StringTable.Dgg()));

            this.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.DgH());

            base.InsertCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgh());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Xb(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.XC());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.abD(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.vy());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.adV(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.CmF());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.adv(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.Cmf());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CmG(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.Cmg());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CmH(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.Cmh());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CmI(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.cs());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Cmi(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.CmJ());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Cmj(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CmK());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.Cmk(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CmL());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, global::App.Resources.StringTable.CachedString754(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.adq());

            base.UpdateCommand = this.CreateCommand2(global::App.Resources.StringTable.DgI());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.abD(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.vy());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.adV(), global::System.Data.DbType.Int32, 0, global::App.Resources.StringTable.CmF());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.adv(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.Cmf());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CmG(), global::System.Data.DbType.Guid, 50, global::App.Resources.StringTable.Cmg());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CmH(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.Cmh());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CmI(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.cs());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Cmi(), global::System.Data.DbType.String, 255, global::App.Resources.StringTable.CmJ());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Cmj(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CmK());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Cmk(), global::System.Data.DbType.Boolean, 0, global::App.Resources.StringTable.CmL());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.CachedString754(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.adq());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, global::App.Resources.StringTable.Xb(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.XC());

            base.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgi());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.DeleteCommand, global::App.Resources.StringTable.adq(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.adq());

            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.DeleteCommand, global::App.Resources.StringTable.adR(), global::System.Data.DbType.DateTime, 0, global::App.Resources.StringTable.adR());

            this.WriteCommand = this.CreateCommand2(global::App.Resources.StringTable.DgJ());

            this.DeleteCommand = this.CreateCommand2(global::App.Resources.StringTable.Dgj());

            this.SetDeletedByUserIdCommand = this.CreateCommand2(global::App.Resources.StringTable.DgK());
        }
    }
}
