/*
 * Sets up the ADO.NET commands for seven AdapterBase-derived adapters, each working over the
 * IDbConnection given to its constructor. Every constructor runs the base constructor, maps the
 * shared source table name StringTable.ui() to its own table, and then creates its commands,
 * taking all SQL text and parameter names from StringTable. Commands go either into AdapterBase's
 * slots or into extra slots the subclasses add: private fields behind properties that hide the
 * base members of the same name, getter/setter method pairs, or public fields. Parameters are
 * attached through DbAdapterHelper in a fixed order, while the Create* methods return a new
 * command per call.
 */
namespace App.Data2
{
    using App.Data4;
    using App.Resources;
    using DataSync;
    using System;
    using System.Data;
    using System.Runtime.CompilerServices;
    using System.Text;

    /// <summary>
    /// Uses only AdapterBase's own command slots: a select, a secondary command and a parameterised
    /// insert/update pair for one mapped table; it hides no base members.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class DebtExchangeAdapter : AdapterBase
    {
        /// <summary>
        /// The connection is taken by value, so base(ref connection) refers to this constructor's
        /// parameter. If AdapterBase assigned a new connection to it, the caller's variable would
        /// not change, unlike with the ref constructors further down.
        /// </summary>
        public DebtExchangeAdapter(IDbConnection connection) : base(ref connection)
        {
            this.InitClass();
        }

        /// <summary>
        /// The update command binds the same six data parameters as the insert, in the same order
        /// and with the same types and sizes, but moves the Guid from StringTable.wp() from first
        /// to last. If the provider binds parameters by position, each list has to follow the
        /// placeholder order in its own SQL text, so reorder parameters only together with that
        /// text.
        /// </summary>
        private void InitClass()
        {
            // Fills through DataAdapter from the source table StringTable.ui() land in this
            // adapter's own table. Every adapter below uses the same source name with a different
            // target.
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arF());
            base.SelectCommand = this.CreateCommand2(StringTable.CachedString16312());
            base.SecondaryCommand = this.CreateCommand2(StringTable.CachedString16313());
            base.InsertCommand = this.CreateCommand2(StringTable.CachedString16314());
            // Size 0 is passed for the fixed-width Guid, DateTime and Boolean values and for the
            // aCA() string, leaving that string's length to come from the value. 0xff caps the
            // cry() string at 255 characters.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.wp(), DbType.Guid, 0, StringTable.CachedString16315());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cry(), DbType.String, 0xff, StringTable.CachedString16316());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aCA(), DbType.String, 0, StringTable.vw());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString754(), DbType.Guid, 0, StringTable.adq());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VS(), DbType.DateTime, 0, StringTable.cQx());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Vs(), DbType.DateTime, 0, StringTable.cQY());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16317(), DbType.Boolean, 0, StringTable.CachedString16318());
            base.UpdateCommand = this.CreateCommand2(StringTable.CachedString16319());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.cry(), DbType.String, 0xff, StringTable.CachedString16316());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aCA(), DbType.String, 0, StringTable.vw());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString754(), DbType.Guid, 0, StringTable.adq());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.VS(), DbType.DateTime, 0, StringTable.cQx());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Vs(), DbType.DateTime, 0, StringTable.cQY());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16317(), DbType.Boolean, 0, StringTable.CachedString16318());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.wp(), DbType.Guid, 0, StringTable.CachedString16315());
        }
    }

    /// <summary>
    /// Read-only adapter with one table mapping and one select command. It has no parameters and no
    /// write commands.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class DatamartProcedureAdapter : AdapterBase
    {
        public DatamartProcedureAdapter(IDbConnection connection) : base(ref connection)
        {
            this.InitClass();
        }

        /// <summary>
        /// Unlike the other InitClass methods this one is public. The constructor already calls it,
        /// so a second call would add the ui() mapping again and replace SelectCommand with a new
        /// command object.
        /// </summary>
        public void InitClass()
        {
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arJ());
            base.SelectCommand = this.CreateCommand2(StringTable.CachedString16320());
        }
    }

    /// <summary>
    /// Two distinct commands live under the name SelectCommand: AdapterBase's slot and the new
    /// property declared here. Which one a caller reaches depends on the static type of its
    /// reference. Through AcceptStatusAdapter it gets the field below; through AdapterBase it gets
    /// the base slot.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class AcceptStatusAdapter : AdapterBase
    {
        /// <summary>
        /// Backing store for the hiding SelectCommand property. InitUpdateCommand fills it.
        /// </summary>
        private IDbCommand _UpdateAcceptStatusByManagerIdCommand;

        /// <summary>
        /// The connection is taken by ref and that same reference is forwarded to AdapterBase, so
        /// any assignment the base constructor makes to it also reaches the caller's variable.
        /// </summary>
        public AcceptStatusAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitClass();
        }

        /// <summary>
        /// The new modifier hides AdapterBase.SelectCommand rather than overriding it, and virtual
        /// lets subclasses override this hiding member. The setter is Synchronized, so it locks on
        /// this instance; the getter takes no lock.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return this._UpdateAcceptStatusByManagerIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._UpdateAcceptStatusByManagerIdCommand = value;
            }
        }

        /// <summary>
        /// Sets the secondary command, then the base select slot, then the hiding select slot. The
        /// last two write different storage, so neither overwrites the other.
        /// </summary>
        private void InitClass()
        {
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.ard());
            this.InitCountCommand();
            this.InitDeleteCommand();
            this.InitUpdateCommand();
        }

        private void InitCountCommand()
        {
            base.SecondaryCommand = base.CreateCommand2(StringTable.CachedString16321());
        }

        private void InitDeleteCommand()
        {
            // The base. prefix is needed here. this.SelectCommand would resolve to the hiding
            // property, and the command set by InitUpdateCommand would then overwrite this one.
            base.SelectCommand = base.CreateCommand2(StringTable.CachedString16322());
        }

        private void InitUpdateCommand()
        {
            // The this. prefix resolves to the hiding property, so this command goes into
            // _UpdateAcceptStatusByManagerIdCommand and base.SelectCommand keeps the command set
            // just before.
            this.SelectCommand = base.CreateCommand2(StringTable.CachedString16323());
        }

        /// <summary>
        /// Returns a new command with no parameters on each call. The adapter keeps no reference to
        /// it, so disposing of it is up to the caller.
        /// </summary>
        public IDbCommand CreateAcceptStatusCommand()
        {
            return (base.CreateCommand2(StringTable.CachedString16324()));
        }
    }

    /// <summary>
    /// Besides AdapterBase's slots, this adapter holds eight extra commands. Four sit behind
    /// properties that hide the base Select, Insert, Update and Delete members, and four sit behind
    /// getter/setter method pairs. InitClass and its helpers show which creating method fills which
    /// slot.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class DataExchangeAdapter : AdapterBase
    {
        /// <summary>
        /// The first four fields back the hiding properties and the last four back the method
        /// pairs. All of them stay null until InitClass fills them, and the public setters can
        /// replace them later.
        /// </summary>
        private IDbCommand _selectProcedureListByManagerCommand;
        private IDbCommand _selectDatamartProceduresGuids;
        private IDbCommand _selectProceduresForDataExchange;
        private IDbCommand _selectOutcomeSource;
        private IDbCommand _updateDataExchangeCommand;
        private IDbCommand _updateDataExchangeResults;
        private IDbCommand _updateDataExchangeHash;
        private IDbCommand _updateFinishTime;

        public DataExchangeAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitClass();
        }

        /// <summary>
        /// Returns the command built by InitSelectCommand. base.SelectCommand holds a different
        /// one, built by InitDeleteCommand.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return this._selectProcedureListByManagerCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectProcedureListByManagerCommand = value;
            }
        }

        /// <summary>
        /// Reading InsertCommand through a DataExchangeAdapter reference yields the command built
        /// by InitSelectAllProceduresForSendingCommand. It does not yield the parameterised base
        /// insert command that InitUpdateWasReadStatus builds.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return this._selectDatamartProceduresGuids;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectDatamartProceduresGuids = value;
            }
        }

        /// <summary>
        /// The parameterised command from InitUpdateCommand lives in the base slot. This property
        /// returns the one built by InitSelectAllCommand.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return this._selectProceduresForDataExchange;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectProceduresForDataExchange = value;
            }
        }

        /// <summary>
        /// This adapter never sets base.DeleteCommand. Only this hidden field is filled, by
        /// InitSelectProcedureListForSending.
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return this._selectOutcomeSource;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectOutcomeSource = value;
            }
        }

        /// <summary>
        /// Each of the four method pairs works like a property. The parameterless overload reads
        /// the field, and the one-argument overload writes it while holding a lock on this
        /// instance.
        /// </summary>
        public virtual IDbCommand UpdateDataExchangeCommand()
        {
            return this._updateDataExchangeCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void UpdateDataExchangeCommand(IDbCommand value)
        {
            this._updateDataExchangeCommand = value;
        }

        public virtual IDbCommand UpdateDataExchangeResults()
        {
            return this._updateDataExchangeResults;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void UpdateDataExchangeResults(IDbCommand value)
        {
            this._updateDataExchangeResults = value;
        }

        public virtual IDbCommand UpdateDataExchangeHash()
        {
            return this._updateDataExchangeHash;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void UpdateDataExchangeHash(IDbCommand value)
        {
            this._updateDataExchangeHash = value;
        }

        public virtual IDbCommand UpdateFinishTime()
        {
            return this._updateFinishTime;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void UpdateFinishTime(IDbCommand value)
        {
            this._updateFinishTime = value;
        }

        /// <summary>
        /// Each of the eleven helpers writes a different slot, so their order after the mapping
        /// does not change the result. The helper names do not state the slot. For example,
        /// InitUpdateWasReadStatus fills base.InsertCommand and InitSelectAllCommand fills the
        /// hiding UpdateCommand.
        /// </summary>
        private void InitClass()
        {
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arD());
            this.InitCountCommand();
            this.InitDeleteCommand();
            this.InitSelectCommand();
            this.InitSelectAllProceduresForSendingCommand();
            this.InitSelectAllCommand();
            this.InitSelectProcedureListForSending();
            this.InitUpdateCommand();
            this.InitSelectProcedureForSending();
            this.InitUpdateManagerDebtReceivingStatusCommand();
            this.InitUpdateManagerDebtorReceivingStatusCommand();
            this.InitUpdateWasReadStatus();
        }

        private void InitCountCommand()
        {
            // The secondary command has no parameters.
            base.SecondaryCommand = base.CreateCommand2(StringTable.Day());
        }

        private void InitDeleteCommand()
        {
            // Writes AdapterBase's SelectCommand, not the hiding property, which InitSelectCommand
            // fills separately.
            base.SelectCommand = base.CreateCommand2(StringTable.CachedString16326());
        }

        private void InitSelectCommand()
        {
            this.SelectCommand = base.CreateCommand2(StringTable.CachedString16327());
        }

        private void InitSelectAllCommand()
        {
            this.UpdateCommand = base.CreateCommand2(StringTable.CachedString16328());
        }

        private void InitSelectAllProceduresForSendingCommand()
        {
            this.InsertCommand = base.CreateCommand2(StringTable.CachedString16329());
        }

        private void InitSelectProcedureListForSending()
        {
            this.DeleteCommand = base.CreateCommand2(StringTable.CachedString16330());
        }

        private void InitSelectProcedureForSending()
        {
            // UpdateDataExchangeCommand(value) is the setter overload, so this stores the command
            // in _updateDataExchangeCommand.
            this.UpdateDataExchangeCommand(base.CreateCommand2(StringTable.CachedString16331()));
        }

        /// <summary>
        /// The base update command gets nine parameters, each using one StringTable string both as
        /// its name and as its last argument. In order they are five Booleans, an Int32, a
        /// DateTime, a sixth Boolean and, last, a Guid.
        /// </summary>
        private void InitUpdateCommand()
        {
            base.UpdateCommand = base.CreateCommand2(StringTable.CachedString16332());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16333(), DbType.Boolean, 0, StringTable.CachedString16333());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16334(), DbType.Boolean, 0, StringTable.CachedString16334());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16335(), DbType.Boolean, 0, StringTable.CachedString16335());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16336(), DbType.Boolean, 0, StringTable.CachedString16336());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16337(), DbType.Boolean, 0, StringTable.CachedString16337());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16338(), DbType.Int32, 0, StringTable.CachedString16338());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aag(), DbType.DateTime, 0, StringTable.aag());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16339(), DbType.Boolean, 0, StringTable.CachedString16339());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
        }

        private void InitUpdateManagerDebtReceivingStatusCommand()
        {
            // Stores the command through the setter overload into _updateDataExchangeHash.
            this.UpdateDataExchangeHash(base.CreateCommand2(StringTable.CachedString16340()));
        }

        private void InitUpdateManagerDebtorReceivingStatusCommand()
        {
            // Stores the command through the setter overload into _updateFinishTime.
            this.UpdateFinishTime(base.CreateCommand2(StringTable.CachedString16341()));
        }

        /// <summary>
        /// Fills AdapterBase.InsertCommand with nine parameters. Each has its own name but takes
        /// its last argument from the update command's strings (CachedString747 and
        /// CachedString16333 to 16339), in a different order: Guid first, then a string capped at
        /// 0x20, i.e. 32 characters, whose last argument has no counterpart in the update command,
        /// then the Booleans and the Int32. The update command's DateTime from aag() has no match
        /// here.
        /// </summary>
        private void InitUpdateWasReadStatus()
        {
            base.InsertCommand = base.CreateCommand2(StringTable.CachedString16342());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aaF(), DbType.String, 0x20, StringTable.CachedString16343());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16344(), DbType.Boolean, 0, StringTable.CachedString16333());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16345(), DbType.Boolean, 0, StringTable.CachedString16334());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16346(), DbType.Boolean, 0, StringTable.CachedString16335());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16347(), DbType.Boolean, 0, StringTable.CachedString16336());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16348(), DbType.Boolean, 0, StringTable.CachedString16337());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16349(), DbType.Int32, 0, StringTable.CachedString16338());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16350(), DbType.Boolean, 0, StringTable.CachedString16339());
        }

        /// <summary>
        /// Builds the SQL from three StringTable pieces with AppendLine, so each piece, including
        /// the last, ends with Environment.NewLine. Returns a new command on each call with the
        /// manager Guid bound under CachedString746. The adapter keeps no reference to it, so
        /// disposing of it is the caller's job.
        /// </summary>
        public IDbCommand CreateProcedureListByManagerCommand(Guid aManagerId)
        {
            StringBuilder text = new StringBuilder();
            text.AppendLine(StringTable.CachedString16351());
            text.AppendLine(StringTable.CachedString16352());
            text.AppendLine(StringTable.CachedString16353());
            IDbCommand command = base.CreateCommand2(text.ToString());
            DbAdapterHelper.AddParameter(command, StringTable.CachedString746(), aManagerId, DbType.Guid);
            return command;
        }

        /// <summary>
        /// Like the method above but uses a single piece of text. The procedure Guid is bound under
        /// LocalText649, the same name InitUpdateWasReadStatus gives its first parameter.
        /// </summary>
        public IDbCommand CreateProcedureByIdCommand(Guid aFinanceProcedureGuid)
        {
            IDbCommand command = base.CreateCommand2(StringTable.CachedString16354());
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), aFinanceProcedureGuid, DbType.Guid);
            return command;
        }
    }

    /// <summary>
    /// Fills AdapterBase's select, secondary, insert, update, delete and write slots. It also fills
    /// four more commands under hiding properties and one behind the SelectByAccountCommand method
    /// pair.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class CardStateAdapter : AdapterBase
    {
        private IDbCommand _updateCardStateCommand;
        private IDbCommand _selectMeasuresCommand;
        private IDbCommand _selectCardNumsCommand;
        private IDbCommand _countByCardNumCommand;
        private IDbCommand _selectByAccountCommand;

        public CardStateAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitClass();
        }

        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return this._updateCardStateCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._updateCardStateCommand = value;
            }
        }

        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return this._selectMeasuresCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectMeasuresCommand = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return this._selectCardNumsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectCardNumsCommand = value;
            }
        }

        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return this._countByCardNumCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._countByCardNumCommand = value;
            }
        }

        /// <summary>
        /// The parameterless overload reads the command, and the overload below stores one while
        /// holding a lock on this instance.
        /// </summary>
        public virtual IDbCommand SelectByAccountCommand()
        {
            return this._selectByAccountCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SelectByAccountCommand(IDbCommand value)
        {
            this._selectByAccountCommand = value;
        }

        /// <summary>
        /// The base-qualified assignments fill AdapterBase's slots, and parameters are added to
        /// those same objects. The this-qualified assignments near the end touch only the hiding
        /// fields. Switching a base. prefix to this., or the reverse, would move that command into
        /// the other slot.
        /// </summary>
        private void InitClass()
        {
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arh());
            base.SelectCommand = base.CreateCommand2(StringTable.CachedString16355());
            base.SecondaryCommand = base.CreateCommand2(StringTable.CachedString16356());
            this.SelectByAccountCommand(base.CreateCommand2(StringTable.CachedString16357()));
            // The insert binds twelve parameters: the Zd() Guid first, then the vV() Guid, a Byte,
            // a Boolean, a DateTime, six strings and a final DateTime. The string sizes are 0xff
            // (255), 0, 20, 5, 0x13 (19) and 0; size 0 declares no length.
            base.InsertCommand = base.CreateCommand2(StringTable.CachedString16358());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Zd(), DbType.Guid, 0, StringTable.Zd());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.vV(), DbType.Guid, 0, StringTable.vV());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16359(), DbType.Byte, 0, StringTable.CachedString16359());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16360(), DbType.Boolean, 0, StringTable.CachedString16360());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16361(), DbType.DateTime, 0, StringTable.CachedString16361());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bMw(), DbType.String, 0xff, StringTable.bMw());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16362(), DbType.String, 0, StringTable.CachedString16362());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16363(), DbType.String, 20, StringTable.CachedString16363());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16364(), DbType.String, 5, StringTable.CachedString16364());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16365(), DbType.String, 0x13, StringTable.CachedString16365());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16366(), DbType.String, 0, StringTable.CachedString16366());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16367(), DbType.DateTime, 0, StringTable.CachedString16367());
            // The update binds the same eleven data parameters in the same order, with the same
            // types and sizes, and puts the Zd() Guid last instead of first.
            base.UpdateCommand = base.CreateCommand2(StringTable.CachedString16368());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.vV(), DbType.Guid, 0, StringTable.vV());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16359(), DbType.Byte, 0, StringTable.CachedString16359());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16360(), DbType.Boolean, 0, StringTable.CachedString16360());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16361(), DbType.DateTime, 0, StringTable.CachedString16361());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bMw(), DbType.String, 0xff, StringTable.bMw());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16362(), DbType.String, 0, StringTable.CachedString16362());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16363(), DbType.String, 20, StringTable.CachedString16363());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16364(), DbType.String, 5, StringTable.CachedString16364());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16365(), DbType.String, 0x13, StringTable.CachedString16365());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16366(), DbType.String, 0, StringTable.CachedString16366());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16367(), DbType.DateTime, 0, StringTable.CachedString16367());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Zd(), DbType.Guid, 0, StringTable.Zd());
            // These four commands go into the hiding properties' fields, not into the AdapterBase
            // slots set above, so base.InsertCommand and base.UpdateCommand keep their parameters.
            this.SelectCommand = base.CreateCommand2(StringTable.CachedString16369());
            this.InsertCommand = base.CreateCommand2(StringTable.CachedString16370());
            this.UpdateCommand = base.CreateCommand2(StringTable.CachedString16371());
            this.DeleteCommand = base.CreateCommand2(StringTable.CachedString16372());
            // The delete binds only the Zd() Guid, the parameter that leads the insert and closes
            // the update.
            base.DeleteCommand = base.CreateCommand2(StringTable.CachedString16373());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.Zd(), DbType.Guid, 0, StringTable.Zd());
            // WriteCommand is created without parameters.
            base.WriteCommand = base.CreateCommand2(StringTable.CachedString16374());
        }
    }

    /// <summary>
    /// Apart from the table mapping, this adapter sets nothing in AdapterBase. Its five commands
    /// all go into the hiding properties and the UpdateDebtAnalyseCommand method pair.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class DebtAnalyseAdapter : AdapterBase
    {
        private IDbCommand _SelectMaxRevisionCommand;
        private IDbCommand _SelectAllDebtsCommand;
        private IDbCommand _SelectAllUnsendedDebtsCommand;
        private IDbCommand _SelectAllUnsendedDebtsByManProcIdCommand;
        private IDbCommand _UpdateDebtDebtAnalyseCommand;

        /// <summary>
        /// Each helper after InitClass fills a different slot, so their order does not affect the
        /// result. SelectAllDebts fills SelectCommand, SelectMaxRevision fills the
        /// UpdateDebtAnalyseCommand pair, InitUpdateDebtDebtAnalyseCommand fills InsertCommand,
        /// InitSelectAllUnsendedDebtsCommand fills UpdateCommand, and UpdateDebtDebtAnalyseCommand2
        /// fills DeleteCommand.
        /// </summary>
        public DebtAnalyseAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitClass();
            this.SelectAllDebts();
            this.SelectMaxRevision();
            this.InitUpdateDebtDebtAnalyseCommand();
            this.InitSelectAllUnsendedDebtsCommand();
            this.UpdateDebtDebtAnalyseCommand2();
        }

        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return this._SelectMaxRevisionCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SelectMaxRevisionCommand = value;
            }
        }

        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return this._SelectAllDebtsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SelectAllDebtsCommand = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return this._SelectAllUnsendedDebtsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SelectAllUnsendedDebtsCommand = value;
            }
        }

        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return this._SelectAllUnsendedDebtsByManProcIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SelectAllUnsendedDebtsByManProcIdCommand = value;
            }
        }

        public virtual IDbCommand UpdateDebtAnalyseCommand()
        {
            return this._UpdateDebtDebtAnalyseCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void UpdateDebtAnalyseCommand(IDbCommand value)
        {
            this._UpdateDebtDebtAnalyseCommand = value;
        }

        private void InitClass()
        {
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tN());
        }

        private void InitUpdateDebtDebtAnalyseCommand()
        {
            this.InsertCommand = base.CreateCommand2(StringTable.CachedString16375());
        }

        private void InitSelectAllUnsendedDebtsCommand()
        {
            this.UpdateCommand = base.CreateCommand2(StringTable.CachedString16376());
        }

        /// <summary>
        /// The command is created straight from base.Connection rather than through CreateCommand2
        /// and then given text joined from six pieces. Append adds no separators, so any spacing
        /// between the pieces has to be inside the strings themselves.
        /// </summary>
        private void UpdateDebtDebtAnalyseCommand2()
        {
            this.DeleteCommand = base.Connection.CreateCommand();
            StringBuilder sb = new StringBuilder();
            sb.Append(StringTable.CPv());
            sb.Append(StringTable.csv());
            sb.Append(StringTable.Clk());
            sb.Append(StringTable.CachedString16377());
            sb.Append(StringTable.CachedString16378());
            sb.Append(StringTable.CachedString16379());
            this.DeleteCommand.CommandText = sb.ToString();
        }

        private void SelectAllDebts()
        {
            // this.SelectCommand is the hiding property, so the command is created and its text is
            // set on the same _SelectMaxRevisionCommand object. base.SelectCommand is untouched.
            this.SelectCommand = base.Connection.CreateCommand();
            this.SelectCommand.CommandText = StringTable.CachedString16380();
        }

        /// <summary>
        /// Eight text pieces are joined without separators, one of them the Clk() piece also used
        /// by UpdateDebtDebtAnalyseCommand2. The command gets five parameters: two strings, an
        /// Int32, a string and a Guid. Here each parameter's name and last argument come from
        /// different strings.
        /// </summary>
        private void SelectMaxRevision()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(StringTable.CachedString16381());
            sb.Append(StringTable.CachedString16382());
            sb.Append(StringTable.CachedString16383());
            sb.Append(StringTable.CachedString16384());
            sb.Append(StringTable.CachedString16385());
            sb.Append(StringTable.CachedString16386());
            sb.Append(StringTable.Clk());
            sb.Append(StringTable.CachedString16387());
            // The setter overload stores the new command first, and the getter calls that follow
            // read it back. If this call moved below them, the getter would return null and the
            // CommandText assignment would throw a NullReferenceException.
            this.UpdateDebtAnalyseCommand(base.Connection.CreateCommand());
            this.UpdateDebtAnalyseCommand().CommandText = sb.ToString();
            DbAdapterHelper.AddSizedParameter(this.UpdateDebtAnalyseCommand(), StringTable.CachedString16388(), DbType.String, 0, StringTable.CachedString16389());
            DbAdapterHelper.AddSizedParameter(this.UpdateDebtAnalyseCommand(), StringTable.CachedString16390(), DbType.String, 0, StringTable.CachedString16391());
            DbAdapterHelper.AddSizedParameter(this.UpdateDebtAnalyseCommand(), StringTable.CachedString16392(), DbType.Int32, 0, StringTable.CachedString16393());
            DbAdapterHelper.AddSizedParameter(this.UpdateDebtAnalyseCommand(), StringTable.CachedString16394(), DbType.String, 0, StringTable.CachedString16395());
            DbAdapterHelper.AddSizedParameter(this.UpdateDebtAnalyseCommand(), StringTable.CachedString16396(), DbType.Guid, 0, StringTable.bLB());
        }
    }

    /// <summary>
    /// Extra commands are public fields rather than properties, so they take no lock and any caller
    /// can replace them. There is no InitClass; all setup happens in the constructor.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public class ExchangeCommandAdapter : AdapterBase
    {
        public IDbCommand SelectProcedureCommand;
        public IDbCommand InsertDebtCommand;
        public IDbCommand SelectDebtCommand;
        public IDbCommand DeleteDebtCommand;
        public IDbCommand UpdateDebtCommand;
        public IDbCommand SelectRevisionCommand;
        public IDbCommand SelectAllDebtsCommand;
        public IDbCommand CountDebtsCommand;
        public IDbCommand SelectByGuidCommand;
        /// <summary>
        /// Ten builders run after the mapping. Each writes a distinct public field, except
        /// SelectLegalPersonsByLastChanged, which fills AdapterBase.SelectCommand. Builder names do
        /// not tell which field they fill; for example, SetProceduresFrozenStatus fills
        /// InsertDebtCommand.
        /// </summary>
        public ExchangeCommandAdapter(ref IDbConnection connection) : base(ref connection)
        {
            base.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.XA());
            this.SelectByManagerIdCommand();
            this.SetProceduresFrozenStatus();
            this.SelectProceduresByGuids();
            this.SelectProceduresByLastChangeTime();
            this.SelectDebtsByLastChangeTimeCommand();
            this.SelectCreditorRequestsByLastChangeTime();
            this.SelectMessagesByLastChanged();
            this.SelectFinanceManagersByLastChanged();
            this.SelectLegalPersonsByLastChanged();
            this.SelectProfilesByLastChanged();
        }

        private void SelectByManagerIdCommand()
        {
            this.SelectProcedureCommand = base.CreateCommand2(StringTable.CachedString16397());
        }

        private void SetProceduresFrozenStatus()
        {
            // Eight parameters, each named by the same string it takes as its last argument: a
            // Guid, an Int32, an unsized string, a DateTime, two strings of at most 50 characters
            // and two Booleans.
            this.InsertDebtCommand = base.CreateCommand2(StringTable.CachedString16398());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.vV(), DbType.Guid, 0, StringTable.vV());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.CYj(), DbType.Int32, 0, StringTable.CYj());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.BNS(), DbType.String, 0, StringTable.BNS());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.aQt(), DbType.DateTime, 0, StringTable.aQt());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.CYK(), DbType.String, 50, StringTable.CYK());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.CYk(), DbType.String, 50, StringTable.CYk());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.CachedString16399(), DbType.Boolean, 0, StringTable.CachedString16399());
            DbAdapterHelper.AddSizedParameter(this.InsertDebtCommand, StringTable.CachedString16400(), DbType.Boolean, 0, StringTable.CachedString16400());
        }

        private void SelectProceduresByGuids()
        {
            this.SelectDebtCommand = base.CreateCommand2(StringTable.CachedString16401());
        }

        private void SelectProceduresByLastChangeTime()
        {
            this.DeleteDebtCommand = base.CreateCommand2(StringTable.CachedString16402());
        }

        private void SelectDebtsByLastChangeTimeCommand()
        {
            // This command and the next three are created directly from base.Connection with their
            // text set afterwards, unlike the CreateCommand2 commands above. None of them has
            // parameters.
            this.UpdateDebtCommand = base.Connection.CreateCommand();
            this.UpdateDebtCommand.CommandText = StringTable.CachedString16403();
        }

        private void SelectCreditorRequestsByLastChangeTime()
        {
            this.SelectRevisionCommand = base.Connection.CreateCommand();
            this.SelectRevisionCommand.CommandText = StringTable.CachedString16404();
        }

        private void SelectMessagesByLastChanged()
        {
            this.SelectAllDebtsCommand = base.Connection.CreateCommand();
            this.SelectAllDebtsCommand.CommandText = StringTable.CachedString16405();
        }

        private void SelectFinanceManagersByLastChanged()
        {
            this.CountDebtsCommand = base.Connection.CreateCommand();
            this.CountDebtsCommand.CommandText = StringTable.CachedString16406();
        }

        private void SelectLegalPersonsByLastChanged()
        {
            // ExchangeCommandAdapter declares no SelectCommand of its own, so this.SelectCommand
            // here and base.SelectCommand on the next line name the same AdapterBase member.
            this.SelectCommand = base.Connection.CreateCommand();
            base.SelectCommand.CommandText = StringTable.CachedString16407();
        }

        private void SelectProfilesByLastChanged()
        {
            StringBuilder sb = new StringBuilder();
            // The opening piece of the text depends on the provider. One string is used when
            // DbConnectionManager reports an Npgsql connection and another for every other kind,
            // and the shared tail is appended after either.
            if (DbConnectionManager.GetConnectionKind(base.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
            {
                sb.Append(StringTable.CachedString16408());
            }
            else
            {
                sb.Append(StringTable.CachedString16409());
            }
            sb.Append(StringTable.CachedString16410());
            this.SelectByGuidCommand = base.CreateCommand2(sb.ToString());
        }

        /// <summary>
        /// Returns a fresh command on each call that the adapter does not keep, with its two text
        /// pieces joined without a separator. registerRecordId is bound as a Guid. lastChangeTime
        /// is bound as a string rather than a DateTime, so the caller chooses its text form.
        /// </summary>
        public IDbCommand CreateExchangeCommand(Guid registerRecordId, string lastChangeTime)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(StringTable.CachedString16411());
            sb.Append(StringTable.CachedString16412());
            IDbCommand command = base.Connection.CreateCommand();
            command.CommandText = sb.ToString();
            DbAdapterHelper.AddParameter(command, StringTable.LocalText680(), registerRecordId, DbType.Guid);
            DbAdapterHelper.AddParameter(command, StringTable.aNG(), lastChangeTime, DbType.String);
            return command;
        }
    }
}
