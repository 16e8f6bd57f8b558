/*
 * Builds and holds the parameterised database commands for registry rows. The constructor first
 * composes a shared column list and a select prefix from StringTable fragments. InitAdapter then
 * creates each command through the base class's CreateCommand2 and attaches typed parameters to
 * the insert and update variants. Commands sit either in the base adapter's own slots, written
 * with base., or in the fields here, which are exposed as settable properties for callers to fetch
 * and execute. Some SQL splices in table names that depend on whether the connection is OleDb, and
 * four public builders return a fresh command on each call without executing it.
 */
using System;
using System.Data;
using System.Text;
using Microsoft.VisualBasic;
using AmaCore;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.Data
{

	/// <summary>
	/// ComVisibleAttribute(true) exposes the type to COM clients. The adapter's state is its
	/// command objects and three SQL strings built in the constructor. The commands InitAdapter
	/// creates are made once per instance against the connection handed to the base constructor.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public class RegistryAdapter : AdapterBase
	{

		/// <summary>
		/// Backs the SelectCommand property declared here, not the base adapter's select.
		/// InitAdapter fills it with the DpA query plus the Dpa suffix.
		/// </summary>
		private IDbCommand _SelectAllWithFilterClosedFilterCommand;

		/// <summary>
		/// Backs this class's InsertCommand property. InitAdapter fills it with the select built
		/// from DpB; the parameterised insert is a separate command kept in base.InsertCommand.
		/// </summary>
		private IDbCommand _selectByManagerCommand;

		/// <summary>
		/// Backs this class's UpdateCommand property. It holds the DpB query plus the same Dpa
		/// suffix that turns the DpA query into SelectCommand.
		/// </summary>
		private IDbCommand _selectByManagerWithOpenOnlyCommand;

		/// <summary>
		/// Backs this class's DeleteCommand property. It holds the claim select prefix plus the DPw
		/// fragment and gets no parameters here.
		/// </summary>
		private IDbCommand _selectByDeptorCommand;

		/// <summary>
		/// Holds the claim select prefix plus the DPX fragment; like most commands here it is
		/// created without parameters.
		/// </summary>
		private IDbCommand _selectByDeptorProcCommand;

		private IDbCommand _selectByContactCommand;

		private IDbCommand _selectByManagerDeptorCommand;

		private IDbCommand _selectCountByRegistryOwnerCommand;

		private IDbCommand _updateCloseProcedureCommand;

		private IDbCommand _updateLastRegistryDatesCommand;

		private IDbCommand _movePropertyCommand;

		private IDbCommand _moveDebtsCommand;

		private IDbCommand _moveCustomGroupCommand;

		private IDbCommand _moveItemsCommand;

		private IDbCommand _moveIGItemsCommand;

		private IDbCommand _moveCustomItemsCommand;

		private IDbCommand _moveTeamCommand;

		private IDbCommand _moveRepresentativeCommand;

		private IDbCommand _moveAssemblyRepresentativeCommand;

		private IDbCommand _moveBuildingCommand;

		private IDbCommand _moveMailInCommand;

		private IDbCommand _moveMailOutCommand;

		private IDbCommand _moveMailRegistryCommand;

		private IDbCommand _movePersonalItemCommand;

		private IDbCommand _moveAccountTransactionforSaleDebtorDebtCommand;

		private IDbCommand _moveAccountTransactionforSaleitemListCommand;

		private IDbCommand _moveAccountTransactionForClaimIdCommand;

		private IDbCommand _moveAccountTransactionCommand;

		private IDbCommand _setNewMailParentId;

		private IDbCommand _setNewMailRegistryId;

		private IDbCommand _moveMailOtherCommand;

		private IDbCommand _moveAssemblyCommand;

		private IDbCommand _deleteCustomItemGroupsCommand;

		private IDbCommand _setCurrentAssemblyDateCommand;

		private IDbCommand _setCurrentAssemblyBuilderDateCommand;

		private IDbCommand _setDeclarationDateCommand;

		private IDbCommand _selectByManProcCommand;

		private IDbCommand _selectManProcIDCommand;

		private IDbCommand _selectByContactJudgeCommand;

		private IDbCommand _selectByProcedureCommand;

		private IDbCommand _selectManagerDeptorCountCommand;

		/// <summary>
		/// Created with the same update prefix, column list and parameter set as
		/// base.UpdateCommand. Only its SQL tail differs: DQD instead of DQc.
		/// </summary>
		private IDbCommand _updateCommandEnterprise;

		private IDbCommand _updateMassMediaCommand;

		private IDbCommand _updateCommandByManProcId;

		private IDbCommand _updateSubsidiaryByManProcId;

		/// <summary>
		/// Uses the same update prefix and column list as base.UpdateCommand but ends its parameter
		/// list with a different pair of Guids; see InitAdapter.
		/// </summary>
		private IDbCommand _updateWithProcedureByManprocId;

		private IDbCommand _selectByContactDeclarantCommand;

		private IDbCommand _selectByDepProcParID;

		private IDbCommand _selectCountClosed;

		private IDbCommand _selectOpenedCommand;

		private IDbCommand _setCurrentAssemblyIdCommand;

		private IDbCommand _setCurrentCommAssemblyIdCommand;

		private IDbCommand _setCurrentWorkerAssemblyIdCommand;

		private IDbCommand _setCurrentBuilderAssemblyIdCommand;

		private IDbCommand _setOpenProcCourtDocIdCommand;

		private IDbCommand _InsertManProcTempRecord;

		/// <summary>
		/// Column list taken from DPU. It is assigned first in the constructor because
		/// claimSelectTable is built around it.
		/// </summary>
		private System.String fieldList;

		/// <summary>
		/// The acP prefix, the column list and the DPu fragment, concatenated. Several selects in
		/// InitAdapter start with this text and append their own filter fragment, for example DPv
		/// for the base select and DPw for the hidden DeleteCommand.
		/// </summary>
		private System.String claimSelectTable;

		/// <summary>
		/// Column list from DPV. It is placed between the aMs prefix and a per-command tail in
		/// base.UpdateCommand, UpdateCommandEnterprise and UpdateWithProcedureByManprocId.
		/// </summary>
		private System.String updateFieldList;


		/// <summary>
		/// Hides the base adapter's SelectCommand with new. this.SelectCommand, or a call on a
		/// RegistryAdapter-typed reference, reaches the field here. Code holding an AdapterBase
		/// reference, or writing base.SelectCommand as InitAdapter does, gets the base's separate
		/// command. The two hold different SQL, so choose the receiver deliberately when changing
		/// either.
		/// </summary>
		public new virtual IDbCommand SelectCommand
		{
			get
			{
				return this._SelectAllWithFilterClosedFilterCommand;
			}
			set
			{
				this._SelectAllWithFilterClosedFilterCommand = value;
			}
		}

		/// <summary>
		/// Also hides the base member. This slot holds a select built from DpB, while
		/// base.InsertCommand holds the parameterised insert. Which one a caller gets depends on
		/// the static type of the reference it uses.
		/// </summary>
		public new virtual IDbCommand InsertCommand
		{
			get
			{
				return this._selectByManagerCommand;
			}
			set
			{
				this._selectByManagerCommand = value;
			}
		}

		/// <summary>
		/// Hidden counterpart of the base UpdateCommand. It holds the DpB select with the Dpa
		/// suffix, not the parameterised update kept in base.UpdateCommand.
		/// </summary>
		public new virtual IDbCommand UpdateCommand
		{
			get
			{
				return this._selectByManagerWithOpenOnlyCommand;
			}
			set
			{
				this._selectByManagerWithOpenOnlyCommand = value;
			}
		}

		/// <summary>
		/// Hidden counterpart of the base DeleteCommand. It holds the claim select with the DPw
		/// filter, while base.DeleteCommand holds the DQG command.
		/// </summary>
		public new virtual IDbCommand DeleteCommand
		{
			get
			{
				return this._selectByDeptorCommand;
			}
			set
			{
				this._selectByDeptorCommand = value;
			}
		}

		/// <summary>
		/// This and the remaining properties are plain get/set wrappers over their fields.
		/// Assigning one replaces the command InitAdapter built for every later reader of this
		/// instance.
		/// </summary>
		public virtual IDbCommand SelectByDeptorProcCommand
		{
			get
			{
				return this._selectByDeptorProcCommand;
			}
			set
			{
				this._selectByDeptorProcCommand = value;
			}
		}

		public virtual IDbCommand SelectByContactCommand
		{
			get
			{
				return this._selectByContactCommand;
			}
			set
			{
				this._selectByContactCommand = value;
			}
		}

		public virtual IDbCommand SelectByManagerDeptorCommand
		{
			get
			{
				return this._selectByManagerDeptorCommand;
			}
			set
			{
				this._selectByManagerDeptorCommand = value;
			}
		}

		public virtual IDbCommand SelectCountByRegistryOwnerCommand
		{
			get
			{
				return this._selectCountByRegistryOwnerCommand;
			}
			set
			{
				this._selectCountByRegistryOwnerCommand = value;
			}
		}

		public virtual IDbCommand UpdateCloseProcedureCommand
		{
			get
			{
				return this._updateCloseProcedureCommand;
			}
			set
			{
				this._updateCloseProcedureCommand = value;
			}
		}

		public virtual IDbCommand UpdateLastRegistryDatesCommand
		{
			get
			{
				return this._updateLastRegistryDatesCommand;
			}
			set
			{
				this._updateLastRegistryDatesCommand = value;
			}
		}

		public virtual IDbCommand MovePropertyCommand
		{
			get
			{
				return this._movePropertyCommand;
			}
			set
			{
				this._movePropertyCommand = value;
			}
		}

		public virtual IDbCommand MoveDebtsCommand
		{
			get
			{
				return this._moveDebtsCommand;
			}
			set
			{
				this._moveDebtsCommand = value;
			}
		}

		public virtual IDbCommand MoveCustomGroupCommand
		{
			get
			{
				return this._moveCustomGroupCommand;
			}
			set
			{
				this._moveCustomGroupCommand = value;
			}
		}

		public virtual IDbCommand MoveItemsCommand
		{
			get
			{
				return this._moveItemsCommand;
			}
			set
			{
				this._moveItemsCommand = value;
			}
		}

		public virtual IDbCommand MoveIGItemsCommand
		{
			get
			{
				return this._moveIGItemsCommand;
			}
			set
			{
				this._moveIGItemsCommand = value;
			}
		}

		public virtual IDbCommand MoveCustomItemsCommand
		{
			get
			{
				return this._moveCustomItemsCommand;
			}
			set
			{
				this._moveCustomItemsCommand = value;
			}
		}

		public virtual IDbCommand MoveTeamCommand
		{
			get
			{
				return this._moveTeamCommand;
			}
			set
			{
				this._moveTeamCommand = value;
			}
		}

		/// <summary>
		/// Its SQL embeds the claim table name chosen for the connection kind at the time
		/// InitAdapter ran.
		/// </summary>
		public virtual IDbCommand MoveRepresentativeCommand
		{
			get
			{
				return this._moveRepresentativeCommand;
			}
			set
			{
				this._moveRepresentativeCommand = value;
			}
		}

		public virtual IDbCommand MoveAssemblyRepresentativeCommand
		{
			get
			{
				return this._moveAssemblyRepresentativeCommand;
			}
			set
			{
				this._moveAssemblyRepresentativeCommand = value;
			}
		}

		/// <summary>
		/// Its SQL names the document table and the claim table twice each, both chosen by
		/// connection kind when InitAdapter built it.
		/// </summary>
		public virtual IDbCommand MoveBuildingCommand
		{
			get
			{
				return this._moveBuildingCommand;
			}
			set
			{
				this._moveBuildingCommand = value;
			}
		}

		public virtual IDbCommand MoveMailInCommand
		{
			get
			{
				return this._moveMailInCommand;
			}
			set
			{
				this._moveMailInCommand = value;
			}
		}

		public virtual IDbCommand MoveMailOutCommand
		{
			get
			{
				return this._moveMailOutCommand;
			}
			set
			{
				this._moveMailOutCommand = value;
			}
		}

		public virtual IDbCommand MoveMailRegistryCommand
		{
			get
			{
				return this._moveMailRegistryCommand;
			}
			set
			{
				this._moveMailRegistryCommand = value;
			}
		}

		public virtual IDbCommand MovePersonalItemCommand
		{
			get
			{
				return this._movePersonalItemCommand;
			}
			set
			{
				this._movePersonalItemCommand = value;
			}
		}

		public virtual IDbCommand MoveAccountTransactionforSaleDebtorDebtCommand
		{
			get
			{
				return this._moveAccountTransactionforSaleDebtorDebtCommand;
			}
			set
			{
				this._moveAccountTransactionforSaleDebtorDebtCommand = value;
			}
		}

		public virtual IDbCommand MoveAccountTransactionforSaleitemListCommand
		{
			get
			{
				return this._moveAccountTransactionforSaleitemListCommand;
			}
			set
			{
				this._moveAccountTransactionforSaleitemListCommand = value;
			}
		}

		public virtual IDbCommand MoveAccountTransactionForClaimIdCommand
		{
			get
			{
				return this._moveAccountTransactionForClaimIdCommand;
			}
			set
			{
				this._moveAccountTransactionForClaimIdCommand = value;
			}
		}

		public virtual IDbCommand MoveAccountTransactionCommand
		{
			get
			{
				return this._moveAccountTransactionCommand;
			}
			set
			{
				this._moveAccountTransactionCommand = value;
			}
		}

		public virtual IDbCommand SetNewMailParentId
		{
			get
			{
				return this._setNewMailParentId;
			}
			set
			{
				this._setNewMailParentId = value;
			}
		}

		public virtual IDbCommand SetNewMailRegistryId
		{
			get
			{
				return this._setNewMailRegistryId;
			}
			set
			{
				this._setNewMailRegistryId = value;
			}
		}

		public virtual IDbCommand MoveMailOtherCommand
		{
			get
			{
				return this._moveMailOtherCommand;
			}
			set
			{
				this._moveMailOtherCommand = value;
			}
		}

		/// <summary>
		/// Set only for OleDb and Npgsql connections. For any other connection kind it keeps the
		/// field's null default unless a caller assigns it.
		/// </summary>
		public virtual IDbCommand MoveAssemblyCommand
		{
			get
			{
				return this._moveAssemblyCommand;
			}
			set
			{
				this._moveAssemblyCommand = value;
			}
		}

		public virtual IDbCommand DeleteCustomItemGroupsCommand
		{
			get
			{
				return this._deleteCustomItemGroupsCommand;
			}
			set
			{
				this._deleteCustomItemGroupsCommand = value;
			}
		}

		public virtual IDbCommand SetCurrentAssemblyDateCommand
		{
			get
			{
				return this._setCurrentAssemblyDateCommand;
			}
			set
			{
				this._setCurrentAssemblyDateCommand = value;
			}
		}

		public virtual IDbCommand SetCurrentAssemblyBuilderDateCommand
		{
			get
			{
				return this._setCurrentAssemblyBuilderDateCommand;
			}
			set
			{
				this._setCurrentAssemblyBuilderDateCommand = value;
			}
		}

		public virtual IDbCommand SetDeclarationDateCommand
		{
			get
			{
				return this._setDeclarationDateCommand;
			}
			set
			{
				this._setDeclarationDateCommand = value;
			}
		}

		public virtual IDbCommand SelectByManProcCommand
		{
			get
			{
				return this._selectByManProcCommand;
			}
			set
			{
				this._selectByManProcCommand = value;
			}
		}

		public virtual IDbCommand SelectManProcIDCommand
		{
			get
			{
				return this._selectManProcIDCommand;
			}
			set
			{
				this._selectManProcIDCommand = value;
			}
		}

		public virtual IDbCommand SelectByContactJudgeCommand
		{
			get
			{
				return this._selectByContactJudgeCommand;
			}
			set
			{
				this._selectByContactJudgeCommand = value;
			}
		}

		public virtual IDbCommand SelectByProcedureCommand
		{
			get
			{
				return this._selectByProcedureCommand;
			}
			set
			{
				this._selectByProcedureCommand = value;
			}
		}

		public virtual IDbCommand SelectManagerDeptorCountCommand
		{
			get
			{
				return this._selectManagerDeptorCountCommand;
			}
			set
			{
				this._selectManagerDeptorCountCommand = value;
			}
		}

		public virtual IDbCommand UpdateCommandEnterprise
		{
			get
			{
				return this._updateCommandEnterprise;
			}
			set
			{
				this._updateCommandEnterprise = value;
			}
		}

		public virtual IDbCommand UpdateMassMediaCommand
		{
			get
			{
				return this._updateMassMediaCommand;
			}
			set
			{
				this._updateMassMediaCommand = value;
			}
		}

		public virtual IDbCommand UpdateCommandByManProcId
		{
			get
			{
				return this._updateCommandByManProcId;
			}
			set
			{
				this._updateCommandByManProcId = value;
			}
		}

		public virtual IDbCommand UpdateSubsidiaryByManProcId
		{
			get
			{
				return this._updateSubsidiaryByManProcId;
			}
			set
			{
				this._updateSubsidiaryByManProcId = value;
			}
		}

		public virtual IDbCommand UpdateWithProcedureByManprocId
		{
			get
			{
				return this._updateWithProcedureByManprocId;
			}
			set
			{
				this._updateWithProcedureByManprocId = value;
			}
		}

		public virtual IDbCommand SelectByContactDeclarantCommand
		{
			get
			{
				return this._selectByContactDeclarantCommand;
			}
			set
			{
				this._selectByContactDeclarantCommand = value;
			}
		}

		public virtual IDbCommand SelectByDepProcParID
		{
			get
			{
				return this._selectByDepProcParID;
			}
			set
			{
				this._selectByDepProcParID = value;
			}
		}

		public virtual IDbCommand SelectCountClosed
		{
			get
			{
				return this._selectCountClosed;
			}
			set
			{
				this._selectCountClosed = value;
			}
		}

		public virtual IDbCommand SelectOpenedCommand
		{
			get
			{
				return this._selectOpenedCommand;
			}
			set
			{
				this._selectOpenedCommand = value;
			}
		}

		public virtual IDbCommand SetCurrentAssemblyIdCommand
		{
			get
			{
				return this._setCurrentAssemblyIdCommand;
			}
			set
			{
				this._setCurrentAssemblyIdCommand = value;
			}
		}

		public virtual IDbCommand SetCurrentCommAssemblyIdCommand
		{
			get
			{
				return this._setCurrentCommAssemblyIdCommand;
			}
			set
			{
				this._setCurrentCommAssemblyIdCommand = value;
			}
		}

		public virtual IDbCommand SetCurrentWorkerAssemblyIdCommand
		{
			get
			{
				return this._setCurrentWorkerAssemblyIdCommand;
			}
			set
			{
				this._setCurrentWorkerAssemblyIdCommand = value;
			}
		}

		public virtual IDbCommand SetCurrentBuilderAssemblyIdCommand
		{
			get
			{
				return this._setCurrentBuilderAssemblyIdCommand;
			}
			set
			{
				this._setCurrentBuilderAssemblyIdCommand = value;
			}
		}

		public virtual IDbCommand SetOpenProcCourtDocIdCommand
		{
			get
			{
				return this._setOpenProcCourtDocIdCommand;
			}
			set
			{
				this._setOpenProcCourtDocIdCommand = value;
			}
		}

		public virtual IDbCommand InsertManProcTempRecord
		{
			get
			{
				return this._InsertManProcTempRecord;
			}
			set
			{
				this._InsertManProcTempRecord = value;
			}
		}

		/// <summary>
		/// Returns the claim table name for the current connection. It gives the cNh string when
		/// GetConnectionKind reports OleDb and the CachedString16413 string for every other kind,
		/// Npgsql included. The kind is looked up on each call, not cached, but commands built from
		/// the result keep the name returned at that moment.
		/// </summary>
		private string claimDataTableName()
		{

			if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb)
			{
				return StringTable.cNh();
			}

			return StringTable.CachedString16413();
		}

		/// <summary>
		/// Same choice as claimDataTableName, for the document table. It returns Dfl for OleDb and
		/// DfM for every other connection kind, looked up on each call.
		/// </summary>
		private string documentDataTable()
		{

			if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb)
			{
				return StringTable.Dfl();
			}
			return StringTable.DfM();
		}

        /// <summary>
        /// The base constructor runs first with the same connection reference, so this.Connection
        /// is ready for InitAdapter and the table-name helpers. The three strings are set before
        /// InitAdapter because it reads claimSelectTable and updateFieldList. If InitAdapter ran
        /// first, the null fields would concatenate as empty text, leaving the column lists out of
        /// the SQL.
        /// </summary>
        public RegistryAdapter(ref IDbConnection con) :
            base(ref con)
        {
            this.fieldList = StringTable.DPU();
            this.claimSelectTable = StringTable.acP() + this.fieldList + StringTable.DPu();
            this.updateFieldList = StringTable.DPV();
            this.InitAdapter();
        }
        
		/// <summary>
		/// Creates each command once per adapter. Only base.InsertCommand, base.UpdateCommand,
		/// UpdateCommandEnterprise, UpdateLastRegistryDatesCommand and
		/// UpdateWithProcedureByManprocId get parameters here. Every other command is created bare,
		/// so a caller must add whatever parameters its SQL expects before executing it.
		/// Assignments written with this. land in the fields here, those with base. in the base
		/// adapter's slots.
		/// </summary>
		private void InitAdapter()
		{
			// Adds a table mapping on the underlying DataAdapter from the ui source name to the
			// arY DataSet table name. ADO.NET Fill and Update use that mapping to choose the
			// DataSet table.
			this.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arY());
			base.SelectCommand = base.CreateCommand2(this.claimSelectTable + StringTable.DPv());
			// The closed-count and the SelectByProcedure, SelectByContact,
			// SelectByContactDeclarant, SelectByManagerDeptor and SelectCountByRegistryOwner
			// commands below are built from single fragments, without the claim prefix.
			this.SelectCountClosed = base.CreateCommand2(StringTable.DPW());
			this.DeleteCommand = base.CreateCommand2(this.claimSelectTable + StringTable.DPw());
			this.SelectByDeptorProcCommand = base.CreateCommand2(this.claimSelectTable + StringTable.DPX());
			this.SelectByProcedureCommand = base.CreateCommand2(StringTable.DPx());
			this.SelectByContactCommand = base.CreateCommand2(StringTable.DPY());
			this.SelectByContactDeclarantCommand = base.CreateCommand2(StringTable.DPy());
			this.SelectByManagerDeptorCommand = base.CreateCommand2(StringTable.DPZ());
			this.SelectCountByRegistryOwnerCommand = base.CreateCommand2(StringTable.DPz());
			string baseQuery = StringTable.DpA();
			// SecondaryCommand is a base member that gets the DpA query unchanged. The next step
			// reuses the same text with Dpa appended for the hidden SelectCommand, so editing DpA
			// changes both.
			this.SecondaryCommand = base.CreateCommand2(baseQuery);
			string filteredQuery = baseQuery + StringTable.Dpa();
			this.SelectCommand = base.CreateCommand2(filteredQuery);
			string managerQuery = StringTable.DpB();
			// managerQuery feeds two commands: the hidden InsertCommand as is, and the hidden
			// UpdateCommand with the Dpa suffix. This mirrors the DpA and SelectCommand pair
			// above.
			this.InsertCommand = base.CreateCommand2(managerQuery);
			this.UpdateCommand = base.CreateCommand2(managerQuery + StringTable.Dpa());
			// The parameterised insert lives in the base slot. Each AddSizedParameter call passes
			// the command, a parameter name, a DbType, a size (0 where none is given) and a last
			// argument. In this list the name and last argument differ. On an OleDb connection the
			// provider binds parameters by position, so the call order has to follow the
			// placeholder order in the Dpb text.
			base.InsertCommand = base.CreateCommand2(StringTable.Dpb());
			// The insert opens with four Guids whose last arguments are CachedString747,
			// CachedString748, bdP and CachedString742. The update lists bind some of these same
			// values at the end of their lists instead.
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString746(), DbType.Guid, 0, StringTable.CachedString748());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.vf(), DbType.Guid, 0, StringTable.bdP());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.VX(), DbType.Guid, 0, StringTable.CachedString742());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aoN(), DbType.DateTime, 0, StringTable.aoi());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aMY(), DbType.String, 50, StringTable.aOi());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aMZ(), DbType.String, 50, StringTable.DpC());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amG(), DbType.Int16, 0, StringTable.Dpc());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amH(), DbType.Int16, 0, StringTable.DpD());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aMt(), DbType.DateTime, 0, StringTable.vm());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aMu(), DbType.DateTime, 0, StringTable.vo());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dpd(), DbType.Int16, 0, StringTable.DpE());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aMW(), DbType.DateTime, 0, StringTable.vn());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cua(), DbType.DateTime, 0, StringTable.vN());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.abl(), DbType.DateTime, 0, StringTable.vP());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.wK(), DbType.Guid, 0, StringTable.LocalText698());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aib(), DbType.Boolean, 2, StringTable.blN());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dpe(), DbType.String, 0, StringTable.DpF());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUX(), DbType.Guid, 0, StringTable.amz());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amB(), DbType.DateTime, 0, StringTable.vO());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuB(), DbType.Guid, 0, StringTable.amZ());
			// The insert sizes the CMa and CMB parameters at 28, while both update lists size them
			// at 255. Likewise Dpk is sized 6 here and 255 in the updates.
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUz(), DbType.String, 28, StringTable.CMa());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuA(), DbType.String, 28, StringTable.CMB());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuC(), DbType.String, 0, StringTable.Dpf());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cub(), DbType.String, 255, StringTable.DpG());
			// Bound as Currency here. AddUpdateParameters and the procedure update bind the
			// parameter with the same last argument, Dpg, as Double, so a type change to this
			// column means checking all three lists.
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amE(), DbType.Currency, 4, StringTable.Dpg());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amF(), DbType.DateTime, 0, StringTable.DpH());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuc(), DbType.String, 50, StringTable.Dph());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuD(), DbType.String, 50, StringTable.DpI());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amA(), DbType.String, 0, StringTable.Dpi());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUW(), DbType.DateTime, 0, StringTable.aoj());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUw(), DbType.DateTime, 0, StringTable.aoJ());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUy(), DbType.Guid, 0, StringTable.amy());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUZ(), DbType.String, 0, StringTable.DpJ());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aCA(), DbType.String, 0, StringTable.vw());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dpj(), DbType.DateTime, 0, StringTable.DpK());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText648(), DbType.DateTime, 0, StringTable.bWb());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText647(), DbType.String, 6, StringTable.Dpk());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CPp(), DbType.String, 0, StringTable.bWC());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CPQ(), DbType.String, 255, StringTable.bWc());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cud(), DbType.String, 0, StringTable.DpL());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.crT(), DbType.String, 0, StringTable.crr());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuE(), DbType.String, 0, StringTable.Dpl());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amC(), DbType.DateTime, 0, StringTable.vM());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amD(), DbType.DateTime, 0, StringTable.aoK());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUY(), DbType.Guid, 0, StringTable.amY());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText638(), DbType.Guid, 0, StringTable.aET());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DpM(), DbType.Guid, 0, StringTable.amn());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dpm(), DbType.Guid, 0, StringTable.amO());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DpN(), DbType.Guid, 0, StringTable.amo());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aoM(), DbType.String, 0, StringTable.Dpn());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cue(), DbType.Int32, 0, StringTable.DpO());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuI(), DbType.String, 0, StringTable.Dpo());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DpP(), DbType.String, 0, StringTable.Dpp());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CHI(), DbType.String, 0, StringTable.vY());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amk(), DbType.String, 0, StringTable.DpQ());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuf(), DbType.String, 0, StringTable.Dpq());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aoY(), DbType.String, 0, StringTable.DpR());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUV(), DbType.Int16, 0, StringTable.aoh());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUv(), DbType.DateTime, 0, StringTable.aoL());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuF(), DbType.DateTime, 0, StringTable.aok());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cUx(), DbType.String, 0, StringTable.Dpr());
			// The insert carries parameters the update lists lack: those whose last argument is
			// DpS, Dpx, DpY, Dpy and DQB.
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CPq(), DbType.String, 0, StringTable.DpS());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dps(), DbType.Boolean, 0, StringTable.DpT());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dpt(), DbType.String, 0, StringTable.DpU());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Dpu(), DbType.String, 0, StringTable.DpV());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuG(), DbType.String, 50, StringTable.Dpv());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cug(), DbType.String, 0, StringTable.DpW());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuH(), DbType.String, 0, StringTable.Dpw());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cuh(), DbType.String, 0, StringTable.DpX());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CPT(), DbType.String, 0, StringTable.Dpx());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aml(), DbType.String, 0, StringTable.cmN());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aoP(), DbType.DateTime, 0, StringTable.DpY());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aop(), DbType.DateTime, 0, StringTable.Dpy());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DpZ(), DbType.String, 0, StringTable.Dpz());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DQA(), DbType.DateTime, 0, StringTable.DQa());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aot(), DbType.String, 0, StringTable.DQB());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DQb(), DbType.String, 0, StringTable.DQC());
			DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.amm(), DbType.Boolean, 0, StringTable.cmq());
			// Base update: the aMs prefix, the shared updateFieldList and the DQc tail, followed
			// by the shared parameter set. UpdateCommandEnterprise differs only in its DQD tail
			// and gets the same parameters, so both texts depend on the order AddUpdateParameters
			// produces.
			base.UpdateCommand = base.CreateCommand2(StringTable.aMs() + this.updateFieldList + StringTable.DQc());
			this.AddUpdateParameters(base.UpdateCommand);
			this.UpdateCommandEnterprise = base.CreateCommand2(StringTable.aMs() + this.updateFieldList + StringTable.DQD());
			this.AddUpdateParameters(this.UpdateCommandEnterprise);
			// UpdateMassMediaCommand, UpdateCloseProcedureCommand and, further down,
			// UpdateSubsidiaryByManProcId are created without parameters.
			this.UpdateMassMediaCommand = base.CreateCommand2(StringTable.DQd());
			this.UpdateCloseProcedureCommand = base.CreateCommand2(StringTable.DQE());
			this.UpdateLastRegistryDatesCommand = base.CreateCommand2(StringTable.DQe());
			// Four parameters: DpF as a string, then three Guids named DeJ, DeI and Dei, bound to
			// CachedString748, CachedString742 and bdP. That is the same trailing trio
			// AddUpdateParameters adds when the feature flag is off.
			DbAdapterHelper.AddSizedParameter(this.UpdateLastRegistryDatesCommand, StringTable.DpF(), DbType.String, 0, StringTable.DpF());
			DbAdapterHelper.AddSizedParameter(this.UpdateLastRegistryDatesCommand, StringTable.DeJ(), DbType.Guid, 0, StringTable.CachedString748());
			DbAdapterHelper.AddSizedParameter(this.UpdateLastRegistryDatesCommand, StringTable.DeI(), DbType.Guid, 0, StringTable.CachedString742());
			DbAdapterHelper.AddSizedParameter(this.UpdateLastRegistryDatesCommand, StringTable.Dei(), DbType.Guid, 0, StringTable.bdP());
			this.UpdateSubsidiaryByManProcId = base.CreateCommand2(StringTable.DQF());
			// Same prefix and column list as base.UpdateCommand, with the DQf tail. Its parameter
			// list repeats the body of AddUpdateParameters line for line up to cmq but does not
			// call it, so an edit there has to be copied here. It also ends differently: with
			// CachedString742 and CachedString747 Guids instead of the flag-dependent trio.
			this.UpdateWithProcedureByManprocId = base.CreateCommand2(StringTable.aMs() + this.updateFieldList + StringTable.DQf());
			IDbCommand procedureUpdate = this.UpdateWithProcedureByManprocId;
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aoi(), DbType.DateTime, 0, StringTable.aoi());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aOi(), DbType.String, 50, StringTable.aOi());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpC(), DbType.String, 50, StringTable.DpC());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpc(), DbType.Int16, 0, StringTable.Dpc());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpD(), DbType.Int16, 0, StringTable.DpD());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vm(), DbType.DateTime, 0, StringTable.vm());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vo(), DbType.DateTime, 0, StringTable.vo());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpE(), DbType.Int16, 0, StringTable.DpE());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vn(), DbType.DateTime, 0, StringTable.vn());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vN(), DbType.DateTime, 0, StringTable.vN());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vP(), DbType.DateTime, 0, StringTable.vP());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.LocalText698(), DbType.Guid, 0, StringTable.LocalText698());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.blN(), DbType.Boolean, 2, StringTable.blN());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpF(), DbType.String, 0, StringTable.DpF());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amz(), DbType.Guid, 0, StringTable.amz());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vO(), DbType.DateTime, 0, StringTable.vO());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amZ(), DbType.Guid, 0, StringTable.amZ());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.CMa(), DbType.String, 255, StringTable.CMa());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.CMB(), DbType.String, 255, StringTable.CMB());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpf(), DbType.String, 0, StringTable.Dpf());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpG(), DbType.String, 255, StringTable.DpG());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpg(), DbType.Double, 4, StringTable.Dpg());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpH(), DbType.DateTime, 0, StringTable.DpH());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dph(), DbType.String, 50, StringTable.Dph());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpI(), DbType.String, 50, StringTable.DpI());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpi(), DbType.String, 0, StringTable.Dpi());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aoj(), DbType.DateTime, 0, StringTable.aoj());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aoJ(), DbType.DateTime, 0, StringTable.aoJ());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amy(), DbType.Guid, 0, StringTable.amy());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpJ(), DbType.String, 0, StringTable.DpJ());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vw(), DbType.String, 0, StringTable.vw());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpK(), DbType.DateTime, 0, StringTable.DpK());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.bWb(), DbType.DateTime, 0, StringTable.bWb());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpk(), DbType.String, 255, StringTable.Dpk());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.bWC(), DbType.String, 0, StringTable.bWC());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.bWc(), DbType.String, 255, StringTable.bWc());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpL(), DbType.String, 0, StringTable.DpL());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.crr(), DbType.String, 0, StringTable.crr());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpl(), DbType.String, 0, StringTable.Dpl());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vM(), DbType.DateTime, 0, StringTable.vM());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aoK(), DbType.DateTime, 0, StringTable.aoK());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amY(), DbType.Guid, 0, StringTable.amY());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aET(), DbType.Guid, 0, StringTable.aET());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amn(), DbType.Guid, 0, StringTable.amn());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amO(), DbType.Guid, 0, StringTable.amO());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.amo(), DbType.Guid, 0, StringTable.amo());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpn(), DbType.String, 0, StringTable.Dpn());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpO(), DbType.Int32, 0, StringTable.DpO());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpo(), DbType.String, 0, StringTable.Dpo());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpp(), DbType.String, 0, StringTable.Dpp());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.vY(), DbType.String, 0, StringTable.vY());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpQ(), DbType.String, 0, StringTable.DpQ());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpq(), DbType.String, 0, StringTable.Dpq());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpR(), DbType.String, 0, StringTable.DpR());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aoh(), DbType.Int16, 0, StringTable.aoh());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aoL(), DbType.DateTime, 0, StringTable.aoL());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.aok(), DbType.DateTime, 0, StringTable.aok());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpr(), DbType.String, 0, StringTable.Dpr());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpT(), DbType.Boolean, 0, StringTable.DpT());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpU(), DbType.String, 0, StringTable.DpU());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpV(), DbType.String, 0, StringTable.DpV());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpv(), DbType.String, 50, StringTable.Dpv());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpW(), DbType.String, 0, StringTable.DpW());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpw(), DbType.String, 0, StringTable.Dpw());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DpX(), DbType.String, 0, StringTable.DpX());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.cmN(), DbType.String, 0, StringTable.cmN());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.Dpz(), DbType.String, 0, StringTable.Dpz());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DQa(), DbType.DateTime, 0, StringTable.DQa());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.DQC(), DbType.String, 0, StringTable.DQC());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.cmq(), DbType.Boolean, 0, StringTable.cmq());
			// These two take the place of the trio AddUpdateParameters ends with. Here each name
			// equals its last argument, unlike the DeI and Dei naming used elsewhere.
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.CachedString742(), DbType.Guid, 0, StringTable.CachedString742());
			DbAdapterHelper.AddSizedParameter(procedureUpdate, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
			// base.DeleteCommand and base.WriteCommand are slots on the base adapter, separate
			// from this class's hidden DeleteCommand property.
			base.DeleteCommand = base.CreateCommand2(StringTable.DQG());
			base.WriteCommand = base.CreateCommand2(StringTable.DQg());
			// The delete, move and set-id commands from here on are created without parameters, so
			// each caller supplies its own.
			this.DeleteCustomItemGroupsCommand = base.CreateCommand2(StringTable.DQH());
			this.MovePropertyCommand = base.CreateCommand2(StringTable.DQh());
			this.MoveDebtsCommand = base.CreateCommand2(StringTable.DQI());
			this.MoveCustomGroupCommand = base.CreateCommand2(StringTable.DQi());
			this.MoveItemsCommand = base.CreateCommand2(StringTable.DQJ());
			this.MoveIGItemsCommand = base.CreateCommand2(StringTable.DQj());
			this.MoveCustomItemsCommand = base.CreateCommand2(StringTable.DQK());
			this.MoveTeamCommand = base.CreateCommand2(StringTable.DQk());
			// The claim table name is chosen by connection kind at this point, so this SQL text is
			// fixed for the adapter's lifetime.
			this.MoveRepresentativeCommand = base.CreateCommand2(StringTable.DQL() + this.claimDataTableName() + StringTable.DQl());
			// Concatenates the document and claim table names twice, each pair joined by the
			// LocalText487 fragment, with DQM, DQm and DQN around them.
			this.MoveBuildingCommand = base.CreateCommand2(StringTable.DQM() + this.documentDataTable() + StringTable.LocalText487() + this.claimDataTableName() + StringTable.DQm() + this.documentDataTable() + StringTable.LocalText487() + this.claimDataTableName() + StringTable.DQN());
			this.MoveMailInCommand = base.CreateCommand2(StringTable.DQn());
			this.MoveMailOutCommand = base.CreateCommand2(StringTable.DQO());
			this.MoveMailRegistryCommand = base.CreateCommand2(StringTable.DQo());
			this.MovePersonalItemCommand = base.CreateCommand2(StringTable.DQP());
			this.MoveAccountTransactionforSaleDebtorDebtCommand = base.CreateCommand2(StringTable.DQp());
			this.MoveAccountTransactionforSaleitemListCommand = base.CreateCommand2(StringTable.DQQ());
			this.MoveAccountTransactionForClaimIdCommand = base.CreateCommand2(StringTable.DQq());
			this.MoveAccountTransactionCommand = base.CreateCommand2(StringTable.DQR());
			this.SetNewMailParentId = base.CreateCommand2(StringTable.DQr());
			this.SetNewMailRegistryId = base.CreateCommand2(StringTable.DQS());
			this.MoveMailOtherCommand = base.CreateCommand2(StringTable.DQs());
			// The connection kind is read up to twice here. A kind that is neither OleDb nor
			// Npgsql leaves MoveAssemblyCommand null.
			if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.OleDb)
			{
				this.MoveAssemblyCommand = base.CreateCommand2(StringTable.DQT());
			}
			else if (DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
			{
				this.MoveAssemblyCommand = base.CreateCommand2(StringTable.DQt());
			}
			// Embeds the claim table name the same way MoveRepresentativeCommand does.
			this.MoveAssemblyRepresentativeCommand = base.CreateCommand2(StringTable.DFQ() + this.claimDataTableName() + StringTable.DQU());
			this.SetCurrentAssemblyIdCommand = base.CreateCommand2(StringTable.DQu());
			this.SetCurrentCommAssemblyIdCommand = base.CreateCommand2(StringTable.DQV());
			this.SetCurrentWorkerAssemblyIdCommand = base.CreateCommand2(StringTable.DQv());
			this.SetCurrentBuilderAssemblyIdCommand = base.CreateCommand2(StringTable.DQW());
			// The two date setters and SetOpenProcCourtDocIdCommand, like the id setters above,
			// are single-fragment commands created without parameters.
			this.SetCurrentAssemblyDateCommand = base.CreateCommand2(StringTable.DQw());
			this.SetCurrentAssemblyBuilderDateCommand = base.CreateCommand2(StringTable.DQX());
			this.SetOpenProcCourtDocIdCommand = base.CreateCommand2(StringTable.DQx());
			this.SelectByManProcCommand = base.CreateCommand2(StringTable.DQY());
			this.SetDeclarationDateCommand = base.CreateCommand2(StringTable.DQy());
			this.SelectManProcIDCommand = base.CreateCommand2(StringTable.DQZ());
			this.SelectManagerDeptorCountCommand = base.CreateCommand2(StringTable.DQz());
			this.SelectByDepProcParID = base.CreateCommand2(StringTable.DqA());
			this.SelectOpenedCommand = base.CreateCommand2(StringTable.Dqa());
        }

        /// <summary>
        /// Appends the column parameters shared by base.UpdateCommand and UpdateCommandEnterprise,
        /// each named with the same string as its last argument, then three trailing Guids. The
        /// column part matches the list written out for UpdateWithProcedureByManprocId. The order
        /// matters wherever the provider binds by position.
        /// </summary>
        private void AddUpdateParameters(IDbCommand command)
        {
            DbAdapterHelper.AddSizedParameter(command, StringTable.aoi(), DbType.DateTime, 0, StringTable.aoi());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aOi(), DbType.String, 50, StringTable.aOi());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpC(), DbType.String, 50, StringTable.DpC());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpc(), DbType.Int16, 0, StringTable.Dpc());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpD(), DbType.Int16, 0, StringTable.DpD());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vm(), DbType.DateTime, 0, StringTable.vm());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vo(), DbType.DateTime, 0, StringTable.vo());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpE(), DbType.Int16, 0, StringTable.DpE());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vn(), DbType.DateTime, 0, StringTable.vn());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vN(), DbType.DateTime, 0, StringTable.vN());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vP(), DbType.DateTime, 0, StringTable.vP());
            DbAdapterHelper.AddSizedParameter(command, StringTable.LocalText698(), DbType.Guid, 0, StringTable.LocalText698());
            // Boolean with size 2, the same type and size the insert gives the parameter whose
            // last argument is blN.
            DbAdapterHelper.AddSizedParameter(command, StringTable.blN(), DbType.Boolean, 2, StringTable.blN());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpF(), DbType.String, 0, StringTable.DpF());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amz(), DbType.Guid, 0, StringTable.amz());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vO(), DbType.DateTime, 0, StringTable.vO());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amZ(), DbType.Guid, 0, StringTable.amZ());
            DbAdapterHelper.AddSizedParameter(command, StringTable.CMa(), DbType.String, 255, StringTable.CMa());
            DbAdapterHelper.AddSizedParameter(command, StringTable.CMB(), DbType.String, 255, StringTable.CMB());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpf(), DbType.String, 0, StringTable.Dpf());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpG(), DbType.String, 255, StringTable.DpG());
            // Double with size 4, while the base insert binds the value with this last argument as
            // Currency.
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpg(), DbType.Double, 4, StringTable.Dpg());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpH(), DbType.DateTime, 0, StringTable.DpH());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dph(), DbType.String, 50, StringTable.Dph());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpI(), DbType.String, 50, StringTable.DpI());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpi(), DbType.String, 0, StringTable.Dpi());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aoj(), DbType.DateTime, 0, StringTable.aoj());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aoJ(), DbType.DateTime, 0, StringTable.aoJ());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amy(), DbType.Guid, 0, StringTable.amy());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpJ(), DbType.String, 0, StringTable.DpJ());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vw(), DbType.String, 0, StringTable.vw());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpK(), DbType.DateTime, 0, StringTable.DpK());
            DbAdapterHelper.AddSizedParameter(command, StringTable.bWb(), DbType.DateTime, 0, StringTable.bWb());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpk(), DbType.String, 255, StringTable.Dpk());
            DbAdapterHelper.AddSizedParameter(command, StringTable.bWC(), DbType.String, 0, StringTable.bWC());
            DbAdapterHelper.AddSizedParameter(command, StringTable.bWc(), DbType.String, 255, StringTable.bWc());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpL(), DbType.String, 0, StringTable.DpL());
            DbAdapterHelper.AddSizedParameter(command, StringTable.crr(), DbType.String, 0, StringTable.crr());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpl(), DbType.String, 0, StringTable.Dpl());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vM(), DbType.DateTime, 0, StringTable.vM());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aoK(), DbType.DateTime, 0, StringTable.aoK());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amY(), DbType.Guid, 0, StringTable.amY());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aET(), DbType.Guid, 0, StringTable.aET());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amn(), DbType.Guid, 0, StringTable.amn());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amO(), DbType.Guid, 0, StringTable.amO());
            DbAdapterHelper.AddSizedParameter(command, StringTable.amo(), DbType.Guid, 0, StringTable.amo());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpn(), DbType.String, 0, StringTable.Dpn());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpO(), DbType.Int32, 0, StringTable.DpO());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpo(), DbType.String, 0, StringTable.Dpo());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpp(), DbType.String, 0, StringTable.Dpp());
            DbAdapterHelper.AddSizedParameter(command, StringTable.vY(), DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpQ(), DbType.String, 0, StringTable.DpQ());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpq(), DbType.String, 0, StringTable.Dpq());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpR(), DbType.String, 0, StringTable.DpR());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aoh(), DbType.Int16, 0, StringTable.aoh());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aoL(), DbType.DateTime, 0, StringTable.aoL());
            DbAdapterHelper.AddSizedParameter(command, StringTable.aok(), DbType.DateTime, 0, StringTable.aok());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpr(), DbType.String, 0, StringTable.Dpr());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpT(), DbType.Boolean, 0, StringTable.DpT());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpU(), DbType.String, 0, StringTable.DpU());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpV(), DbType.String, 0, StringTable.DpV());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpv(), DbType.String, 50, StringTable.Dpv());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpW(), DbType.String, 0, StringTable.DpW());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpw(), DbType.String, 0, StringTable.Dpw());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DpX(), DbType.String, 0, StringTable.DpX());
            DbAdapterHelper.AddSizedParameter(command, StringTable.cmN(), DbType.String, 0, StringTable.cmN());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dpz(), DbType.String, 0, StringTable.Dpz());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DQa(), DbType.DateTime, 0, StringTable.DQa());
            DbAdapterHelper.AddSizedParameter(command, StringTable.DQC(), DbType.String, 0, StringTable.DQC());
            DbAdapterHelper.AddSizedParameter(command, StringTable.cmq(), DbType.Boolean, 0, StringTable.cmq());
            // Both branches bind the CachedString748 value; only the parameter name changes. The
            // flag is read when InitAdapter calls this method, so the name is fixed per adapter
            // instance. Where the provider binds by name, the update SQL must use whichever name
            // was chosen.
            if (FeatureFlags.IsFeatureEnabled)
            {
                DbAdapterHelper.AddSizedParameter(command, StringTable.CachedString748(), DbType.Guid, 0, StringTable.CachedString748());
            }
            else
            {
                DbAdapterHelper.AddSizedParameter(command, StringTable.DeJ(), DbType.Guid, 0, StringTable.CachedString748());
            }
            // The last two Guids use the DeI and Dei names in every case, bound to CachedString742
            // and bdP.
            DbAdapterHelper.AddSizedParameter(command, StringTable.DeI(), DbType.Guid, 0, StringTable.CachedString742());
            DbAdapterHelper.AddSizedParameter(command, StringTable.Dei(), DbType.Guid, 0, StringTable.bdP());
        }

		/// <summary>
		/// Builds, but does not run, a new command from the DqB, Dqb and amN fragments. It has two
		/// parameters: the date under CRU, then the id under LocalText649. The fragments are joined
		/// with Append and no separator, so each must carry its own spacing. Each call returns a
		/// new command that the adapter keeps no reference to.
		/// </summary>
		public IDbCommand CreateDateUpdateCommand(global::System.Guid id, global::System.DateTime date)
		{
			StringBuilder QuerySql = new StringBuilder();
			QuerySql.Append(StringTable.DqB());
			QuerySql.Append(StringTable.Dqb());
			QuerySql.Append(StringTable.amN());
			IDbCommand selectCommand = base.CreateCommand2(QuerySql.ToString());
			// The date is added before the id. On an OleDb connection that order has to match the
			// placeholder order in the text.
			DbAdapterHelper.AddParameter(selectCommand, StringTable.CRU(), ((object)(date)), global::System.Data.DbType.DateTime);
			DbAdapterHelper.AddParameter(selectCommand, StringTable.LocalText649(), ((object)(id)), global::System.Data.DbType.Guid);
			return selectCommand;
		}

		/// <summary>
		/// Builds an unexecuted command from six fragments joined without separators. The Boolean
		/// parameter named aib is set to false on every call; the base insert uses the same name
		/// for the value whose last argument is blN. The contact Guid goes under CachedString746,
		/// the name the insert uses for its second Guid. ContactId is not checked, so Guid.Empty
		/// passes through unchanged.
		/// </summary>
		public IDbCommand CreateSetClosedCommand(global::System.Guid ContactId)
		{

			StringBuilder QuerySql = new StringBuilder();
			QuerySql.Append(StringTable.DqC());
			QuerySql.Append(StringTable.Dqc());
			QuerySql.Append(StringTable.CRz());
			QuerySql.Append(StringTable.cPU());
			QuerySql.Append(StringTable.cPu());
			QuerySql.Append(StringTable.DqD());
			IDbCommand selectCommand = base.CreateCommand2(QuerySql.ToString());
            DbAdapterHelper.AddParameter(selectCommand, StringTable.aib(), ((object)(false)), DbType.Boolean);
            DbAdapterHelper.AddParameter(selectCommand, StringTable.CachedString746(), ((object)(ContactId)), DbType.Guid);
			return selectCommand;
		}

		/// <summary>
		/// Gets the Guids for the Manager, Debtor and Opponent ownership types from
		/// RecordHelper.GetEnumGuid and binds them, with the date, to a six-fragment query. The
		/// command comes straight from this.Connection.CreateCommand rather than through
		/// CreateCommand2, which every other command in this class uses.
		/// </summary>
		public IDbCommand CreateSelectByDateCommand(global::System.DateTime date)
		{
			global::System.Guid ManagerStateId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Manager);
			global::System.Guid DeptorStateId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Debtor);
			global::System.Guid OppStateId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Opponent);
			StringBuilder QuerySql = new StringBuilder();
			// AppendLine ends each fragment with a line break, unlike Append in the two builders
			// above, so these fragments are separated without their own trailing spaces.
			QuerySql.AppendLine(StringTable.Dqd());
			QuerySql.AppendLine(StringTable.CRW());
			QuerySql.AppendLine(StringTable.CrB());
			QuerySql.AppendLine(StringTable.LocalText663());
			QuerySql.AppendLine(StringTable.DqE());
			QuerySql.AppendLine(StringTable.Dqe());
			IDbCommand com = this.Connection.CreateCommand();
			com.CommandText = QuerySql.ToString();
			// Parameters are added in the order manager, debtor, opponent, date, the same order in
			// which the Guids were fetched.
			DbAdapterHelper.AddParameter(com, StringTable.cMz(), ((object)(ManagerStateId)), System.Data.DbType.Guid);
			DbAdapterHelper.AddParameter(com, StringTable.cmA(), ((object)(DeptorStateId)), System.Data.DbType.Guid);
			DbAdapterHelper.AddParameter(com, StringTable.cma(), ((object)(OppStateId)), System.Data.DbType.Guid);
			DbAdapterHelper.AddParameter(com, StringTable.Vs(), ((object)(date)), System.Data.DbType.DateTime);
			return com;
		}

		/// <summary>
		/// Same query and parameters as CreateSelectByDateCommand, with one more fragment, CRY,
		/// appended last. The contact Guid is bound last under CachedString746, so the extra text
		/// and the extra parameter both sit at the end, keeping positional binding aligned. The
		/// first six fragments are copied rather than shared, so a change to one builder must be
		/// repeated in the other.
		/// </summary>
		public IDbCommand CreateSelectByDateAndIdCommand(global::System.DateTime date, global::System.Guid ContactId)
		{
			global::System.Guid ManagerStateId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Manager);
			global::System.Guid DeptorStateId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Debtor);
			global::System.Guid OppStateId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Opponent);
			StringBuilder QuerySql = new StringBuilder();
			QuerySql.AppendLine(StringTable.Dqd());
			QuerySql.AppendLine(StringTable.CRW());
			QuerySql.AppendLine(StringTable.CrB());
			QuerySql.AppendLine(StringTable.LocalText663());
			QuerySql.AppendLine(StringTable.DqE());
			QuerySql.AppendLine(StringTable.Dqe());
			QuerySql.AppendLine(StringTable.CRY());
			IDbCommand com = this.Connection.CreateCommand();
			com.CommandText = QuerySql.ToString();
			DbAdapterHelper.AddParameter(com, StringTable.cMz(), ((object)(ManagerStateId)), System.Data.DbType.Guid);
			DbAdapterHelper.AddParameter(com, StringTable.cmA(), ((object)(DeptorStateId)), System.Data.DbType.Guid);
			DbAdapterHelper.AddParameter(com, StringTable.cma(), ((object)(OppStateId)), System.Data.DbType.Guid);
			DbAdapterHelper.AddParameter(com, StringTable.Vs(), ((object)(date)), System.Data.DbType.DateTime);
			DbAdapterHelper.AddParameter(com, StringTable.CachedString746(), ((object)(ContactId)), System.Data.DbType.Guid);
			return com;
		}
	}
}
