/*
 * Builds the full set of database commands for a DataSync.AdapterBase subclass. The constructor
 * passes the connection to the base class, adds one table mapping, and then fills each command
 * slot from a StringTable entry through CreateCommand2. Commands sit in three kinds of slot:
 * public fields, properties whose setters take an instance lock, and members inherited from
 * AdapterBase that are reached through base. SelectCommand, InsertCommand, UpdateCommand and
 * DeleteCommand hide base members, so two separate commands exist under each of those names. Only
 * base.InsertCommand, base.UpdateCommand and Update396_3991Command receive parameters, all through
 * DbAdapterHelper.AddSizedParameter.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using DataSync;
using App.Data4;
using App.Resources;

namespace App.Data2 {
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class MailRegistryAdapter : global::DataSync.AdapterBase {
        
        /// <summary>
        /// Public command fields such as this one have no property or setter lock around them. The
        /// constructor assigns every one of them through a matching Init method, and any caller may
        /// overwrite them afterwards without going through the instance lock the properties below
        /// use.
        /// </summary>
        public global::System.Data.IDbCommand SelectMailRecordCommand;
        
        public global::System.Data.IDbCommand SelectMailByIdCommand;
        
        public global::System.Data.IDbCommand SelectMailInfoCommand;
        
        public global::System.Data.IDbCommand SelectAttachmentCommand;
        
        public global::System.Data.IDbCommand SelectDocumentCommand;
        
        public global::System.Data.IDbCommand SelectPinnedFileCommand;
        
        public global::System.Data.IDbCommand SelectRegistryCommand;
        
        /// <summary>
        /// Filled from StringTable.DEu, the same entry InitSelectCommand passes for the
        /// SelectCommand property; each of the two methods makes its own CreateCommand2 call with
        /// it.
        /// </summary>
        public global::System.Data.IDbCommand SelectOutgoingCommand;
        
        public global::System.Data.IDbCommand SelectRussianPostCommand;
        
        public global::System.Data.IDbCommand SelectMailInRegistryCommand;
        
        public global::System.Data.IDbCommand SelectRecipientCommand;
        
        public global::System.Data.IDbCommand SelectSenderCommand;
        
        public global::System.Data.IDbCommand SelectStatusCommand;
        
        public global::System.Data.IDbCommand SelectTrackingCommand;
        
        public global::System.Data.IDbCommand SelectArchiveCommand;
        
        public global::System.Data.IDbCommand SelectDeliveryCommand;
        
        public global::System.Data.IDbCommand SelectReplyCountCommand;
        
        public global::System.Data.IDbCommand SelectAttachmentListCommand;
        
        public global::System.Data.IDbCommand SelectMailTypeCommand;
        
        public global::System.Data.IDbCommand SelectMailStatusCommand;

        /// <summary>
        /// Backs the SelectCommand property declared below, not base.SelectCommand. The
        /// AccessedThroughProperty attribute names SelectFilteredCommand, but within this class
        /// only SelectCommand reads or writes this field.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectFilteredCommand")]
        private global::System.Data.IDbCommand _selectCommand;
        
        /// <summary>
        /// Backs the InsertCommand property below, which InitInsertCommand stores into. The name in
        /// the attribute, SelectWithoutReplyCommand, is not the property that wraps this field
        /// here.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectWithoutReplyCommand")]
        private global::System.Data.IDbCommand _insertCommand;
        
        /// <summary>
        /// Backs the UpdateCommand property below and is filled by InitUpdateCommand. The
        /// attribute's GetMailNumberCommand name is not that wrapping property.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("GetMailNumberCommand")]
        private global::System.Data.IDbCommand _updateCommand;
        
        /// <summary>
        /// Backs the DeleteCommand property below and is filled by InitDeleteCommand. The attribute
        /// names SelectReplyCommand, which is not that property.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectReplyCommand")]
        private global::System.Data.IDbCommand _deleteCommand;
        
        /// <summary>
        /// From this field on, each attribute names the property that actually wraps its field, and
        /// each such property is set once by its own Init method in the constructor.
        /// </summary>
        [System.Runtime.CompilerServices.AccessedThroughProperty("SelectWithReplyCommand")]
        private global::System.Data.IDbCommand _selectWithReplyCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("Update396_3991Command")]
        private global::System.Data.IDbCommand _update396_3991Command;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("AddMailToMailRegistryCommand")]
        private global::System.Data.IDbCommand _addMailToMailRegistryCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteFromMailRegistryCommand")]
        private global::System.Data.IDbCommand _deleteFromMailRegistryCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteMailOutFromMailRegistryCommand")]
        private global::System.Data.IDbCommand _deleteMailOutFromMailRegistryCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UnlinkOriginalDocumentCommand")]
        private global::System.Data.IDbCommand _unlinkOriginalDocumentCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("CleanReplyIdCommand")]
        private global::System.Data.IDbCommand _cleanReplyIdCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateRussianPostIdByMailId")]
        private global::System.Data.IDbCommand _updateRussianPostIdByMailId;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateRussianPostInfoByRussianPostId")]
        private global::System.Data.IDbCommand _updateRussianPostInfoByRussianPostId;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("UpdateHasPinnedFileCommand")]
        private global::System.Data.IDbCommand _updateHasPinnedFileCommand;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("DeleteByOriginalDocumentCommand")]
        private global::System.Data.IDbCommand _deleteByOriginalDocumentCommand;


        /// <summary>
        /// Hides AdapterBase's SelectCommand. Code that holds this adapter through a
        /// MailRegistryAdapter reference gets _selectCommand. Code typed as AdapterBase, and
        /// base.SelectCommand inside this class, reach the base member instead.
        /// InitBaseSelectCommand and InitSelectCommand therefore fill two different slots.
        /// </summary>
        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._selectCommand;
            }
            // MethodImplOptions.Synchronized makes this setter lock the adapter instance, so
            // concurrent assignments run one at a time. The getter takes no lock, so a read that
            // races a write sees either the old or the new reference.
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectCommand = value;
            }
        }

        /// <summary>
        /// Hides the base InsertCommand. This slot gets the DEV command with no parameters. The
        /// parameterized insert built in InitBaseInsertCommand lives only in base.InsertCommand.
        /// </summary>
        public new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this._insertCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._insertCommand = value;
            }
        }

        /// <summary>
        /// Hides the base UpdateCommand. The DEv command stored here has no parameters. The
        /// parameter list set up in InitBaseUpdateCommand belongs to base.UpdateCommand only.
        /// </summary>
        public new virtual global::System.Data.IDbCommand UpdateCommand {
            get {
                return this._updateCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._updateCommand = value;
            }
        }

        /// <summary>
        /// Hides the base DeleteCommand. InitDeleteCommand fills this slot from DEX, while
        /// InitBaseDeleteCommand fills base.DeleteCommand from Def.
        /// </summary>
        public new virtual global::System.Data.IDbCommand DeleteCommand {
            get {
                return this._deleteCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._deleteCommand = value;
            }
        }

        /// <summary>
        /// This command is reached only through the property, unlike the public
        /// SelectReplyCountCommand field, so every assignment goes through the instance lock.
        /// </summary>
        public virtual global::System.Data.IDbCommand SelectWithReplyCommand {
            get {
                return this._selectWithReplyCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._selectWithReplyCommand = value;
            }
        }

        /// <summary>
        /// Of the commands wrapped by non-hiding properties, this is the only one given parameters
        /// at construction. The others hold just the command created from their StringTable entry.
        /// </summary>
        public virtual global::System.Data.IDbCommand Update396_3991Command {
            get {
                return this._update396_3991Command;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._update396_3991Command = value;
            }
        }

        /// <summary>
        /// Created from StringTable.DeC. No parameters are added to it anywhere in this class.
        /// </summary>
        public virtual global::System.Data.IDbCommand AddMailToMailRegistryCommand {
            get {
                return this._addMailToMailRegistryCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._addMailToMailRegistryCommand = value;
            }
        }

        /// <summary>
        /// Filled from StringTable.Dec by InitDeleteFromMailRegistryCommand. Like the other
        /// non-hiding command properties, its getter is unlocked while its setter is locked.
        /// </summary>
        public virtual global::System.Data.IDbCommand DeleteFromMailRegistryCommand {
            get {
                return this._deleteFromMailRegistryCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._deleteFromMailRegistryCommand = value;
            }
        }

        public virtual global::System.Data.IDbCommand DeleteMailOutFromMailRegistryCommand {
            get {
                return this._deleteMailOutFromMailRegistryCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._deleteMailOutFromMailRegistryCommand = value;
            }
        }

        /// <summary>
        /// Filled from StringTable.Dee by InitUnlinkOriginalDocumentCommand. No parameters are
        /// added to it in this class.
        /// </summary>
        public virtual global::System.Data.IDbCommand UnlinkOriginalDocumentCommand {
            get {
                return this._unlinkOriginalDocumentCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._unlinkOriginalDocumentCommand = value;
            }
        }

        public virtual global::System.Data.IDbCommand CleanReplyIdCommand {
            get {
                return this._cleanReplyIdCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._cleanReplyIdCommand = value;
            }
        }

        /// <summary>
        /// Unlike its neighbours, the name lacks the Command suffix, but the property is built the
        /// same way and is filled from StringTable.Ded.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateRussianPostIdByMailId {
            get {
                return this._updateRussianPostIdByMailId;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._updateRussianPostIdByMailId = value;
            }
        }

        /// <summary>
        /// Filled from StringTable.DeE by InitUpdateRussianPostInfoByRussianPostId, which the
        /// constructor calls right after the by-mail-id variant.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateRussianPostInfoByRussianPostId {
            get {
                return this._updateRussianPostInfoByRussianPostId;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._updateRussianPostInfoByRussianPostId = value;
            }
        }

        /// <summary>
        /// Set by InitUpdateHasPinnedFileCommand. That method is declared last in the class but is
        /// called from the constructor before InitBaseDeleteCommand.
        /// </summary>
        public virtual global::System.Data.IDbCommand UpdateHasPinnedFileCommand {
            get {
                return this._updateHasPinnedFileCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._updateHasPinnedFileCommand = value;
            }
        }

        /// <summary>
        /// Set by the final Init call in the constructor, from StringTable.Deg.
        /// </summary>
        public virtual global::System.Data.IDbCommand DeleteByOriginalDocumentCommand {
            get {
                return this._deleteByOriginalDocumentCommand;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._deleteByOriginalDocumentCommand = value;
            }
        }

        /// <summary>
        /// The connection is passed by reference straight into AdapterBase, so if the base
        /// constructor assigns a new connection to it, the caller's variable sees that change. The
        /// Init calls then fill one slot each. None of them reads a command set by another, so
        /// their relative order only decides when each CreateCommand2 call is made. Every public
        /// command field and every command property is assigned before the constructor returns.
        /// </summary>
        public MailRegistryAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            // Runs before any command is created, so the table mapping on DataAdapter is already
            // in place once the commands exist.
            this.InitTableMappings();
            // Fills base.InsertCommand with its full parameter list. InitInsertCommand later
            // assigns the hiding InsertCommand property and leaves this base slot untouched.
            this.InitBaseInsertCommand();
            this.InitSecondaryCommand();
            // base.SelectCommand, filled here from DEn, is a different slot from the SelectCommand
            // property that InitSelectCommand fills four calls later from DEu.
            this.InitBaseSelectCommand();
            this.InitSelectMailRecordCommand();
            this.InitSelectMailByIdCommand();
            this.InitSelectMailInfoCommand();
            this.InitSelectCommand();
            this.InitInsertCommand();
            this.InitSelectDocumentCommand();
            this.InitSelectAttachmentCommand();
            this.InitUpdateCommand();
            this.InitDeleteCommand();
            this.InitSelectWithReplyCommand();
            this.InitSelectReplyCountCommand();
            this.InitSelectPinnedFileCommand();
            this.InitSelectRegistryCommand();
            this.InitSelectOutgoingCommand();
            this.InitSelectRussianPostCommand();
            this.InitSelectAttachmentListCommand();
            this.InitSelectMailTypeCommand();
            this.InitSelectMailInRegistryCommand();
            this.InitSelectRecipientCommand();
            this.InitSelectSenderCommand();
            this.InitSelectStatusCommand();
            this.InitSelectTrackingCommand();
            this.InitSelectArchiveCommand();
            this.InitSelectDeliveryCommand();
            this.InitSelectMailStatusCommand();
            // base.UpdateCommand gets its parameters here. Update396_3991Command, set up by the
            // next call, repeats most of them with the same types and sizes.
            this.InitBaseUpdateCommand();
            this.InitUpdate396_3991Command();
            this.InitAddMailToMailRegistryCommand();
            this.InitDeleteFromMailRegistryCommand();
            this.InitDeleteMailOutFromMailRegistryCommand();
            this.InitUnlinkOriginalDocumentCommand();
            this.InitCleanReplyIdCommand();
            this.InitUpdateRussianPostIdByMailId();
            this.InitUpdateRussianPostInfoByRussianPostId();
            this.InitUpdateHasPinnedFileCommand();
            // base.DeleteCommand is filled here from Def. It is separate from the DeleteCommand
            // property that InitDeleteCommand filled earlier from DEX.
            this.InitBaseDeleteCommand();
            // WriteCommand exists only on the base class, and this call is the one place this
            // class assigns it.
            this.InitWriteCommand();
            this.InitDeleteByOriginalDocumentCommand();
        }

        /// <summary>
        /// Creates base.InsertCommand from StringTable.DdY, then adds its parameters one by one
        /// through DbAdapterHelper.AddSizedParameter. Each call passes two StringTable entries, a
        /// DbType and a size. The size is 0 for every Guid, Int32 and Currency parameter here,
        /// while some strings get fixed lengths such as 50, 255, 5 or 11. The parameters are added
        /// to the command already stored in base.InsertCommand, so the assignment has to come
        /// first.
        /// </summary>
        private void InitBaseInsertCommand() {
            base.InsertCommand = this.CreateCommand2(StringTable.DdY());
            // aaP with alK is added first here, while InitBaseUpdateCommand adds the same pair
            // last.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aaP(), global::System.Data.DbType.Guid, 0, StringTable.alK());
            // LocalText649 with CachedString747 is the one insert parameter that neither update
            // command in this class carries.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), global::System.Data.DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aaq(), global::System.Data.DbType.Guid, 0, StringTable.cTx());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHg(), global::System.Data.DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.wK(), global::System.Data.DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16571(), global::System.Data.DbType.String, 0, StringTable.CachedString16572());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aJU(), global::System.Data.DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16573(), global::System.Data.DbType.String, 0, StringTable.CachedString16574());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ale(), global::System.Data.DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Ddy(), global::System.Data.DbType.DateTime, 0, StringTable.DdZ());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Ddz(), global::System.Data.DbType.DateTime, 0, StringTable.DEA());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEa(), global::System.Data.DbType.DateTime, 0, StringTable.DEB());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHN(), global::System.Data.DbType.DateTime, 0, StringTable.DEb());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aBo(), global::System.Data.DbType.Guid, 0, StringTable.bLj());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ali(), global::System.Data.DbType.String, 50, StringTable.bmf());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.apE(), global::System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHI(), global::System.Data.DbType.String, 0, StringTable.vY());
            // Boolean parameters here get size 1 or 0. InitBaseUpdateCommand passes the same size
            // for each matching Boolean entry.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHL(), global::System.Data.DbType.Boolean, 1, StringTable.DEC());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHh(), global::System.Data.DbType.Int32, 0, StringTable.DEc());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.uF(), global::System.Data.DbType.Guid, 0, StringTable.Vt());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aaQ(), global::System.Data.DbType.Boolean, 1, StringTable.CachedString16577());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16579(), global::System.Data.DbType.String, 0, StringTable.bHa());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aJr(), global::System.Data.DbType.Guid, 0, StringTable.Ddr());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DED(), global::System.Data.DbType.Guid, 0, StringTable.bvD());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHH(), global::System.Data.DbType.String, 255, StringTable.bLI());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEd(), global::System.Data.DbType.String, 255, StringTable.bmG());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aBE(), global::System.Data.DbType.DateTime, 255, StringTable.LocalText701());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEE(), global::System.Data.DbType.Int32, 0, StringTable.bmg());
            // This is the only Currency parameter. It appears in InitBaseUpdateCommand too, but
            // Update396_3991Command leaves it out.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEe(), global::System.Data.DbType.Currency, 0, StringTable.DEF());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16558(), global::System.Data.DbType.String, 5, StringTable.CachedString16559());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VH(), global::System.Data.DbType.Boolean, 0, StringTable.cqR());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEf(), global::System.Data.DbType.Int32, 0, StringTable.DEG());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aBc(), global::System.Data.DbType.Boolean, 0, StringTable.CachedString16581());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEg(), global::System.Data.DbType.String, 0, StringTable.bmH());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEH(), global::System.Data.DbType.String, 0, StringTable.DEh());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aBb(), global::System.Data.DbType.Boolean, 0, StringTable.CachedString16583());
            // A String parameter with size 11, the same size InitBaseUpdateCommand uses for DEI.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEI(), global::System.Data.DbType.String, 11, StringTable.DEi());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEJ(), global::System.Data.DbType.Int32, 0, StringTable.DEj());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEK(), global::System.Data.DbType.DateTime, 0, StringTable.DEk());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEL(), global::System.Data.DbType.DateTime, 0, StringTable.DEl());
            // The last insert parameter. DEK, DEL and DEM keep this order, DateTime type and size
            // 0 in InitBaseUpdateCommand, where only aaP follows them.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DEM(), global::System.Data.DbType.DateTime, 0, StringTable.DEm());
        }

        /// <summary>
        /// SecondaryCommand is not declared in this class, so this assigns an inherited member,
        /// from StringTable.DEN.
        /// </summary>
        private void InitSecondaryCommand() {
            this.SecondaryCommand = this.CreateCommand2(StringTable.DEN());
        }

        /// <summary>
        /// Assigns the inherited SelectCommand through base. Without base, the assignment would go
        /// to the SelectCommand property declared in this class.
        /// </summary>
        private void InitBaseSelectCommand() {
            base.SelectCommand = this.CreateCommand2(StringTable.DEn());
        }

        /// <summary>
        /// This single-line Init method, like the others of its kind, stores one CreateCommand2
        /// result in one slot and adds no parameters. The StringTable entry is therefore the
        /// command's whole setup.
        /// </summary>
        private void InitSelectMailRecordCommand() {
            this.SelectMailRecordCommand = this.CreateCommand2(StringTable.DEO());
        }

        private void InitSelectMailByIdCommand() {
            this.SelectMailByIdCommand = this.CreateCommand2(StringTable.DEo());
        }

        private void InitSelectPinnedFileCommand() {
            this.SelectPinnedFileCommand = this.CreateCommand2(StringTable.DEP());
        }

        private void InitSelectRegistryCommand() {
            this.SelectRegistryCommand = this.CreateCommand2(StringTable.DEp());
        }

        private void InitSelectRussianPostCommand() {
            this.SelectRussianPostCommand = this.CreateCommand2(StringTable.DEQ());
        }

        private void InitSelectMailInRegistryCommand() {
            this.SelectMailInRegistryCommand = this.CreateCommand2(StringTable.DEq());
        }

        private void InitSelectRecipientCommand() {
            this.SelectRecipientCommand = this.CreateCommand2(StringTable.DER());
        }

        private void InitSelectSenderCommand() {
            this.SelectSenderCommand = this.CreateCommand2(StringTable.DEr());
        }

        private void InitSelectStatusCommand() {
            this.SelectStatusCommand = this.CreateCommand2(StringTable.DES());
        }

        private void InitSelectTrackingCommand() {
            this.SelectTrackingCommand = this.CreateCommand2(StringTable.DEs());
        }

        private void InitSelectArchiveCommand() {
            this.SelectArchiveCommand = this.CreateCommand2(StringTable.DET());
        }

        private void InitSelectDeliveryCommand() {
            this.SelectDeliveryCommand = this.CreateCommand2(StringTable.DEt());
        }

        private void InitSelectMailInfoCommand() {
            this.SelectMailInfoCommand = this.CreateCommand2(StringTable.DEU());
        }

        /// <summary>
        /// Uses StringTable.DEu, the same entry InitSelectCommand passes. Each method makes its own
        /// CreateCommand2 call with it.
        /// </summary>
        private void InitSelectOutgoingCommand() {
            this.SelectOutgoingCommand = this.CreateCommand2(StringTable.DEu());
        }

        /// <summary>
        /// Writes the hiding SelectCommand property, whose setter locks the instance, so
        /// base.SelectCommand keeps the DEn command set by InitBaseSelectCommand.
        /// </summary>
        private void InitSelectCommand() {
            this.SelectCommand = this.CreateCommand2(StringTable.DEu());
        }

        /// <summary>
        /// Writes the InsertCommand property declared in this class, from DEV. base.InsertCommand
        /// and its parameter list are not touched here.
        /// </summary>
        private void InitInsertCommand() {
            this.InsertCommand = this.CreateCommand2(StringTable.DEV());
        }

        /// <summary>
        /// Targets the UpdateCommand property, not base.UpdateCommand. InitBaseUpdateCommand fills
        /// the base slot later in the constructor, with parameters.
        /// </summary>
        private void InitUpdateCommand() {
            this.UpdateCommand = this.CreateCommand2(StringTable.DEv());
        }

        private void InitSelectDocumentCommand() {
            this.SelectDocumentCommand = this.CreateCommand2(StringTable.DEW());
        }

        private void InitSelectAttachmentCommand() {
            this.SelectAttachmentCommand = this.CreateCommand2(StringTable.DEw());
        }

        /// <summary>
        /// Targets the DeleteCommand property backed by _deleteCommand. InitBaseDeleteCommand fills
        /// base.DeleteCommand separately.
        /// </summary>
        private void InitDeleteCommand() {
            this.DeleteCommand = this.CreateCommand2(StringTable.DEX());
        }

        /// <summary>
        /// Goes through the SelectWithReplyCommand property, so this assignment takes the instance
        /// lock, unlike the public-field Init methods around it.
        /// </summary>
        private void InitSelectWithReplyCommand() {
            this.SelectWithReplyCommand = this.CreateCommand2(StringTable.DEx());
        }

        private void InitSelectReplyCountCommand() {
            this.SelectReplyCountCommand = this.CreateCommand2(StringTable.DEY());
        }

        private void InitSelectAttachmentListCommand() {
            this.SelectAttachmentListCommand = this.CreateCommand2(StringTable.DEy());
        }

        private void InitSelectMailTypeCommand() {
            this.SelectMailTypeCommand = this.CreateCommand2(StringTable.DEZ());
        }

        /// <summary>
        /// Called last among the select Init methods in the constructor, just before
        /// InitBaseUpdateCommand.
        /// </summary>
        private void InitSelectMailStatusCommand() {
            this.SelectMailStatusCommand = this.CreateCommand2(StringTable.DEz());
        }

        /// <summary>
        /// Creates base.UpdateCommand from StringTable.DeA and adds its parameters in a different
        /// order from InitBaseInsertCommand. It carries every insert parameter except
        /// LocalText649/CachedString747, adds aaV/Dea and aBr/DeB, and moves aaP/alK from first
        /// place to last. Each shared entry keeps the DbType it has in the insert list.
        /// </summary>
        private void InitBaseUpdateCommand() {
            base.UpdateCommand = this.CreateCommand2(StringTable.DeA());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHg(), global::System.Data.DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHH(), global::System.Data.DbType.String, 255, StringTable.bLI());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aJU(), global::System.Data.DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ale(), global::System.Data.DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHN(), global::System.Data.DbType.DateTime, 0, StringTable.DEb());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aBE(), global::System.Data.DbType.DateTime, 0, StringTable.LocalText701());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEd(), global::System.Data.DbType.String, 255, StringTable.bmG());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aJr(), global::System.Data.DbType.Guid, 0, StringTable.Ddr());
            // aaV with Dea is not in the insert list. Update396_3991Command carries it as Dea,
            // Boolean with size 1.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aaV(), global::System.Data.DbType.Boolean, 1, StringTable.Dea());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DED(), global::System.Data.DbType.Guid, 0, StringTable.bvD());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.apE(), global::System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHL(), global::System.Data.DbType.Boolean, 1, StringTable.DEC());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHI(), global::System.Data.DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CHh(), global::System.Data.DbType.Int32, 0, StringTable.DEc());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aaq(), global::System.Data.DbType.Guid, 0, StringTable.cTx());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.wK(), global::System.Data.DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16571(), global::System.Data.DbType.String, 0, StringTable.CachedString16572());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16573(), global::System.Data.DbType.String, 0, StringTable.CachedString16574());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Ddy(), global::System.Data.DbType.DateTime, 0, StringTable.DdZ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Ddz(), global::System.Data.DbType.DateTime, 0, StringTable.DEA());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEa(), global::System.Data.DbType.DateTime, 0, StringTable.DEB());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aBo(), global::System.Data.DbType.Guid, 0, StringTable.bLj());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ali(), global::System.Data.DbType.String, 50, StringTable.bmf());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.uF(), global::System.Data.DbType.Guid, 0, StringTable.Vt());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aaQ(), global::System.Data.DbType.Boolean, 1, StringTable.CachedString16577());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16579(), global::System.Data.DbType.String, 0, StringTable.bHa());
            // None of the entries from this Currency parameter through DEM appear in
            // Update396_3991Command.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEe(), global::System.Data.DbType.Currency, 0, StringTable.DEF());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEE(), global::System.Data.DbType.Int32, 0, StringTable.bmg());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16558(), global::System.Data.DbType.String, 5, StringTable.CachedString16559());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.VH(), global::System.Data.DbType.Boolean, 0, StringTable.cqR());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEf(), global::System.Data.DbType.Int32, 0, StringTable.DEG());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aBc(), global::System.Data.DbType.Boolean, 0, StringTable.CachedString16581());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEg(), global::System.Data.DbType.String, 0, StringTable.bmH());
            // aBr with DeB is the other update-only parameter and is absent from
            // InitBaseInsertCommand.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aBr(), global::System.Data.DbType.String, 0, StringTable.DeB());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEH(), global::System.Data.DbType.String, 0, StringTable.DEh());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aBb(), global::System.Data.DbType.Boolean, 0, StringTable.CachedString16583());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEI(), global::System.Data.DbType.String, 11, StringTable.DEi());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEJ(), global::System.Data.DbType.Int32, 0, StringTable.DEj());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEK(), global::System.Data.DbType.DateTime, 0, StringTable.DEk());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEL(), global::System.Data.DbType.DateTime, 0, StringTable.DEl());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DEM(), global::System.Data.DbType.DateTime, 0, StringTable.DEm());
            // aaP with alK closes the list here but opens it in InitBaseInsertCommand.
            // Update396_3991Command also ends with alK.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aaP(), global::System.Data.DbType.Guid, 0, StringTable.alK());
        }

        /// <summary>
        /// Stores a command from StringTable.Deb through the locked property setter, then adds
        /// parameters to it through the getter. Each call passes the same StringTable entry in both
        /// name positions. Each entry is the last argument of a call in InitBaseUpdateCommand, with
        /// the same DbType and size and in the same order. It leaves out DEb and every entry from
        /// the Currency parameter's DEF to DEm, and it ends with alK, just as the base update list
        /// ends with aaP/alK.
        /// </summary>
        private void InitUpdate396_3991Command() {
            this.Update396_3991Command = this.CreateCommand2(StringTable.Deb());
            // For example, InitBaseUpdateCommand passes CHg with abA as String, size 50. Here abA
            // fills both positions, with the same String type and size 50.
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.abA(), global::System.Data.DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bLI(), global::System.Data.DbType.String, 255, StringTable.bLI());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bLc(), global::System.Data.DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.abB(), global::System.Data.DbType.DateTime, 0, StringTable.abB());
            // DEb sits between abB and LocalText701 in InitBaseUpdateCommand but gets no parameter
            // here.
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.LocalText701(), global::System.Data.DbType.DateTime, 0, StringTable.LocalText701());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bmG(), global::System.Data.DbType.String, 255, StringTable.bmG());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.Ddr(), global::System.Data.DbType.Guid, 0, StringTable.Ddr());
            // Dea is the update-only Boolean from InitBaseUpdateCommand, so this command, like
            // base.UpdateCommand, has a parameter the insert command lacks.
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.Dea(), global::System.Data.DbType.Boolean, 1, StringTable.Dea());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bvD(), global::System.Data.DbType.Guid, 0, StringTable.bvD());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.tP(), global::System.Data.DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.DEC(), global::System.Data.DbType.Boolean, 1, StringTable.DEC());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.vY(), global::System.Data.DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.DEc(), global::System.Data.DbType.Int32, 0, StringTable.DEc());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.cTx(), global::System.Data.DbType.Guid, 0, StringTable.cTx());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.LocalText698(), global::System.Data.DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.CachedString16572(), global::System.Data.DbType.String, 0, StringTable.CachedString16572());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.CachedString16574(), global::System.Data.DbType.String, 0, StringTable.CachedString16574());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.DdZ(), global::System.Data.DbType.DateTime, 0, StringTable.DdZ());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.DEA(), global::System.Data.DbType.DateTime, 0, StringTable.DEA());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.DEB(), global::System.Data.DbType.DateTime, 0, StringTable.DEB());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bLj(), global::System.Data.DbType.Guid, 0, StringTable.bLj());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bmf(), global::System.Data.DbType.String, 50, StringTable.bmf());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.Vt(), global::System.Data.DbType.Guid, 0, StringTable.Vt());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.CachedString16577(), global::System.Data.DbType.Boolean, 1, StringTable.CachedString16577());
            // bHa is the last entry shared in order with InitBaseUpdateCommand. That list then
            // moves on to the Currency parameter, which is not repeated here.
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.bHa(), global::System.Data.DbType.String, 0, StringTable.bHa());
            DbAdapterHelper.AddSizedParameter(this.Update396_3991Command, StringTable.alK(), global::System.Data.DbType.Guid, 0, StringTable.alK());
        }

        /// <summary>
        /// Stores into the AddMailToMailRegistryCommand property, so the assignment takes the
        /// instance lock. No parameters are added.
        /// </summary>
        private void InitAddMailToMailRegistryCommand() {
            this.AddMailToMailRegistryCommand = this.CreateCommand2(StringTable.DeC());
        }

        /// <summary>
        /// This command and the one from InitDeleteMailOutFromMailRegistryCommand come from their
        /// own entries, Dec and DeD, and neither gets parameters here.
        /// </summary>
        private void InitDeleteFromMailRegistryCommand() {
            this.DeleteFromMailRegistryCommand = this.CreateCommand2(StringTable.Dec());
        }

        private void InitDeleteMailOutFromMailRegistryCommand() {
            this.DeleteMailOutFromMailRegistryCommand = this.CreateCommand2(StringTable.DeD());
        }

        /// <summary>
        /// The constructor calls this after InitCleanReplyIdCommand, although it is declared before
        /// it. Neither method reads the other's slot, so the order between them has no effect on
        /// the stored commands.
        /// </summary>
        private void InitUpdateRussianPostIdByMailId() {
            this.UpdateRussianPostIdByMailId = this.CreateCommand2(StringTable.Ded());
        }

        private void InitUpdateRussianPostInfoByRussianPostId() {
            this.UpdateRussianPostInfoByRussianPostId = this.CreateCommand2(StringTable.DeE());
        }

        private void InitUnlinkOriginalDocumentCommand() {
            this.UnlinkOriginalDocumentCommand = this.CreateCommand2(StringTable.Dee());
        }

        private void InitCleanReplyIdCommand() {
            this.CleanReplyIdCommand = this.CreateCommand2(StringTable.DeF());
        }

        /// <summary>
        /// Assigns through base, so the DeleteCommand property declared here keeps the DEX command
        /// from InitDeleteCommand.
        /// </summary>
        private void InitBaseDeleteCommand() {
            base.DeleteCommand = this.CreateCommand2(StringTable.Def());
        }

        /// <summary>
        /// WriteCommand is assigned only through base in this class, from StringTable.DeG.
        /// </summary>
        private void InitWriteCommand() {
            base.WriteCommand = this.CreateCommand2(StringTable.DeG());
        }

        /// <summary>
        /// The last Init call in the constructor. It goes through the
        /// DeleteByOriginalDocumentCommand property and its lock.
        /// </summary>
        private void InitDeleteByOriginalDocumentCommand() {
            this.DeleteByOriginalDocumentCommand = this.CreateCommand2(StringTable.Deg());
        }

        /// <summary>
        /// Adds one mapping to DataAdapter.TableMappings, pairing the ui entry with the tk entry.
        /// It is the only Init method that touches DataAdapter rather than a command slot, and the
        /// constructor runs it first.
        /// </summary>
        private void InitTableMappings() {
            this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tk());
        }

        /// <summary>
        /// Declared after InitTableMappings but called from the constructor before
        /// InitBaseDeleteCommand. It adds no parameters to the command.
        /// </summary>
        private void InitUpdateHasPinnedFileCommand() {
            this.UpdateHasPinnedFileCommand = this.CreateCommand2(StringTable.DeH());
        }
    }
}
