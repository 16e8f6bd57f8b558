/*
 * Builds the account-letter context menu for a debtor's bank accounts and sends each chosen item
 * to a form opened through the tab context. BuildContextMenu picks the items by procedure type. It
 * binds each item to a handler that calls either ShowAccountOperations with an AccountOperation or
 * ShowBankPacketRequest. Both entry points first require edit access and then raise
 * PreviewOpenBankRequest. The operation path also checks the preloaded account rows and sends a
 * datamart statistic before opening its form, while the packet path opens its form directly.
 */
using System;
using System.Windows.Forms;
using AccountActions;
using DataAccess;
using OBVEVO.Common;
using OBVEVO.Data;
using ManagerProcedureType = OBVEVO.Data.DBCommon.ManagerProcedureType;

namespace DebtorAccounts
{
	/// <summary>
	/// Keeps no data of its own besides the context and the subscriber list, so every check reads
	/// the current rows and procedure type from m_ViewState at call time.
	/// </summary>
	internal class DebtorAccountMenu
	{
		private IDebtorAccountsTabContext m_ViewState;
		/// <summary>
		/// Exposed through the explicit PreviewOpenBankRequest accessors. It is raised after the
		/// access check passes and before either form opens, even when the row check later rejects
		/// the operation.
		/// </summary>
		private event Action m_PreviewOpenBankRequest;

		public DebtorAccountMenu(IDebtorAccountsTabContext viewState)
		{
			m_ViewState = viewState;
		}

		public event Action PreviewOpenBankRequest
		{
			add { m_PreviewOpenBankRequest += value; }
			remove { m_PreviewOpenBankRequest -= value; }
		}

		/// <summary>
		/// Items.Add appends, so calling this twice on one strip duplicates the entries. A
		/// procedure type matching no branch gets only the closed-accounts item, and DeceasedDebtor
		/// gets exactly three items.
		/// </summary>
		public void BuildContextMenu(ContextMenuStrip menuStrip, Guid procedureType)
		{
			// The branches are exclusive, so one procedure type gets at most one group.
			// CompetitiveProceedings and CompetitiveProceedingsNew share one group.
			if (procedureType == DBCommon.GetGuid(ManagerProcedureType.DebtRestructuring))
			{
				menuStrip.Items.Add("Запрос сведений (по известным счетам)", null, AMALetterGetState);
				menuStrip.Items.Add("Запрос сведений и блокировка/закрытие счетов по должнику и супругам (если неизвестно, есть ли счета)", null, AMALetterAllAccounts);
				menuStrip.Items.Add("Запрос сведений (если неизвестно, есть ли счета)", null, AMALetterGetUnknownAccounts);
			}
			else if (procedureType == DBCommon.GetGuid(ManagerProcedureType.PropertyRealization))
			{
				menuStrip.Items.Add("Запрос сведений по основному счету", null, FinLetterGetState);
				menuStrip.Items.Add("Запрос сведений и закрытие счетов (по известным счетам)", null, FinLetterCloseAddAccounts);
				menuStrip.Items.Add("Запрос сведений и блокировка счетов (по известным счетам)", null, FinLetterBlockAccounts);
				menuStrip.Items.Add("Запрос сведений и блокировка/закрытие счетов по должнику и супругам (если неизвестно, есть ли счета)", null, FinLetterAllAccounts);
				menuStrip.Items.Add("Запрос сведений и закрытие счетов (если неизвестно, есть ли счета)", null, FinLetterCloseUnknownAccounts);
				menuStrip.Items.Add("Запрос сведений и блокировка счетов (если неизвестно, есть ли счета)", null, FinLetterBlockUnknownAccounts);
			}
			else if (procedureType == DBCommon.GetGuid(ManagerProcedureType.DeceasedDebtor))
			{
				menuStrip.Items.Add("Запрос сведений и закрытие счетов (по известным счетам)", null, SDPLetterCloseAddAccounts);
				menuStrip.Items.Add("Запрос сведений и блокировка/закрытие счетов по должнику и супругам (если неизвестно, есть ли счета)", null, SDPLetterAllAccounts);
				menuStrip.Items.Add("Запрос сведений и закрытие счетов (если неизвестно, есть ли счета)", null, SDPLetterCloseUnknownAccounts);
			}
			else if (procedureType == DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedings) ||
				procedureType == DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew))
			{
				menuStrip.Items.Add("Запрос сведений по основному счету", null, FinLetterGetStateForPreKDProc);
				menuStrip.Items.Add("Запрос сведений и закрытие счетов (по известным счетам)", null, FinLetterCloseAddAccountsForPreKD);
				menuStrip.Items.Add("Запрос сведений и закрытие счетов (если неизвестно, есть ли счета)", null, FinLetterCloseUnknownAccountsForPreKD);
			}
			else if (procedureType == DBCommon.GetGuid(ManagerProcedureType.ObservationNew))
			{
				menuStrip.Items.Add("Запрос сведений (по известным счетам)", null, BLetterGetState);
				menuStrip.Items.Add("Запрос сведений (если неизвестно, есть ли счета)", null, BLetterGetUnknownAccounts);
			}

			// Runs after the group chain for every type except DeceasedDebtor. For example,
			// ObservationNew ends with three items: two from its group plus this one.
			if (procedureType != DBCommon.GetGuid(ManagerProcedureType.DeceasedDebtor))
			{
				menuStrip.Items.Add("Запрос сведений по закрытым счетам", null, CLetterAboutClosedAccounts);
			}
		}

		public void ShowAccountOperations(AccountOperation operation)
		{
			// When access is refused the method returns before the event, the row check or the
			// statistic.
			if (!m_ViewState.TabBridge.CheckEditUserAccess(m_ViewState.ParentForm))
				return;

			if (m_PreviewOpenBankRequest != null)
				m_PreviewOpenBankRequest();

			// A false result has already shown a warning, so the method just returns. The
			// statistic is sent only for operations that reach the form.
			if (!PreloadedOkDialogExist(operation))
				return;

			SendStatistic(operation);
			// The operation is passed as its int value.
			m_ViewState.TabBridge.ShowFormDebtorAccountOperations(m_ViewState.ManprocId, m_ViewState.DebtorId, m_ViewState.ProcedureType, (int)operation, m_ViewState.ParentForm);
		}

		public void ShowBankPacketRequest()
		{
			if (!m_ViewState.TabBridge.CheckEditUserAccess(m_ViewState.ParentForm))
				return;

			if (m_PreviewOpenBankRequest != null)
				m_PreviewOpenBankRequest();

			// Unlike ShowAccountOperations, no row check or statistic comes before this form.
			m_ViewState.TabBridge.ShowFormBankPacketRequest(m_ViewState.ParentForm);
		}

		/// <summary>
		/// Returns whether the loaded rows allow the chosen letter and warns the user when they
		/// don't.
		/// </summary>
		private bool PreloadedOkDialogExist(AccountOperation operation)
		{
			// Only GetState, CloseAddAccounts and BlockAccounts are checked; every other operation passes.
			if (operation != AccountOperation.GetState
				&& operation != AccountOperation.CloseAddAccounts
				&& operation != AccountOperation.BlockAccounts)
				return true;


			//Для фин-го управляюшего это поведение нужно только для основного счета
			bool onlyMainAccount = operation == AccountOperation.GetState &&
				(m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.PropertyRealization) ||
					m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.AbsentDebtorNew) ||
					m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedings));
			// Close and block letters need a row beyond the active one. onlyMainAccount above is
			// set only for GetState in three procedure types.
			bool onlyAdditionalAccounts = operation == AccountOperation.CloseAddAccounts ||
											operation == AccountOperation.BlockAccounts;

			// True when at least one non-deleted row is flagged active.
			bool onlyNoMainAccounts = PreloadedNoMainAccountExist();
			bool havePreloeadedAccount;
			// With an active row present, close and block need Count > 1. One active row alone
			// gives Count 1 and fails, while an active row plus one other gives 2 and passes.
			// Without an active row, any row is enough.
			if (onlyAdditionalAccounts && PreloadedNoMainAccountExist())
				havePreloeadedAccount = m_ViewState.DebtorAccountDS.DeptorAccount.Count > 1;
			else
				havePreloeadedAccount = m_ViewState.DebtorAccountDS.DeptorAccount.Count > 0;

			if (!havePreloeadedAccount)
			{
				// The close/block warning explains which accounts the request covers; the other
				// checked operations get the generic text.
				if (onlyAdditionalAccounts)
					Alert.Warning(m_ViewState.ParentForm, "В списке нет счетов для формирования данного документа (запрос  формируется для счетов назначенных залоговыми, для задатков, а также для счетов без назначения)");
				else
					Alert.Warning(m_ViewState.ParentForm, "В списке нет счетов для формирования данного документа");

				return false;
			}
			else if (onlyMainAccount && !onlyNoMainAccounts)
			{
				// Reached only for GetState in PropertyRealization, AbsentDebtorNew or
				// CompetitiveProceedings when rows exist but none is active, for example two rows
				// whose is_active is false or null.
				Alert.Warning(m_ViewState.ParentForm, "В списке нет счетов для формирования данного документа");
				return false;
			}
			else
				return true;
		}

		/// <summary>
		/// Scans the table's rows and returns true at the first row that is not deleted, has a
		/// non-null is_active and has it set. An empty table returns false.
		/// </summary>
		private bool PreloadedNoMainAccountExist()
		{
			foreach (DeptorAccountDS.DeptorAccountRow row in m_ViewState.DebtorAccountDS.DeptorAccount.Rows)
			{
				// The RowState test comes first because reading a column of a Deleted row throws
				// DeletedRowInaccessibleException.
				if (row.RowState != System.Data.DataRowState.Deleted
					&& !row.Isis_activeNull() && row.is_active)
					return true;
			}

			return false;
		}

		/// <summary>
		/// Sends zero, one or two datamart sections, chosen by operation and procedure type.
		/// BlockAccounts, BlockUnknownAccounts and AboutClosedAccounts have no case and send
		/// nothing.
		/// </summary>
		private void SendStatistic(AccountOperation operation)
		{
			switch (operation)
			{
				case AccountOperation.GetState:
					// Sent for GetState under every procedure type. ObservationNew and
					// DebtRestructuring add a second section below.
					Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
						m_ViewState.Conn,
						m_ViewState.DebtorId,
						Interop.Datamart.DMStatisticSections.ManagCreationLetterAccountRequetFirstTime,
						null);

					if (m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.ObservationNew) ||
						m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.DebtRestructuring))
					{
						Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
											m_ViewState.Conn,
											m_ViewState.DebtorId,
											Interop.Datamart.DMStatisticSections.ManagCreationLetterAccountRequetFinMainKnow,
											null);

					}
					break;
				case AccountOperation.CloseAddAccounts:
					Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
						m_ViewState.Conn,
						m_ViewState.DebtorId,
						Interop.Datamart.DMStatisticSections.ManagCreationLetterAccountRequestClosing,
						null);
					break;

				// Only the two competitive proceeding types and PropertyRealization send a section
				// here. DeceasedDebtor also offers this operation but records nothing.
				case AccountOperation.CloseUnknownAccounts:
					if (m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedings) || m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew))
					{
					Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
						m_ViewState.Conn,
						m_ViewState.DebtorId,
						Interop.Datamart.DMStatisticSections.ManagCreationLetterAccountRequestClosingUnkownFinFSO,
						null);
					}
					else if (m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.PropertyRealization) )
					{
						Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
							m_ViewState.Conn,
							m_ViewState.DebtorId,
							Interop.Datamart.DMStatisticSections.ManagCreationLetterAccountRequestClosingUnkownFin,
							null);
					}

					break;

				// Sent only under ObservationNew. DebtRestructuring also offers this item but
				// records nothing.
				case AccountOperation.GetUnknownAccounts:
					if (m_ViewState.ProcedureType == DBCommon.GetGuid(ManagerProcedureType.ObservationNew))
						Interop.Datamart.DMStatisticSender.Instance.SendStatistic(
							m_ViewState.Conn,
							m_ViewState.DebtorId,
							Interop.Datamart.DMStatisticSections.ManagCreationLetterAccountRequestUnkownBA,
							null);

					break;
			}
		}

		/// <summary>
		/// Each handler ignores its arguments and maps its menu item to one operation or to the
		/// packet request. Handlers in different procedure groups can share an operation, such as
		/// GetState.
		/// </summary>
		private void AMALetterGetState(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.GetState);
		}

		private void AMALetterAllAccounts(object sender, EventArgs e)
		{
			ShowBankPacketRequest();
		}

		private void AMALetterGetUnknownAccounts(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.GetUnknownAccounts);
		}

		private void FinLetterGetState(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.GetState);
		}

		private void FinLetterCloseAddAccounts(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.CloseAddAccounts);
		}

		private void FinLetterBlockAccounts(object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.BlockAccounts);
		}

		/// <summary>
		/// The all-accounts item in each group goes to the packet request rather than to an account
		/// operation.
		/// </summary>
		private void FinLetterAllAccounts(object sender, EventArgs e)
		{
			ShowBankPacketRequest();
		}

		private void FinLetterCloseUnknownAccounts(object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.CloseUnknownAccounts);
		}

		private void FinLetterBlockUnknownAccounts(object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.BlockUnknownAccounts);
		}

		private void SDPLetterCloseAddAccounts(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.CloseAddAccounts);
		}

		private void SDPLetterAllAccounts(object sender, EventArgs e)
		{
			ShowBankPacketRequest();
		}

		private void SDPLetterCloseUnknownAccounts(object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.CloseUnknownAccounts);
		}

		private void FinLetterGetStateForPreKDProc(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.GetState);
		}

		private void FinLetterCloseAddAccountsForPreKD(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.CloseAddAccounts);
		}

		private void FinLetterCloseUnknownAccountsForPreKD(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.CloseUnknownAccounts);
		}

		private void BLetterGetState(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.GetState);
		}

		private void BLetterGetUnknownAccounts(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.GetUnknownAccounts);
		}

		/// <summary>
		/// AboutClosedAccounts is not one of the three checked operations, so it always passes the
		/// row check and sends no statistic before the form opens.
		/// </summary>
		private void CLetterAboutClosedAccounts(Object sender, EventArgs e)
		{
			ShowAccountOperations(AccountOperation.AboutClosedAccounts);
		}
	}
}
