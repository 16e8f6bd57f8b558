namespace App.Data2 {
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class DocumentTableAdapter : global::DataSync.AdapterBase {
        
        private global::System.Data.IDbCommand selectCommand;
        
        private global::System.Data.IDbCommand insertCommand;
        
        private global::System.Data.IDbCommand updateCommand;
        
        private global::System.Data.IDbCommand deleteCommand;
        
        private global::System.Data.IDbCommand selectLastMailNumberCommand;
        
        private global::System.Data.IDbCommand selectAllForSearchCommand;

        private global::System.Data.IDbCommand selectByManProcIdCommand;

        private global::System.Data.IDbCommand updateHasPinnedFileCommand;

        /// <summary>
        ///Gets or sets the SelectCommand of this adapter.
        ///</summary>
        public new virtual System.Data.IDbCommand SelectCommand {
            get { return this.selectCommand; }
            set { this.selectCommand = value; }
        }

        /// <summary>
        ///Gets or sets the InsertCommand of this adapter.
        ///</summary>
        public new virtual System.Data.IDbCommand InsertCommand {
            get { return this.insertCommand; }
            set { this.insertCommand = value; }
        }

        /// <summary>
        ///Gets or sets the UpdateCommand of this adapter.
        ///</summary>
        public new virtual System.Data.IDbCommand UpdateCommand {
            get { return this.updateCommand; }
            set { this.updateCommand = value; }
        }

        /// <summary>
        ///Gets or sets the DeleteCommand of this adapter.
        ///</summary>
        public new virtual System.Data.IDbCommand DeleteCommand {
            get { return this.deleteCommand; }
            set { this.deleteCommand = value; }
        }

        /// <summary>
        ///Gets or sets the SelectLastMailNumberCommand.
        ///</summary>
        public virtual System.Data.IDbCommand SelectLastMailNumberCommand {
            get { return this.selectLastMailNumberCommand; }
            set { this.selectLastMailNumberCommand = value; }
        }

        /// <summary>
        ///Gets or sets the SelectAllForSearch command.
        ///</summary>
        public virtual System.Data.IDbCommand SelectAllForSearchCommand {
            get { return this.selectAllForSearchCommand; }
            set { this.selectAllForSearchCommand = value; }
        }

        /// <summary>
        ///Gets or sets the SelectByManProcID command.
        ///</summary>
        public virtual System.Data.IDbCommand SelectByManProcIdCommand {
            get { return this.selectByManProcIdCommand; }
            set { this.selectByManProcIdCommand = value; }
        }

        /// <summary>
        ///Gets or sets the UpdateHasPinnedFileCommand.
        ///</summary>
        public virtual System.Data.IDbCommand UpdateHasPinnedFileCommand {
            get { return this.updateHasPinnedFileCommand; }
            set { this.updateHasPinnedFileCommand = value; }
        }

        public DocumentTableAdapter(ref System.Data.IDbConnection connection) : 
                base(ref connection) 
        {
            this.InitializeCommands();
        }

        [global::System.Diagnostics.DebuggerStepThroughAttribute()]
        private void InitializeCommands() {
            this.DataAdapter.TableMappings.Add(App.Resources.StringTable.ui(), App.Resources.StringTable.tK());
            base.SelectCommand = base.CreateCommand2(App.Resources.StringTable.Ddp());
            this.SecondaryCommand = base.CreateCommand2(App.Resources.StringTable.DdQ());
            base.InsertCommand = base.CreateCommand2(App.Resources.StringTable.Ddq());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aaP(), System.Data.DbType.Guid, 0, App.Resources.StringTable.alK());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.LocalText649(), System.Data.DbType.Guid, 0, App.Resources.StringTable.CachedString747());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.CHg(), System.Data.DbType.String, 50, App.Resources.StringTable.abA());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aJU(), System.Data.DbType.String, 255, App.Resources.StringTable.bLc());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.ale(), System.Data.DbType.DateTime, 0, App.Resources.StringTable.abB());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aBZ(), System.Data.DbType.Int64, 8, App.Resources.StringTable.ctH());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.DdR(), System.Data.DbType.Double, 4, App.Resources.StringTable.aJi());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aJr(), System.Data.DbType.Guid, 8, App.Resources.StringTable.Ddr());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.aDH(), System.Data.DbType.String, 255, App.Resources.StringTable.DdS());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.apE(), System.Data.DbType.Guid, 0, App.Resources.StringTable.tP());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.CHI(), System.Data.DbType.String, 0, App.Resources.StringTable.vY());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.InsertCommand, App.Resources.StringTable.VH(), System.Data.DbType.Boolean, 0, App.Resources.StringTable.cqR());
            base.UpdateCommand = base.CreateCommand2(App.Resources.StringTable.Dds());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.CHg(), System.Data.DbType.String, 50, App.Resources.StringTable.abA());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aJU(), System.Data.DbType.String, 255, App.Resources.StringTable.bLc());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.ale(), System.Data.DbType.DateTime, 0, App.Resources.StringTable.abB());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.DdR(), System.Data.DbType.Double, 4, App.Resources.StringTable.aJi());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aDH(), System.Data.DbType.String, 255, App.Resources.StringTable.DdS());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.apE(), System.Data.DbType.Guid, 0, App.Resources.StringTable.tP());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.CHI(), System.Data.DbType.String, 0, App.Resources.StringTable.vY());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aJr(), System.Data.DbType.Guid, 0, App.Resources.StringTable.Ddr());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.VH(), System.Data.DbType.Boolean, 0, App.Resources.StringTable.cqR());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(base.UpdateCommand, App.Resources.StringTable.aaP(), System.Data.DbType.Guid, 0, App.Resources.StringTable.alK());
            base.DeleteCommand = base.CreateCommand2(App.Resources.StringTable.DdT());
            this.WriteCommand = base.CreateCommand2(App.Resources.StringTable.Ddt());
            this.SelectCommand = base.CreateCommand2(App.Resources.StringTable.DdU());
            this.InsertCommand = base.CreateCommand2(App.Resources.StringTable.Ddu());
            this.SelectLastMailNumberCommand = base.CreateCommand2(App.Resources.StringTable.DdV());
            this.UpdateCommand = base.CreateCommand2(App.Resources.StringTable.Ddv());
            this.DeleteCommand = base.CreateCommand2(App.Resources.StringTable.DdW());
            this.SelectAllForSearchCommand = base.CreateCommand2(App.Resources.StringTable.Ddw());
            this.SelectByManProcIdCommand = base.CreateCommand2(App.Resources.StringTable.DdX());
            this.UpdateHasPinnedFileCommand = base.CreateCommand2(App.Resources.StringTable.Ddx());
        }
    }
}
