namespace App.Data {
    using System;
    using System.Data;
    using System.Diagnostics;
    using System.Linq;
    using App.Resources;
    
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ItemTableAdapter : global::DataSync.AdapterBase {
        
        private System.Data.IDbCommand selectCommand;
        
        private System.Data.IDbCommand insertCommand;
        
        public new virtual System.Data.IDbCommand SelectCommand {
            get {
                return this.selectCommand;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectCommand = value;
            }
        }
        
        public new virtual System.Data.IDbCommand InsertCommand {
            get {
                return this.insertCommand;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.insertCommand = value;
            }
        }
        
        public ItemTableAdapter(ref System.Data.IDbConnection conn) : 
                base(ref conn) {
            this.InitCommands();
        }
        
        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.asx());
            this.SecondaryCommand = base.CreateCommand2(StringTable.DqF());
            base.SelectCommand = base.CreateCommand2(StringTable.Dqf());
            base.InsertCommand = base.CreateCommand2(StringTable.DqG());
            System.Data.IDbCommand baseInsert = base.InsertCommand;
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.aPk(), System.Data.DbType.Guid, 0, StringTable.Dqg());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.acx(), System.Data.DbType.String, 255, StringTable.LocalText704());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.aDL(), System.Data.DbType.String, 50, StringTable.LocalText705());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.aDl(), System.Data.DbType.String, 50, StringTable.LocalText706());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqH(), System.Data.DbType.String, 100, StringTable.Dqh());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqI(), System.Data.DbType.String, 100, StringTable.aPb());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Vf(), System.Data.DbType.Currency, 0, StringTable.bgJ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqi(), System.Data.DbType.Int64, 0, StringTable.DqJ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqj(), System.Data.DbType.String, 100, StringTable.DqK());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.aCA(), System.Data.DbType.String, 100, StringTable.vw());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqk(), System.Data.DbType.Boolean, 0, StringTable.DqL());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.acy(), System.Data.DbType.String, 12, StringTable.LocalText702());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dql(), System.Data.DbType.String, 255, StringTable.aPC());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqM(), System.Data.DbType.String, 50, StringTable.aPc());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqm(), System.Data.DbType.DateTime, 0, StringTable.aPD());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqN(), System.Data.DbType.DateTime, 0, StringTable.aPd());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqn(), System.Data.DbType.Int64, 0, StringTable.DqO());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqo(), System.Data.DbType.DateTime, 0, StringTable.aPE());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqP(), System.Data.DbType.String, 255, StringTable.aPe());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Ux(), System.Data.DbType.Guid, 0, StringTable.cYr());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqp(), System.Data.DbType.DateTime, 0, StringTable.DqQ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqq(), System.Data.DbType.Boolean, 0, StringTable.DqR());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.yQ(), System.Data.DbType.Int32, 0, StringTable.CachedString708());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqr(), System.Data.DbType.Int32, 0, StringTable.DqS());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqs(), System.Data.DbType.Int32, 0, StringTable.DqT());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqt(), System.Data.DbType.Int32, 0, StringTable.DqU());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.CHI(), System.Data.DbType.String, 0, StringTable.vY());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqu(), System.Data.DbType.Int32, 0, StringTable.DqV());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.Dqv(), System.Data.DbType.String, 0, StringTable.DqW());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.aPM(), System.Data.DbType.String, 0, StringTable.Dqw());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqX(), System.Data.DbType.Date, 0, StringTable.Dqx());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqY(), System.Data.DbType.Boolean, 0, StringTable.Dqy());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DqZ(), System.Data.DbType.Date, 0, StringTable.Dqz());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseInsert, StringTable.DRA(), System.Data.DbType.String, 0, StringTable.DRa());
            this.UpdateCommand = base.CreateCommand2(StringTable.DRB());
            System.Data.IDbCommand baseUpdate = base.UpdateCommand;
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.acx(), System.Data.DbType.String, 255, StringTable.LocalText704());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.aDL(), System.Data.DbType.String, 50, StringTable.LocalText705());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.aDl(), System.Data.DbType.String, 50, StringTable.LocalText706());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqH(), System.Data.DbType.String, 100, StringTable.Dqh());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqI(), System.Data.DbType.String, 100, StringTable.aPb());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Vf(), System.Data.DbType.Currency, 0, StringTable.bgJ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqi(), System.Data.DbType.Int64, 0, StringTable.DqJ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqj(), System.Data.DbType.String, 100, StringTable.DqK());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.aCA(), System.Data.DbType.String, 100, StringTable.vw());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.LocalText649(), System.Data.DbType.Guid, 0, StringTable.CachedString747());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqk(), System.Data.DbType.Boolean, 0, StringTable.DqL());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.acy(), System.Data.DbType.String, 12, StringTable.LocalText702());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dql(), System.Data.DbType.String, 255, StringTable.aPC());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqM(), System.Data.DbType.String, 50, StringTable.aPc());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqm(), System.Data.DbType.DateTime, 0, StringTable.aPD());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqN(), System.Data.DbType.DateTime, 0, StringTable.aPd());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqn(), System.Data.DbType.Int64, 0, StringTable.DqO());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqo(), System.Data.DbType.DateTime, 0, StringTable.aPE());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqP(), System.Data.DbType.String, 255, StringTable.aPe());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Ux(), System.Data.DbType.Guid, 0, StringTable.cYr());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqp(), System.Data.DbType.DateTime, 0, StringTable.DqQ());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqq(), System.Data.DbType.Boolean, 0, StringTable.DqR());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.yQ(), System.Data.DbType.Int32, 0, StringTable.CachedString708());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqr(), System.Data.DbType.Int32, 0, StringTable.DqS());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqs(), System.Data.DbType.Int32, 0, StringTable.DqT());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqt(), System.Data.DbType.Int32, 0, StringTable.DqU());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.vY(), System.Data.DbType.String, 0, StringTable.vY());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqV(), System.Data.DbType.Int32, 0, StringTable.DqV());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqW(), System.Data.DbType.String, 0, StringTable.DqW());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.Dqw(), System.Data.DbType.String, 0, StringTable.Dqw());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqX(), System.Data.DbType.Date, 0, StringTable.Dqx());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqY(), System.Data.DbType.Boolean, 0, StringTable.Dqy());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DqZ(), System.Data.DbType.Date, 0, StringTable.Dqz());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.DRA(), System.Data.DbType.String, 0, StringTable.DRa());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(baseUpdate, StringTable.aPk(), System.Data.DbType.Guid, 0, StringTable.Dqg());
            this.InsertCommand = base.CreateCommand2(StringTable.DRb());
            this.DeleteCommand = base.CreateCommand2(StringTable.DRC());
            this.WriteCommand = base.CreateCommand2(StringTable.DRc());
            this.SelectCommand = base.CreateCommand2(StringTable.DRD());
        }
        
        public System.Data.IDbCommand CreateSelectByIdAndDateCommand(System.Guid versionId, System.DateTime DOHDate) {
            global::System.Text.StringBuilder sqlCommand = new global::System.Text.StringBuilder();
            sqlCommand.Append(StringTable.DRd());
            sqlCommand.Append(StringTable.DRE());
            System.Data.IDbCommand command = base.CreateCommand2(sqlCommand.ToString());
            global::App.Data4.DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), versionId, System.Data.DbType.Guid);
            global::App.Data4.DbAdapterHelper.AddParameter(command, StringTable.Dqm(), DOHDate, System.Data.DbType.DateTime);
            return command;
        }
    }
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ParamsTableAdapter : global::DataSync.AdapterBase {
        
        public System.Data.IDbCommand updateCommand;
        
        public System.Data.IDbCommand insertCommand;
        
        public System.Data.IDbCommand currentSelectCommand;

        public const string ParamsSelectSql = "SELECT @document_id as document_id, name, type, datasource, dataname, param_id, visib" +
            "le FROM Params WHERE ";
        
        public ParamsTableAdapter(ref System.Data.IDbConnection conn) : 
                base(ref conn) {
            this.InitCommands();
        }
        
        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.asz());
            this.SelectCommand = this.CreateCommand2(StringTable.DRe());
            this.insertCommand = this.CreateCommand2(StringTable.DRF());
            this.SecondaryCommand = this.CreateCommand2(StringTable.DRf());
            this.updateCommand = this.CreateCommand2(StringTable.DRG());
            this.WriteCommand = this.CreateCommand2(StringTable.DRg());
        }
        
        public global::OBVEVO.Data.ParamsDS FillByDocumentId(System.Guid document_id, string type) {
            try {
                global::OBVEVO.Data.ParamsDS dataSet = new global::OBVEVO.Data.ParamsDS();
                this.currentSelectCommand = this.CreateCommand2((StringTable.DRH() + type));
                this.DataAdapter.SelectCommand = this.currentSelectCommand;
                global::App.Data4.DbAdapterHelper.AddValueParameter(this.DataAdapter.SelectCommand, StringTable.vC(), global::App.Data4.RecordHelper.ToDbValue(document_id));
                this.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (System.Exception e) {
                throw new global::DataSync.RelocationException(StringTable.aPO(), e);
            }
        }
    }
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ChildItemTableAdapter : global::DataSync.AdapterBase {
        
        private System.Data.IDbCommand selectCommand;
        
        private System.Data.IDbCommand insertCommand;
        
        public new virtual System.Data.IDbCommand SelectCommand {
            get {
                return this.selectCommand;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.selectCommand = value;
            }
        }
        
        public new virtual System.Data.IDbCommand InsertCommand {
            get {
                return this.insertCommand;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this.insertCommand = value;
            }
        }
        
        public ChildItemTableAdapter(ref System.Data.IDbConnection conn) : 
                base(ref conn) {
            this.InitCommands();
        }
        
        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aTB());
            base.SelectCommand = base.CreateCommand2(StringTable.DRh());
            this.SecondaryCommand = base.CreateCommand2(StringTable.DRI());
            this.InsertCommand = base.CreateCommand2(StringTable.DRi());
            this.SelectCommand = base.CreateCommand2(StringTable.DRJ());
            base.InsertCommand = base.CreateCommand2(StringTable.DRj());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString742(), System.Data.DbType.Guid, 0, StringTable.CachedString742());
            AddCommonParameters(base.InsertCommand);
            base.UpdateCommand = base.CreateCommand2(StringTable.DRK());
            AddCommonParameters(base.UpdateCommand);
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DeI(), System.Data.DbType.Guid, 0, StringTable.CachedString742());
            this.DeleteCommand = base.CreateCommand2(StringTable.DRk());
            this.WriteCommand = base.CreateCommand2(StringTable.DRL());
        }
        
        private static void AddCommonParameters(System.Data.IDbCommand command) {
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.Ks(), System.Data.DbType.String, 255, StringTable.Ks());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.DRl(), System.Data.DbType.String, 255, StringTable.DRl());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.aqR(), System.Data.DbType.String, 255, StringTable.aqR());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.DRM(), System.Data.DbType.String, 255, StringTable.DRM());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.DRm(), System.Data.DbType.String, 255, StringTable.DRm());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.DRN(), System.Data.DbType.String, 255, StringTable.DRN());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.PL(), System.Data.DbType.Boolean, 1, StringTable.PL());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(command, StringTable.bvD(), System.Data.DbType.Guid, 16, StringTable.bvD());
        }
        
        public System.Data.IDbCommand CreateSelectByIdCommand(System.Guid versionId) {
            string DOHCalendarVersionsVerCommandQuery = StringTable.DRn();
            System.Text.StringBuilder DOHCalendarVersionsLastVerCmdQuery = new System.Text.StringBuilder();
            DOHCalendarVersionsLastVerCmdQuery.Append(StringTable.DRO());
            DOHCalendarVersionsLastVerCmdQuery.Append(StringTable.DRo());
            DOHCalendarVersionsLastVerCmdQuery.Append(StringTable.DRP());
            DOHCalendarVersionsLastVerCmdQuery.Append(StringTable.DRp());
            DOHCalendarVersionsLastVerCmdQuery.Append(StringTable.DRQ());
            System.Data.IDbCommand command = null;
            if ((global::App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == global::App.Data4.DbConnectionManager.ConnectionKind.OleDb)) {
                command = base.CreateCommand2(DOHCalendarVersionsVerCommandQuery);
            }
            else if ((global::App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == global::App.Data4.DbConnectionManager.ConnectionKind.Npgsql)) {
                command = base.CreateCommand2(DOHCalendarVersionsLastVerCmdQuery.ToString());
            }
            else {
                throw new global::System.NotSupportedException((StringTable.DIK()));
            }
            global::App.Data4.DbAdapterHelper.AddParameter(command, StringTable.VX(), versionId, System.Data.DbType.Guid);
            return command;
        }
    }
    
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ScalarQueryAdapter : global::DataSync.AdapterBase {
        
        private string tableSql;

        private string columnSql;
        
        public ScalarQueryAdapter(ref System.Data.IDbConnection conn) : 
                base(ref conn) {
            if ((global::App.Data4.DbConnectionManager.GetConnectionKind(this.Connection) == global::App.Data4.DbConnectionManager.ConnectionKind.Npgsql)) {
                this.tableSql = StringTable.cwQ();
                this.columnSql = StringTable.Oi();
            }
            else {
                this.tableSql = StringTable.DRq();
                this.columnSql = StringTable.DRR();
            }
            this.InitCommands();
        }
        
        [System.Diagnostics.DebuggerStepThrough]
        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(StringTable.aTc(), StringTable.aTc());
            base.SelectCommand = base.CreateCommand2((((StringTable.acP() + this.columnSql)
                            + (StringTable.DRr() + this.tableSql)) 
                            + StringTable.DRS()));
            this.InsertCommand = base.CreateCommand2(((((StringTable.DRs() + this.tableSql) 
                            + (StringTable.LocalText487() + this.columnSql)) 
                            + StringTable.DRT())));
            this.UpdateCommand = base.CreateCommand2((((StringTable.DRt() + this.columnSql) 
                            + (StringTable.DRU() + this.tableSql)) 
                            + StringTable.DRS()));
            this.DeleteCommand = base.CreateCommand2(((StringTable.DRu() + this.tableSql) 
                            + StringTable.DRV()));
        }
        
        public new object CreateCommand2(string query) {
            System.Data.IDbCommand command = this.Connection.CreateCommand();
            command.CommandText = query;
            return command.ExecuteScalar();
        }
    }
}
#pragma warning restore 1591
