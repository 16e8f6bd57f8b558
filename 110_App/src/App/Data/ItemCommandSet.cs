/*
 * Builds and holds the set of database commands for one item table on a single connection, with
 * provider-specific SQL chosen where the connection kind matters. The constructor passes the
 * connection to AdapterBase and then runs InitializeCommands once, which creates every stored
 * command and sets its StringTable text. The two large parameter lists belong to the base
 * adapter's insert and update commands. The other stored commands have plain getter and setter
 * pairs or shadowing properties. The Create methods build a new command on each call from
 * StringTable fragments and the given values. They return it without storing it, so the caller
 * owns it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.Data
{
    /// <summary>
    /// Marked ComVisible so COM clients can see the type. Most extra commands are exposed as Get
    /// and Set method pairs rather than properties. Every stored command is created against the
    /// same Connection inside the constructor. A caller that swaps in its own command through a
    /// setter should create it on that connection too.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ItemCommandSet : AdapterBase
    {
        /// <summary>
        /// Backs the shadowing SelectCommand property. The constructor gives it
        /// SelectAllForSearchCommandText and no parameters. CreateInListCommand does not reuse this
        /// command; it builds a fresh one with its own IN list.
        /// </summary>
        private IDbCommand selectAllForSearchCommand;

        /// <summary>
        /// Backs the shadowing InsertCommand property, although the constructor fills it with
        /// SelectGroupCommandText. The parameterized insert lives in base.InsertCommand instead.
        /// </summary>
        private IDbCommand selectGroupCommand;

        /// <summary>
        /// Backs the shadowing UpdateCommand property; it is created through CreateCommand2 from
        /// SelectAllByGroupCommandText.
        /// </summary>
        private IDbCommand selectAllByGroupCommand;

        /// <summary>
        /// Backs the shadowing DeleteCommand property and holds SelectGroupTagCommandText, not
        /// base.DeleteCommand.
        /// </summary>
        private IDbCommand selectGroupTagCommand;

        /// <summary>
        /// Created with DeleteGroupCommandText and no parameters, so callers add any parameters the
        /// text needs before running it.
        /// </summary>
        private IDbCommand deleteGroupCommand;

        /// <summary>
        /// Created through CreateCommand2, so no parameters are added here.
        /// </summary>
        private IDbCommand selectLastItemNumberCommand;

        /// <summary>
        /// The only select command among these fields that gets parameters in the constructor: a
        /// Guid, a processing id and a title.
        /// </summary>
        private IDbCommand selectCheckForSimilarCommand;

        /// <summary>
        /// These stored commands get their text in InitializeCommands and no parameters there.
        /// </summary>
        private IDbCommand selectBySystemGroupCommand;

        private IDbCommand selectCountByBankCommand;

        private IDbCommand selectCashAssetsByAccountId;

        private IDbCommand selectAllItemList;

        private IDbCommand selectValutaByManprocId;

        private IDbCommand selectAllForIGItemList;

        private IDbCommand selectAllItemForKMAndIG;

        private IDbCommand selectAllCustomGroupIG;

        private IDbCommand selectAllByManprocIdAndGroupId;

        private IDbCommand selectMortgageItemByManProcId;

        private IDbCommand selectClaimIdCommand;

        private IDbCommand selectManprocIdAndIsPersonalCommand;

        private IDbCommand selectByGroupForPhysicCommand;

        /// <summary>
        /// The creditor and claim update commands are created with text only; callers must supply
        /// their parameters.
        /// </summary>
        private IDbCommand updateCreditorClaimIdCommand;

        private IDbCommand updateCreditorIdByManProcIdCommand;

        private IDbCommand cleanClaimIdByClaimIdCommand;

        /// <summary>
        /// Both pinned-file commands are created last in InitializeCommands through CreateCommand2.
        /// </summary>
        private IDbCommand updateHasPinnedFileCommand;

        private IDbCommand updateHasPinnedFileAllToFalseCommand;

        /// <summary>
        /// Text depends on the connection kind: one text for OleDb, another for Npgsql. For any
        /// other kind the command is created with no CommandText set.
        /// </summary>
        private IDbCommand mergedCommand;

        /// <summary>
        /// The "new" modifier hides AdapterBase.SelectCommand instead of overriding it. Code typed
        /// as ItemCommandSet reaches selectAllForSearchCommand. Code typed as AdapterBase reaches
        /// the base command, which InitializeCommands sets to SelectCommandText. Which one a caller
        /// gets depends only on the static type it uses.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get { return this.selectAllForSearchCommand; }
            set { this.selectAllForSearchCommand = value; }
        }

        /// <summary>
        /// Hides base.InsertCommand the same way. Through this type it returns the group-select
        /// command, while the base adapter keeps the 51-parameter insert.
        /// </summary>
        public new virtual IDbCommand InsertCommand
        {
            get { return this.selectGroupCommand; }
            set { this.selectGroupCommand = value; }
        }

        /// <summary>
        /// Hides base.UpdateCommand. Through this type it returns the command built from
        /// SelectAllByGroupCommandText; the base property keeps the 50-parameter update.
        /// </summary>
        public new virtual IDbCommand UpdateCommand
        {
            get { return this.selectAllByGroupCommand; }
            set { this.selectAllByGroupCommand = value; }
        }

        /// <summary>
        /// Hides base.DeleteCommand. Through this type it returns the group-tag select, while
        /// base.DeleteCommand holds DeleteCommandText.
        /// </summary>
        public new virtual IDbCommand DeleteCommand
        {
            get { return this.selectGroupTagCommand; }
            set { this.selectGroupTagCommand = value; }
        }

        /// <summary>
        /// Each Get and Set pair below only reads or writes its field. Nothing is validated, and
        /// setting a new command does not dispose the one it replaces.
        /// </summary>
        public virtual IDbCommand GetDeleteGroupCommand()
        {
            return this.deleteGroupCommand;
        }

        /// <summary>
        /// Accepts null; later use of the getter would then return null.
        /// </summary>
        public virtual void SetDeleteGroupCommand(IDbCommand command)
        {
            this.deleteGroupCommand = command;
        }

        public virtual IDbCommand GetSelectLastItemNumberCommand()
        {
            return this.selectLastItemNumberCommand;
        }

        public virtual void SetSelectLastItemNumberCommand(IDbCommand command)
        {
            this.selectLastItemNumberCommand = command;
        }

        public virtual IDbCommand GetSelectCheckForSimilarCommand()
        {
            return this.selectCheckForSimilarCommand;
        }

        public virtual void SetSelectCheckForSimilarCommand(IDbCommand command)
        {
            this.selectCheckForSimilarCommand = command;
        }

        public virtual IDbCommand GetSelectBySystemGroupCommand()
        {
            return this.selectBySystemGroupCommand;
        }

        public virtual void SetSelectBySystemGroupCommand(IDbCommand command)
        {
            this.selectBySystemGroupCommand = command;
        }

        public virtual IDbCommand GetSelectCountByBankCommand()
        {
            return this.selectCountByBankCommand;
        }

        public virtual void SetSelectCountByBankCommand(IDbCommand command)
        {
            this.selectCountByBankCommand = command;
        }

        /// <summary>
        /// Unlike most pairs, these accessor names drop the Command suffix but behave the same way.
        /// </summary>
        public virtual IDbCommand GetSelectCashAssetsByAccountId()
        {
            return this.selectCashAssetsByAccountId;
        }

        public virtual void SetSelectCashAssetsByAccountId(IDbCommand command)
        {
            this.selectCashAssetsByAccountId = command;
        }

        public virtual IDbCommand GetSelectAllItemList()
        {
            return this.selectAllItemList;
        }

        public virtual void SetSelectAllItemList(IDbCommand command)
        {
            this.selectAllItemList = command;
        }

        public virtual IDbCommand GetSelectValutaByManprocId()
        {
            return this.selectValutaByManprocId;
        }

        public virtual void SetSelectValutaByManprocId(IDbCommand command)
        {
            this.selectValutaByManprocId = command;
        }

        public virtual IDbCommand GetSelectAllForIGItemList()
        {
            return this.selectAllForIGItemList;
        }

        public virtual void SetSelectAllForIGItemList(IDbCommand command)
        {
            this.selectAllForIGItemList = command;
        }

        public virtual IDbCommand GetSelectAllItemForKMAndIG()
        {
            return this.selectAllItemForKMAndIG;
        }

        public virtual void SetSelectAllItemForKMAndIG(IDbCommand command)
        {
            this.selectAllItemForKMAndIG = command;
        }

        public virtual IDbCommand GetSelectAllCustomGroupIG()
        {
            return this.selectAllCustomGroupIG;
        }

        public virtual void SetSelectAllCustomGroupIG(IDbCommand command)
        {
            this.selectAllCustomGroupIG = command;
        }

        public virtual IDbCommand GetSelectAllByManprocIdAndGroupId()
        {
            return this.selectAllByManprocIdAndGroupId;
        }

        public virtual void SetSelectAllByManprocIdAndGroupId(IDbCommand command)
        {
            this.selectAllByManprocIdAndGroupId = command;
        }

        public virtual IDbCommand GetSelectMortgageItemByManProcId()
        {
            return this.selectMortgageItemByManProcId;
        }

        public virtual void SetSelectMortgageItemByManProcId(IDbCommand command)
        {
            this.selectMortgageItemByManProcId = command;
        }

        /// <summary>
        /// The getter for a command that InitializeCommands fills with SelectClaimIdCommandText and
        /// no parameters.
        /// </summary>
        public virtual IDbCommand GetSelectClaimIdCommand()
        {
            return this.selectClaimIdCommand;
        }

        public virtual void SetSelectClaimIdCommand(IDbCommand command)
        {
            this.selectClaimIdCommand = command;
        }

        public virtual IDbCommand GetSelectManprocIdAndIsPersonalCommand()
        {
            return this.selectManprocIdAndIsPersonalCommand;
        }

        public virtual void SetSelectManprocIdAndIsPersonalCommand(IDbCommand command)
        {
            this.selectManprocIdAndIsPersonalCommand = command;
        }

        public virtual IDbCommand GetSelectByGroupForPhysicCommand()
        {
            return this.selectByGroupForPhysicCommand;
        }

        public virtual void SetSelectByGroupForPhysicCommand(IDbCommand command)
        {
            this.selectByGroupForPhysicCommand = command;
        }

        public virtual IDbCommand GetUpdateCreditorClaimIdCommand()
        {
            return this.updateCreditorClaimIdCommand;
        }

        public virtual void SetUpdateCreditorClaimIdCommand(IDbCommand command)
        {
            this.updateCreditorClaimIdCommand = command;
        }

        public virtual IDbCommand GetUpdateCreditorIdByManProcIdCommand()
        {
            return this.updateCreditorIdByManProcIdCommand;
        }

        public virtual void SetUpdateCreditorIdByManProcIdCommand(IDbCommand command)
        {
            this.updateCreditorIdByManProcIdCommand = command;
        }

        public virtual IDbCommand GetCleanClaimIdByClaimIdCommand()
        {
            return this.cleanClaimIdByClaimIdCommand;
        }

        public virtual void SetCleanClaimIdByClaimIdCommand(IDbCommand command)
        {
            this.cleanClaimIdByClaimIdCommand = command;
        }

        public virtual IDbCommand GetUpdateHasPinnedFileCommand()
        {
            return this.updateHasPinnedFileCommand;
        }

        public virtual void SetUpdateHasPinnedFileCommand(IDbCommand command)
        {
            this.updateHasPinnedFileCommand = command;
        }

        public virtual IDbCommand GetUpdateHasPinnedFileAllToFalseCommand()
        {
            return this.updateHasPinnedFileAllToFalseCommand;
        }

        public virtual void SetUpdateHasPinnedFileAllToFalseCommand(IDbCommand command)
        {
            this.updateHasPinnedFileAllToFalseCommand = command;
        }

        /// <summary>
        /// Reads the provider-dependent command. It can return a command with no CommandText when
        /// the connection is neither OleDb nor Npgsql.
        /// </summary>
        public virtual IDbCommand GetMergedCommand()
        {
            return this.mergedCommand;
        }

        public virtual void SetMergedCommand(IDbCommand command)
        {
            this.mergedCommand = command;
        }

        /// <summary>
        /// Passes the connection by reference to AdapterBase. InitializeCommands then uses
        /// this.Connection and this.DataAdapter, so both must be set by the base constructor before
        /// this body runs.
        /// </summary>
        public ItemCommandSet(ref IDbConnection connection)
            : base(ref connection)
        {
           // All commands exist once construction finishes; no lazy creation happens later.
           this.InitializeCommands();
        }

        /// <summary>
        /// Runs once from the constructor and creates commands in a fixed sequence. The shadowing
        /// properties and the base properties are assigned separately. The branch for the merged
        /// command checks the connection kind, so the same instance never mixes provider texts.
        /// Commands built with CreateCommand2 take their text as an argument. The others are made
        /// with Connection.CreateCommand and given CommandText afterwards.
        /// </summary>
        private void InitializeCommands()
        {
            // Maps the source table name to the DataSet table name so that DataAdapter fills and
            // updates target the expected DataTable.
            this.DataAdapter.TableMappings.Add(StringTable.ItemTableName(), StringTable.ItemDataSetTableName());
            this.SecondaryCommand = this.CreateCommand2(StringTable.SecondaryCommandText());

            // Sets the base adapter's select, separate from the shadowing SelectCommand assigned a
            // few lines below.
            base.SelectCommand = this.Connection.CreateCommand();
            base.SelectCommand.CommandText = StringTable.SelectCommandText();

            this.SetSelectAllByManprocIdAndGroupId(this.CreateCommand2(StringTable.SelectAllByManprocIdAndGroupIdCommandText()));

            this.SetSelectMortgageItemByManProcId(this.CreateCommand2(StringTable.SelectItemsByManProcIdForMortgageCommandText()));

            // Assigning through "this" goes to the shadowing property, which stores the command in
            // selectAllForSearchCommand and leaves base.SelectCommand unchanged.
            this.SelectCommand = this.Connection.CreateCommand();
            this.SelectCommand.CommandText = StringTable.SelectAllForSearchCommandText();

            this.InsertCommand = this.Connection.CreateCommand();
            this.InsertCommand.CommandText = StringTable.SelectGroupCommandText();

            this.UpdateCommand = this.CreateCommand2(StringTable.SelectAllByGroupCommandText());

            this.DeleteCommand = this.Connection.CreateCommand();
            this.DeleteCommand.CommandText = StringTable.SelectGroupTagCommandText();

            this.SetSelectLastItemNumberCommand(this.CreateCommand2(StringTable.SelectLastItemNumberCommandText()));

            // The command is stored first and then read back through the getter to set its text
            // and parameters. Replacing the field between these lines would put the parameters on
            // a different command.
            this.SetSelectCheckForSimilarCommand(this.Connection.CreateCommand());
            this.GetSelectCheckForSimilarCommand().CommandText = StringTable.SelectCheckForSimilarCommandText();
            IDbCommand checkForSimilarCommand = this.GetSelectCheckForSimilarCommand();
            // Three parameters are added: a Guid under the LocalText649 name, an Int64 processing
            // id with precision 10 and scale 0, and a string of size 255 for the title. The
            // LocalText649 name recurs as the single Guid parameter in several Create methods
            // below.
            DbAdapterHelper.AddSizedParameter(checkForSimilarCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            // Argument order appears to be name, type, size, direction, a boolean, precision,
            // scale, source column and row version, matching the longer overload used for decimals
            // in the update list.
            DbAdapterHelper.AddFullParameterNoValue(checkForSimilarCommand, StringTable.ProcessingIdParam(), DbType.Int64, 0, ParameterDirection.Input, false, 10, 0, StringTable.ProcessingIdColumn(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(checkForSimilarCommand, StringTable.TitleParam(), DbType.String, 255, StringTable.TitleColumn());

            this.SetSelectAllItemForKMAndIG(this.CreateCommand2(StringTable.SelectAllItemForKMAndIGCommandText()));

            this.SetSelectBySystemGroupCommand(this.Connection.CreateCommand());
            this.GetSelectBySystemGroupCommand().CommandText = StringTable.SelectBySystemGroupCommandText();

            this.SetSelectClaimIdCommand(this.Connection.CreateCommand());
            this.GetSelectClaimIdCommand().CommandText = StringTable.SelectClaimIdCommandText();

            this.SetSelectManprocIdAndIsPersonalCommand(this.Connection.CreateCommand());
            this.GetSelectManprocIdAndIsPersonalCommand().CommandText = StringTable.SelectManprocIdAndIsPersonalCommandText();

            this.SetSelectByGroupForPhysicCommand(this.Connection.CreateCommand());
            this.GetSelectByGroupForPhysicCommand().CommandText = StringTable.SelectByGroupForPhysicCommandText();

            this.SetSelectAllCustomGroupIG(this.CreateCommand2(StringTable.SelectAllCustomGroupIGCommandText()));

            // The base adapter's insert gets 51 parameters, one per line. The nth parameter pairs
            // with ItemColumn n. Slots 2, 4, 5, 17, 32, 35 and 45 use differently named
            // StringTable entries, yet keep that position. For example, slot 4 is
            // ProcessingIdParam with ProcessingIdColumn. Adding or removing a column means
            // changing this list and the insert text together.
            base.InsertCommand = this.Connection.CreateCommand();
            base.InsertCommand.CommandText = StringTable.InsertCommandText();
            IDbCommand insertCommand = base.InsertCommand;
            // Sizes follow the type: 0 for Guids, numbers and dates, 50 or 255 for bounded
            // strings. Booleans use 2 in the first half of the list and 0 from slot 33 onward.
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam01(), DbType.Guid, 0, StringTable.ItemColumn01());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam03(), DbType.Guid, 0, StringTable.ItemColumn03());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.ProcessingIdParam(), DbType.Int64, 0, StringTable.ProcessingIdColumn());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.TitleParam(), DbType.String, 255, StringTable.TitleColumn());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam06(), DbType.String, 50, StringTable.ItemColumn06());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam07(), DbType.Int32, 0, StringTable.ItemColumn07());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam08(), DbType.Double, 0, StringTable.ItemColumn08());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam09(), DbType.Double, 0, StringTable.ItemColumn09());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam10(), DbType.Double, 0, StringTable.ItemColumn10());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam11(), DbType.Double, 0, StringTable.ItemColumn11());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam12(), DbType.Double, 0, StringTable.ItemColumn12());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam13(), DbType.Boolean, 2, StringTable.ItemColumn13());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam14(), DbType.Boolean, 2, StringTable.ItemColumn14());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam15(), DbType.Boolean, 2, StringTable.ItemColumn15());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam16(), DbType.String, 0, StringTable.ItemColumn16());
            // Slot 17 pairs InsertParam17 with the LocalText696 column. The update list below
            // reuses that column name as its parameter name.
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam17(), DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam18(), DbType.Date, 0, StringTable.ItemColumn18());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam19(), DbType.Boolean, 2, StringTable.ItemColumn19());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam20(), DbType.String, 255, StringTable.ItemColumn20());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam21(), DbType.Double, 0, StringTable.ItemColumn21());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam22(), DbType.String, 255, StringTable.ItemColumn22());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam23(), DbType.Guid, 0, StringTable.ItemColumn23());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam24(), DbType.Int32, 0, StringTable.ItemColumn24());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam25(), DbType.Boolean, 2, StringTable.ItemColumn25());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam26(), DbType.String, 255, StringTable.ItemColumn26());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam27(), DbType.Date, 0, StringTable.ItemColumn27());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam28(), DbType.Boolean, 2, StringTable.ItemColumn28());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam29(), DbType.Boolean, 2, StringTable.ItemColumn29());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam30(), DbType.Guid, 0, StringTable.ItemColumn30());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam31(), DbType.Int64, 0, StringTable.ItemColumn31());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.LocalText652(), DbType.String, 0, StringTable.ItemColumn32());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam33(), DbType.Boolean, 0, StringTable.ItemColumn33());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam34(), DbType.Boolean, 0, StringTable.ItemColumn34());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.CachedString16579(), DbType.String, 0, StringTable.ItemColumn35());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam36(), DbType.String, 0, StringTable.ItemColumn36());
            // Slot 37 is the only insert parameter added with explicit precision 18 and scale 2.
            // The other doubles rely on the sized overload.
            DbAdapterHelper.AddFullParameterNoValue(insertCommand, StringTable.InsertParam37(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn37(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam38(), DbType.Int16, 0, StringTable.ItemColumn38());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam39(), DbType.Int16, 0, StringTable.ItemColumn39());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam40(), DbType.Int16, 0, StringTable.ItemColumn40());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam41(), DbType.Boolean, 0, StringTable.ItemColumn41());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam42(), DbType.Boolean, 0, StringTable.ItemColumn42());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam43(), DbType.String, 0, StringTable.ItemColumn43());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam44(), DbType.String, 0, StringTable.ItemColumn44());
            // Slot 45 uses the IsCompleted names. CreateInListCommand binds the same
            // IsCompletedParam name to a caller value.
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.IsCompletedParam(), DbType.Boolean, 0, StringTable.IsCompletedColumn());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam46(), DbType.Boolean, 0, StringTable.ItemColumn46());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam47(), DbType.String, 0, StringTable.ItemColumn47());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam48(), DbType.Double, 0, StringTable.ItemColumn48());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam49(), DbType.String, 0, StringTable.ItemColumn49());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam50(), DbType.String, 255, StringTable.ItemColumn50());
            DbAdapterHelper.AddSizedParameter(insertCommand, StringTable.InsertParam51(), DbType.Boolean, 0, StringTable.ItemColumn51());

            // The base adapter's update gets 50 parameters. They cover columns 03 through 51 in
            // order, then ItemColumn01 last. Column 02 has no update parameter. Every update
            // parameter is named after its source column, unlike the Insert*Param names used by
            // the insert.
            base.UpdateCommand = this.Connection.CreateCommand();
            base.UpdateCommand.CommandText = StringTable.UpdateCommandText();
            IDbCommand updateCommand = base.UpdateCommand;
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn03(), DbType.Guid, 0, StringTable.ItemColumn03());
            // The processing id keeps precision 10 and scale 0 as in the check-similar command, so
            // both send the same Int64 shape.
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ProcessingIdColumn(), DbType.Int64, 0, ParameterDirection.Input, false, 10, 0, StringTable.ProcessingIdColumn(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.TitleColumn(), DbType.String, 255, StringTable.TitleColumn());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn06(), DbType.String, 50, StringTable.ItemColumn06());
            // Columns 07 and 08 pass true for the boolean argument of the full overload; every
            // other full-overload update parameter passes false.
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn07(), DbType.Int32, 0, ParameterDirection.Input, true, 10, 0, StringTable.ItemColumn07(), DataRowVersion.Current);
            // Most double columns here get precision 18 and scale 2. The insert list gives that
            // only to column 37.
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn08(), DbType.Double, 0, ParameterDirection.Input, true, 18, 2, StringTable.ItemColumn08(), DataRowVersion.Current);
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn09(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn09(), DataRowVersion.Current);
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn10(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn10(), DataRowVersion.Current);
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn11(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn11(), DataRowVersion.Current);
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn12(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn12(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn13(), DbType.Boolean, 2, StringTable.ItemColumn13());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn14(), DbType.Boolean, 2, StringTable.ItemColumn14());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn15(), DbType.Boolean, 2, StringTable.ItemColumn15());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn16(), DbType.String, 0, StringTable.ItemColumn16());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.LocalText696(), DbType.Guid, 0, StringTable.LocalText696());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn18(), DbType.Date, 0, StringTable.ItemColumn18());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn19(), DbType.Boolean, 2, StringTable.ItemColumn19());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn20(), DbType.String, 255, StringTable.ItemColumn20());
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn21(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn21(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn22(), DbType.String, 255, StringTable.ItemColumn22());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn23(), DbType.Guid, 0, StringTable.ItemColumn23());
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn24(), DbType.Int32, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn24(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn25(), DbType.Boolean, 2, StringTable.ItemColumn25());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn26(), DbType.String, 255, StringTable.ItemColumn26());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn27(), DbType.Date, 0, StringTable.ItemColumn27());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn28(), DbType.Boolean, 2, StringTable.ItemColumn28());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn29(), DbType.Boolean, 2, StringTable.ItemColumn29());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn30(), DbType.Guid, 0, StringTable.ItemColumn30());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn31(), DbType.Int64, 0, StringTable.ItemColumn31());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn32(), DbType.String, 0, StringTable.ItemColumn32());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn33(), DbType.Boolean, 0, StringTable.ItemColumn33());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn34(), DbType.Boolean, 0, StringTable.ItemColumn34());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn35(), DbType.String, 0, StringTable.ItemColumn35());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn36(), DbType.String, 0, StringTable.ItemColumn36());
            DbAdapterHelper.AddFullParameterNoValue(updateCommand, StringTable.ItemColumn37(), DbType.Double, 0, ParameterDirection.Input, false, 18, 2, StringTable.ItemColumn37(), DataRowVersion.Current);
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn38(), DbType.Int16, 0, StringTable.ItemColumn38());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn39(), DbType.Int16, 0, StringTable.ItemColumn39());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn40(), DbType.Int16, 0, StringTable.ItemColumn40());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn41(), DbType.Boolean, 0, StringTable.ItemColumn41());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn42(), DbType.Boolean, 0, StringTable.ItemColumn42());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn43(), DbType.String, 0, StringTable.ItemColumn43());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn44(), DbType.String, 0, StringTable.ItemColumn44());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.IsCompletedColumn(), DbType.Boolean, 0, StringTable.IsCompletedColumn());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn46(), DbType.Boolean, 0, StringTable.ItemColumn46());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn47(), DbType.String, 0, StringTable.ItemColumn47());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn48(), DbType.Double, 0, StringTable.ItemColumn48());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn49(), DbType.String, 0, StringTable.ItemColumn49());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn50(), DbType.String, 255, StringTable.ItemColumn50());
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn51(), DbType.Boolean, 0, StringTable.ItemColumn51());
            // ItemColumn01 is added after all other columns, so its position differs from the
            // insert, where it is first. Any positional binding of the update text depends on this
            // order.
            DbAdapterHelper.AddSizedParameter(updateCommand, StringTable.ItemColumn01(), DbType.Guid, 0, StringTable.ItemColumn01());

            // These three commands get text only. Callers must add parameters before running them.
            this.SetUpdateCreditorClaimIdCommand(this.Connection.CreateCommand());
            this.GetUpdateCreditorClaimIdCommand().CommandText = StringTable.UpdateCreditorClaimIdCommandText();

            this.SetUpdateCreditorIdByManProcIdCommand(this.Connection.CreateCommand());
            this.GetUpdateCreditorIdByManProcIdCommand().CommandText = StringTable.UpdateCreditorIdByManProcIdCommandText();

            this.SetCleanClaimIdByClaimIdCommand(this.Connection.CreateCommand());
            this.GetCleanClaimIdByClaimIdCommand().CommandText = StringTable.CleanClaimIdByClaimIdCommandText();

            // The base adapter's delete is created with text and no parameters.
            base.DeleteCommand = this.Connection.CreateCommand();
            base.DeleteCommand.CommandText = StringTable.DeleteCommandText();

            this.SetDeleteGroupCommand(this.Connection.CreateCommand());
            this.GetDeleteGroupCommand().CommandText = StringTable.DeleteGroupCommandText();

            // WriteCommand is another base adapter slot, filled with WriteCommandText and no
            // parameters.
            base.WriteCommand = this.Connection.CreateCommand();
            base.WriteCommand.CommandText = StringTable.WriteCommandText();

            this.SetMergedCommand(this.Connection.CreateCommand());
            // GetConnectionKind is called again for the Npgsql branch when the first test fails.
            // Neither branch runs for other connection kinds.
            if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb)
            {
                this.GetMergedCommand().CommandText = StringTable.MergedOleDbCommandText();
            }
            else if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
            {
                this.GetMergedCommand().CommandText = StringTable.MergedNpgsqlCommandText();
            }

            // The remaining commands are created after the base commands. Their relative order has
            // no effect, since each has its own field.
            this.SetSelectCountByBankCommand(this.Connection.CreateCommand());
            this.GetSelectCountByBankCommand().CommandText = StringTable.SelectCountByBankCommandText();

            this.SetSelectCashAssetsByAccountId(this.Connection.CreateCommand());
            this.GetSelectCashAssetsByAccountId().CommandText = StringTable.SelectCashAssetsByAccountIdCommandText();

            // These list and valuta selects go through CreateCommand2 and get no parameters here.
            this.SetSelectAllItemList(this.CreateCommand2(StringTable.SelectAllItemListCommandText()));

            this.SetSelectAllForIGItemList(this.CreateCommand2(StringTable.SelectAllForIGItemListCommandText()));

            this.SetSelectValutaByManprocId(this.CreateCommand2(StringTable.SelectValutaByManprocIdCommandText()));

            this.SetUpdateHasPinnedFileCommand(this.CreateCommand2(StringTable.UpdateHasPinnedFileCommandText()));

            this.SetUpdateHasPinnedFileAllToFalseCommand(this.CreateCommand2(StringTable.UpdateHasPinnedFileAllToFalseCommandText()));
        }

        /// <summary>
        /// Builds a fresh search command whose text is the search prefix, followed by an IN list
        /// when groupsToShow is not empty. It binds the completed flag first and then one Guid per
        /// group, in enumeration order. A null groupsToShow makes Count() throw
        /// ArgumentNullException. The sequence is enumerated twice, once to count and once to bind,
        /// so it must give the same items both times.
        /// </summary>
        public IDbCommand CreateInListCommand(Boolean showCompleted, IEnumerable<Guid> groupsToShow)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(StringTable.SelectAllForSearchCommandBeginText());

            // With no groups, the IN clause and group parameters are skipped, so only the
            // IsCompleted parameter is bound.
            int groupsCount = groupsToShow.Count();

            if (groupsCount > 0)
            {
                commandText.Append(StringTable.GroupIdIn());
                // The placeholder index runs from 1 to groupsCount, and a comma goes between
                // entries but not after the last. For three groups the text appends GroupIdIn,
                // placeholder 1, comma, placeholder 2, comma, placeholder 3, then CloseParen.
                for (Int32 i = groupsCount, ctr = 1; ctr <= i; ctr++)
                {
                    commandText.AppendFormat(StringTable.GroupIdPlaceholder(), ctr);
                    if (ctr < groupsCount)
                        commandText.Append(StringTable.Comma());
                }
                commandText.Append(StringTable.CloseParen());
            }

            // The text is finished before the command is created, because the placeholder count is
            // only known after counting the groups.
            IDbCommand selectAllForSearchCommand = this.CreateCommand2(commandText.ToString());
            // The completed flag is added before the group ids. With a positional provider, the
            // order of these Add calls must match the order of markers in the text.
            DbAdapterHelper.AddParameter(selectAllForSearchCommand, StringTable.IsCompletedParam(), showCompleted, DbType.Boolean);

            if (groupsCount > 0)
            {
                // The counter restarts at 1 so parameter names line up with the placeholder
                // indexes written above. Both loops rely on the two format strings producing
                // matching marker and parameter names for the same index.
                Int32 ctr = 1;
                foreach (Guid groupId in groupsToShow)
                {
                    string paramName = string.Format(StringTable.ParamNameForEasyForm(), ctr);
                    DbAdapterHelper.AddParameter(selectAllForSearchCommand, paramName, groupId, DbType.Guid);
                    ctr++;
                }
            }
            // A new command is returned on each call and is not stored in
            // selectAllForSearchCommand, so the caller disposes it.
            return selectAllForSearchCommand;
        }

        /// <summary>
        /// Concatenates nine fixed fragments, with the shared filter in sixth place, and binds
        /// groupId under the LocalText649 name. Each call returns a new command, not the
        /// selectAllByGroupCommand field, despite the local variable's name.
        /// </summary>
        public IDbCommand CreateSelectByIdCommand(Guid groupId)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.SelectByIdText1());
            builder.Append(StringTable.SelectByIdText2());
            builder.Append(StringTable.SelectByIdText3());
            builder.Append(StringTable.SelectByIdText4());
            builder.Append(StringTable.SelectByIdText5());
            builder.Append(StringTable.SharedFilterText());
            builder.Append(StringTable.SelectByIdText6());
            builder.Append(StringTable.SelectByIdText7());
            builder.Append(StringTable.SelectByIdText8());
            IDbCommand selectAllByGroupCommand = this.CreateCommand2(builder.ToString());
            DbAdapterHelper.AddParameter(selectAllByGroupCommand, StringTable.LocalText649(), groupId, DbType.Guid);
            return selectAllByGroupCommand;
        }

        /// <summary>
        /// Joins three fixed fragments around the shared filter that CreateSelectByIdCommand also
        /// uses. No parameters are added, so the text is run as built.
        /// </summary>
        public IDbCommand CreateSelectAllCommand()
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.SelectAllText1());
            builder.Append(StringTable.SharedFilterText());
            builder.Append(StringTable.SelectAllText2());
            builder.Append(StringTable.SelectAllText3());
            return this.CreateCommand2(builder.ToString());
        }

        /// <summary>
        /// Builds a command whose four parameters reuse the insert slots 41, 42, 43 and 01, with
        /// their types and source columns. No values are set here, so the caller must fill each
        /// parameter before running it.
        /// </summary>
        public IDbCommand CreateSelectByFlagsCommand()
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(StringTable.SelectByFlagsText1());
            commandText.Append(StringTable.SelectByFlagsText2());
            commandText.Append(StringTable.SelectByFlagsText3());
            commandText.Append(StringTable.SelectByFlagsText4());
            commandText.Append(StringTable.SelectByFlagsText5());
            IDbCommand selectByFlagsCommand = this.CreateCommand2(commandText.ToString());
            DbAdapterHelper.AddSizedParameter(selectByFlagsCommand, StringTable.InsertParam41(), DbType.Boolean, 0, StringTable.ItemColumn41());
            DbAdapterHelper.AddSizedParameter(selectByFlagsCommand, StringTable.InsertParam42(), DbType.Boolean, 0, StringTable.ItemColumn42());
            DbAdapterHelper.AddSizedParameter(selectByFlagsCommand, StringTable.InsertParam43(), DbType.String, 0, StringTable.ItemColumn43());
            DbAdapterHelper.AddSizedParameter(selectByFlagsCommand, StringTable.InsertParam01(), DbType.Guid, 0, StringTable.ItemColumn01());
            return selectByFlagsCommand;
        }

        /// <summary>
        /// Two fragments and one Guid bound under LocalText649; the manprocId value goes into that
        /// single parameter.
        /// </summary>
        public IDbCommand CreateSelectRelatedCommand(Guid manprocId)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(StringTable.SelectRelatedText1());
            commandText.Append(StringTable.SelectRelatedText2());
            IDbCommand selectRelatedCommand = this.CreateCommand2(commandText.ToString());
            DbAdapterHelper.AddParameter(selectRelatedCommand, StringTable.LocalText649(), manprocId, DbType.Guid);
            return selectRelatedCommand;
        }

        /// <summary>
        /// Concatenates nine detail fragments in fixed order and binds the id under the same
        /// LocalText649 parameter name as the other single-Guid commands.
        /// </summary>
        public IDbCommand CreateSelectDetailCommand(Guid id)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.SelectDetailText1());
            builder.Append(StringTable.SelectDetailText2());
            builder.Append(StringTable.SelectDetailText3());
            builder.Append(StringTable.SelectDetailText4());
            builder.Append(StringTable.SelectDetailText5());
            builder.Append(StringTable.SelectDetailText6());
            builder.Append(StringTable.SelectDetailText7());
            builder.Append(StringTable.SelectDetailText8());
            builder.Append(StringTable.SelectDetailText9());
            IDbCommand selectDetailCommand = this.CreateCommand2(builder.ToString());
            DbAdapterHelper.AddParameter(selectDetailCommand, StringTable.LocalText649(), id, DbType.Guid);
            return selectDetailCommand;
        }

        /// <summary>
        /// Only the first fragment depends on the provider: Npgsql gets its own text and every
        /// other kind, OleDb included, gets the default. The two trailing fragments and the Guid
        /// parameter are the same for both.
        /// </summary>
        public IDbCommand CreateSelectByTypeCommand(Guid id)
        {
            StringBuilder builder = new StringBuilder();
            if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
            {
                builder.Append(StringTable.SelectByTypeNpgsqlText());
            }
            else
            {
                builder.Append(StringTable.SelectByTypeText());
            }
            builder.Append(StringTable.SelectByTypeText2());
            builder.Append(StringTable.SelectByTypeText3());
            IDbCommand selectByTypeCommand = this.CreateCommand2(builder.ToString());
            DbAdapterHelper.AddParameter(selectByTypeCommand, StringTable.LocalText649(), id, DbType.Guid);
            return selectByTypeCommand;
        }
    }
}
