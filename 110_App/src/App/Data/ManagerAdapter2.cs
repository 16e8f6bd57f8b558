/*
 * Four COM-visible adapters on AdapterBase each build their commands once, in the constructor,
 * from StringTable texts via CreateCommand2, and register one table mapping on DataAdapter. Three
 * of the classes hide the base SelectCommand, InsertCommand and UpdateCommand with `new`
 * properties backed by their own fields. ManagerAdapter2 and ProcedureAssignmentAdapter also hide
 * DeleteCommand. The base slots and the hiding properties therefore hold separate commands, and
 * code reaches one or the other depending on the static type it uses. ManagerAdapter2 also builds
 * its base insert and update texts by splicing in fragments chosen by the connection kind, and
 * attaches matching parameter lists. None of these classes executes a command itself.
 */
using AmaCore;
using App.Data4;
using App.Resources;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data;

namespace App.Data
{
    /// <summary>
    /// Builds ten commands in InitializeCommands. Only the base insert and update commands get
    /// parameters here.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ManagerAdapter2 : AdapterBase
    {
        /// <summary>
        /// Storage for this class's own SelectCommand property. It is separate from
        /// base.SelectCommand, which InitializeCommands fills with a different text.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectCommand")]
        private IDbCommand _selectByManagerIdCommand;
        /// <summary>
        /// Storage for the hiding InsertCommand property. Its text depends on a feature flag read
        /// during construction.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("InsertCommand")]
        private IDbCommand _selectByLoginCommand;
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateCommand")]
        private IDbCommand _selectByNullManagerIdCommand;
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteCommand")]
        private IDbCommand _selectByNotNullManagerIdCommand;
        [System.Runtime.CompilerServices.AccessedThroughProperty("selectCheckAuthor")]
        private IDbCommand _selectCheckAuthor;
        [System.Runtime.CompilerServices.AccessedThroughProperty("updateAuthor")]
        private IDbCommand _updateAuthor;
        [System.Runtime.CompilerServices.AccessedThroughProperty("updateSchedulerOptions")]
        private IDbCommand _updateSchedulerOptions;
        [System.Runtime.CompilerServices.AccessedThroughProperty("updateDataExchangeOptions")]
        private IDbCommand _updateDataExchangeOptions;
        [System.Runtime.CompilerServices.AccessedThroughProperty("updateDataExchangeFinish")]
        private IDbCommand _updateDataExchangeFinish;
        [System.Runtime.CompilerServices.AccessedThroughProperty("setOpenCreateFormClaimCurCommand")]
        private IDbCommand _setOpenCreateFormClaimCurCommand;

        /// <summary>
        /// `new` hides the AdapterBase member instead of overriding it, so a caller holding this
        /// object as AdapterBase reads base.SelectCommand, not this field. The setter is marked
        /// Synchronized, so it locks on the instance while storing.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return _selectByManagerIdCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectByManagerIdCommand = value;
            }
        }

        /// <summary>
        /// Filled in InitializeCommands with one of two texts, depending on
        /// FeatureFlags.IsFeatureEnabled at that moment. A later change to the flag does not
        /// replace the stored command.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return _selectByLoginCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectByLoginCommand = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return _selectByNullManagerIdCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectByNullManagerIdCommand = value;
            }
        }

        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return _selectByNotNullManagerIdCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectByNotNullManagerIdCommand = value;
            }
        }

        public virtual IDbCommand selectCheckAuthor
        {
            get
            {
                return _selectCheckAuthor;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectCheckAuthor = value;
            }
        }

        public virtual IDbCommand updateAuthor
        {
            get
            {
                return _updateAuthor;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _updateAuthor = value;
            }
        }

        public virtual IDbCommand updateSchedulerOptions
        {
            get
            {
                return _updateSchedulerOptions;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _updateSchedulerOptions = value;
            }
        }

        public virtual IDbCommand updateDataExchangeOptions
        {
            get
            {
                return _updateDataExchangeOptions;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _updateDataExchangeOptions = value;
            }
        }

        public virtual IDbCommand updateDataExchangeFinish
        {
            get
            {
                return _updateDataExchangeFinish;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _updateDataExchangeFinish = value;
            }
        }

        public virtual IDbCommand setOpenCreateFormClaimCurCommand
        {
            get
            {
                return _setOpenCreateFormClaimCurCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _setOpenCreateFormClaimCurCommand = value;
            }
        }

        /// <summary>
        /// The connection goes by ref to AdapterBase first. InitializeCommands runs only after the
        /// base constructor returns, and the dialect helpers it calls read Connection.
        /// </summary>
        public ManagerAdapter2(ref IDbConnection connection) : base(ref connection)
        {
            this.InitializeCommands();
        }

        /// <summary>
        /// Picks the value fragment for the insert and update texts. It is cbX when the connection
        /// kind is OleDb and DRv for any other kind. IIf is an ordinary function call, so both
        /// StringTable methods run before the choice, and the object result is turned back into a
        /// string with Conversions.ToString.
        /// </summary>
        private string GetDialectValue()
        {
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.cbX(), StringTable.DRv()));
        }

        /// <summary>
        /// Column-side counterpart of GetDialectValue, with the same test: DRW for OleDb, DRw
        /// otherwise. Both helpers test the same Connection, so a spliced text gets its column and
        /// value fragments from the same branch.
        /// </summary>
        private string GetDialectColumn()
        {
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.DRW(), StringTable.DRw()));
        }

        private void InitializeCommands()
        {
            // Maps the source table name ui to aTE. The other three adapters use the same source
            // name with their own target.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aTE());
            // Fills the AdapterBase slot. The assignment to this.SelectCommand below fills the
            // hiding property, and the two do not overwrite each other.
            base.SelectCommand = base.CreateCommand2(StringTable.DRX());
            SecondaryCommand = base.CreateCommand2(StringTable.DRx());
            this.SelectCommand = base.CreateCommand2(StringTable.DRY());
            this.UpdateCommand = base.CreateCommand2(StringTable.DRy());
            this.DeleteCommand = base.CreateCommand2(StringTable.DRZ());
            // This command and setOpenCreateFormClaimCurCommand are created from fixed texts, with
            // no parameters added in this method.
            this.updateDataExchangeFinish = base.CreateCommand2(StringTable.DRz());
            this.setOpenCreateFormClaimCurCommand = base.CreateCommand2(StringTable.DrA());
            // The insert text is spliced as prefix + column fragment + middle + value fragment +
            // suffix. For an OleDb connection it contains DRW and cbX; for any other kind it
            // contains DRw and DRv. If the provider binds parameters by position, as OleDb does,
            // the order of the Add calls below must match the placeholders in this text.
            base.InsertCommand = base.CreateCommand2(StringTable.Dra() + this.GetDialectColumn() + StringTable.DrB() + this.GetDialectValue() + StringTable.Drb());
            // The adq Guid parameter comes first in the insert list only. In the update list, adq
            // instead supplies the value of DrI, added last.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.adq(), DbType.Guid, 0, StringTable.adq());
            // DrC is defined with the same arguments in both lists: Int16, Input, flag false, then
            // 5 and 0, reading the Current row version. Changing one definition without the other
            // makes the two commands disagree.
            DbAdapterHelper.AddFullParameterNoValue(base.InsertCommand, StringTable.DrC(), DbType.Int16, 0, ParameterDirection.Input, false, 5, 0, StringTable.DrC(), DataRowVersion.Current);
            // Sizes passed are 25, 50 or 100 for some strings, and 0 for the other strings and for
            // the Guid, Boolean and DateTime parameters. The update list repeats the same sizes.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.BeH(), DbType.String, 25, StringTable.BeH());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.apH(), DbType.String, 50, StringTable.apH());
            // In the insert list, this is the only parameter whose name differs from its source
            // column. DeJ takes its value from CachedString748.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DeJ(), DbType.Guid, 0, StringTable.CachedString748());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aii(), DbType.String, 100, StringTable.aii());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQd(), DbType.String, 100, StringTable.aQd());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Drc(), DbType.Boolean, 0, StringTable.Drc());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cVE(), DbType.String, 0, StringTable.cVE());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DrD(), DbType.String, 50, StringTable.DrD());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Drd(), DbType.String, 0, StringTable.Drd());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DrE(), DbType.Boolean, 0, StringTable.DrE());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dre(), DbType.Boolean, 0, StringTable.Dre());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DrF(), DbType.String, 0, StringTable.DrF());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Drf(), DbType.String, 0, StringTable.Drf());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aPZ(), DbType.DateTime, 0, StringTable.aPZ());
            // DrG closes the insert list. Its boolean argument is false here and true in the
            // update definition, the only argument that differs between the two DrG definitions.
            DbAdapterHelper.AddFullParameterNoValue(base.InsertCommand, StringTable.DrG(), DbType.Int16, 0, ParameterDirection.Input, false, 2, 0, StringTable.DrG(), DataRowVersion.Current);
            // Same splice as the insert text, with the Drg, DrH and Drh fragments. The dialect
            // helpers are called again and return the same branch, since Connection is the same.
            base.UpdateCommand = base.CreateCommand2(StringTable.Drg() + this.GetDialectColumn() + StringTable.DrH() + this.GetDialectValue() + StringTable.Drh());
            // From DrC through DrG, the update parameters repeat the insert list in the same
            // order, just without the leading adq.
            DbAdapterHelper.AddFullParameterNoValue(base.UpdateCommand, StringTable.DrC(), DbType.Int16, 0, ParameterDirection.Input, false, 5, 0, StringTable.DrC(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.BeH(), DbType.String, 25, StringTable.BeH());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.apH(), DbType.String, 50, StringTable.apH());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DeJ(), DbType.Guid, 0, StringTable.CachedString748());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aii(), DbType.String, 100, StringTable.aii());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aQd(), DbType.String, 100, StringTable.aQd());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Drc(), DbType.Boolean, 0, StringTable.Drc());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.cVE(), DbType.String, 0, StringTable.cVE());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DrD(), DbType.String, 50, StringTable.DrD());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Drd(), DbType.String, 0, StringTable.Drd());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DrE(), DbType.Boolean, 0, StringTable.DrE());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Dre(), DbType.Boolean, 0, StringTable.Dre());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DrF(), DbType.String, 0, StringTable.DrF());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Drf(), DbType.String, 0, StringTable.Drf());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aPZ(), DbType.DateTime, 0, StringTable.aPZ());
            // The flag argument is true here, unlike in the insert definition of DrG.
            DbAdapterHelper.AddFullParameterNoValue(base.UpdateCommand, StringTable.DrG(), DbType.Int16, 0, ParameterDirection.Input, true, 2, 0, StringTable.DrG(), DataRowVersion.Current);
            // Appended after every column value. Its source column is adq, the column that the
            // insert command sends first under its own name.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DrI(), DbType.Guid, 0, StringTable.adq());
            // The base delete command gets no parameters in this method.
            base.DeleteCommand = base.CreateCommand2(StringTable.Dri());
            // The flag is read once. The chosen text stays in place for the adapter's lifetime
            // unless something assigns InsertCommand again.
            if (FeatureFlags.IsFeatureEnabled)
            {
                this.InsertCommand = base.CreateCommand2(StringTable.DrJ());
            }
            else
            {
                this.InsertCommand = base.CreateCommand2(StringTable.Drj());
            }

            // The two option-update commands are created last, from fixed texts, with no
            // parameters added here.
            this.updateSchedulerOptions = base.CreateCommand2(StringTable.DrK());
            this.updateDataExchangeOptions = base.CreateCommand2(StringTable.Drk());
        }
    }
    /// <summary>
    /// Builds its commands in InitializeCommands. Besides the four hiding properties, it fills the
    /// base InsertCommand and DeleteCommand slots and SecondaryCommand, none with parameters.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ProcedureAssignmentAdapter : AdapterBase
    {
        /// <summary>
        /// Storage for the hiding SelectCommand. It is separate from base.SelectCommand, which
        /// InitializeCommands does not assign.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectCommand")]
        private IDbCommand _selectAllProcedureByUser;
        [System.Runtime.CompilerServices.AccessedThroughProperty("InsertCommand")]
        private IDbCommand _selectUnrelatedProcedureByUser;
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateCommand")]
        private IDbCommand _selectRelatedProcedureByUser;
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteCommand")]
        private IDbCommand _selectAllProcedures;
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectUserProcedureCount")]
        private IDbCommand _selectUserProcedureCount;
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectUserProcedureByProcIdCount")]
        private IDbCommand _selectUserProcedureByProcIdCount;
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectRelatedUserByProcedure")]
        private IDbCommand _selectRelatedUserByProcedure;

        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return _selectAllProcedureByUser;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectAllProcedureByUser = value;
            }
        }

        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return _selectUnrelatedProcedureByUser;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectUnrelatedProcedureByUser = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return _selectRelatedProcedureByUser;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectRelatedProcedureByUser = value;
            }
        }

        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return _selectAllProcedures;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectAllProcedures = value;
            }
        }

        public virtual IDbCommand SelectUserProcedureCount
        {
            get
            {
                return _selectUserProcedureCount;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectUserProcedureCount = value;
            }
        }

        public virtual IDbCommand SelectUserProcedureByProcIdCount
        {
            get
            {
                return _selectUserProcedureByProcIdCount;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectUserProcedureByProcIdCount = value;
            }
        }

        public virtual IDbCommand SelectRelatedUserByProcedure
        {
            get
            {
                return _selectRelatedUserByProcedure;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectRelatedUserByProcedure = value;
            }
        }

        /// <summary>
        /// Like the other adapters, it takes the connection by ref and builds its commands only
        /// after the base constructor returns.
        /// </summary>
        public ProcedureAssignmentAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitializeCommands();
        }

        private void InitializeCommands()
        {
            // Maps the shared source name ui to aTf.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aTf());
            SecondaryCommand = base.CreateCommand2(StringTable.DrL());
            // These three assignments fill the hiding properties. The base InsertCommand and
            // DeleteCommand slots receive the DrN and Drn texts further down.
            this.SelectCommand = base.CreateCommand2(StringTable.Drl());
            this.InsertCommand = base.CreateCommand2(StringTable.DrM());
            this.UpdateCommand = base.CreateCommand2(StringTable.Drm());
            base.InsertCommand = base.CreateCommand2(StringTable.DrN());
            base.DeleteCommand = base.CreateCommand2(StringTable.Drn());
            // The hiding DeleteCommand gets DrO, a different text from the Drn command stored in
            // base.DeleteCommand.
            this.DeleteCommand = base.CreateCommand2(StringTable.DrO());
            // SelectUserProcedureCount and SelectRelatedUserByProcedure are created last, from
            // fixed texts.
            this.SelectUserProcedureCount = base.CreateCommand2(StringTable.Dro());
            this.SelectRelatedUserByProcedure = base.CreateCommand2(StringTable.DrP());
        }
    }
    /// <summary>
    /// Holds a single command, kept in lookupCommand instead of any of the SelectCommand slots.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class LookupAdapter : AdapterBase
    {
        /// <summary>
        /// Assigned by get_SelectCommand. It stays null until the constructor has run that method.
        /// </summary>
        internal IDbCommand lookupCommand;
        /// <summary>
        /// The connection arrives by value and is passed by ref to AdapterBase. Any replacement the
        /// base constructor makes therefore changes only this parameter, not the caller's variable.
        /// </summary>
        public LookupAdapter(IDbConnection connection) : base(ref connection)
        {
            this.get_SelectCommand();
        }

        /// <summary>
        /// Returns nothing. It adds the ui-to-apl mapping and creates lookupCommand from Drp. Each
        /// extra call adds the same mapping again and replaces lookupCommand with a new command.
        /// </summary>
        public void get_SelectCommand()
        {
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.apl());
            lookupCommand = this.CreateCommand2(StringTable.Drp());
        }
    }
    /// <summary>
    /// Builds five commands: the base SelectCommand, SecondaryCommand and three hiding properties.
    /// It does not hide DeleteCommand.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ActionStatusAdapter : AdapterBase
    {
        /// <summary>
        /// Storage for the hiding SelectCommand, separate from base.SelectCommand, which is filled
        /// with Drq.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectCommand")]
        private IDbCommand _selectByManagerIdCommand;
        [System.Runtime.CompilerServices.AccessedThroughProperty("InsertCommand")]
        private IDbCommand _selectOneCommand;
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateCommand")]
        private IDbCommand _selectByUserCommand;

        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return _selectByManagerIdCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectByManagerIdCommand = value;
            }
        }

        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return _selectOneCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectOneCommand = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return _selectByUserCommand;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                _selectByUserCommand = value;
            }
        }

        /// <summary>
        /// As in the other adapters, command setup runs after the base constructor has taken the
        /// connection by ref.
        /// </summary>
        public ActionStatusAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitializeCommands();
        }

        /// <summary>
        /// Registers the ui-to-DrQ mapping first, then fills the base slots before the hiding
        /// properties. None of these commands gets parameters in this method.
        /// </summary>
        private void InitializeCommands()
        {
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.DrQ());
            base.SelectCommand = base.CreateCommand2(StringTable.Drq());
            SecondaryCommand = base.CreateCommand2(StringTable.DrR());
            this.SelectCommand = base.CreateCommand2(StringTable.Drr());
            this.InsertCommand = base.CreateCommand2(StringTable.DrS());
            this.UpdateCommand = base.CreateCommand2(StringTable.Drs());
        }
    }
}
