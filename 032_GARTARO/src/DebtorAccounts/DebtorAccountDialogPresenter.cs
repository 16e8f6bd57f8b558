/*
 * Opens the debtor-account form to create or edit an account after a permission check through the
 * tab bridge, and reports the id of a newly created account. CreateOrEditDebtorAccount builds the
 * form from the license token, support date and current user supplied by the bridge. When editing,
 * it preloads the existing account, then attaches two save handlers for as long as the modal
 * dialog is open. On each save, AfterSaveAccount finds the saved account in the tab's
 * DebtorAccountDS. If the account is new or its status no longer matches the row, it checks for
 * linked bank cards and shows an informational alert.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Domain;
using DataAccess;
using OBVEVO.Common;
using OBVEVO.Data;

namespace DebtorAccounts
{
	internal class DebtorAccountDialogPresenter
	{
		/// <summary>
		/// Not checked for null; every method dereferences it directly.
		/// </summary>
		private IDebtorAccountsTabContext viewState;

		public DebtorAccountDialogPresenter(IDebtorAccountsTabContext viewState)
		{
			this.viewState = viewState;
		}

		/// <summary>
		/// Returns null if access is denied or the dialog closes without a new account being saved.
		/// </summary>
		public Guid? ShowCreateDialog()
		{
			if (!viewState.TabBridge.CheckCreateUserAccess(viewState.ParentForm))
			{
				return null;
			}
			return CreateOrEditDebtorAccount();
		}

		/// <summary>
		/// Returns an id only if the form reports a save as new; an ordinary edit returns null.
		/// </summary>
		public Guid? ShowEditDialog(Guid debtorAccountId)
		{
			if (!viewState.TabBridge.CheckEditUserAccess(viewState.ParentForm))
			{
				return null;
			}
			return CreateOrEditDebtorAccount(debtorAccountId);
		}

		private Guid? CreateOrEditDebtorAccount(Guid? manprocDebtorAccountId = null)
		{
			GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge bridge = viewState.TabBridge.GetDebtorAccountBridge();
			string amaLicenseToken = viewState.TabBridge.GetLicenseToken();
			DateTime maxSupportDate = viewState.TabBridge.GetMaxSupportDate();
			Guid amaUserIdCurrent = viewState.TabBridge.GetCurrentAmaUserId();
			GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount form = new GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(amaLicenseToken, maxSupportDate, bridge, viewState.DebtorAccountDS, viewState.ManprocId, viewState.DebtorId, amaUserIdCurrent, false, true, false);
			form.StartPosition = FormStartPosition.CenterParent;
			// If no row has this id, the form opens without DebtorBankAccount being set.
			if (manprocDebtorAccountId.HasValue)
			{
				DeptorAccountDS.DeptorAccountRow accountRow = null;
				accountRow = viewState.DebtorAccountDS.DeptorAccount.FirstOrDefault(row => row.deptor_account_id == manprocDebtorAccountId.Value);
				//если банковский счет нашелся, то для заполнения адрешки банка надо найти запись о банке
				if (accountRow != null)
				{
					form.DebtorBankAccount = GARTARO.Data.CS.Debtor.Model.DebtorAccountHelper.GetDebtorBankAccount(accountRow);
				}
			}			

			//Вешаем обработчик на сохранение счета
			form.OnSaveDebtorAccount += AfterSaveAccount;

			// Captured by the lambda below; it stays empty unless a new account is saved.
			string newDebtorAccountId = "";

			// If several new saves are reported, the last id is kept.
			EventHandler<GARTARO.Data.CS.Debtor.Forms.SaveDebtorAccountArgs> newAccountHandler = (sender, args) =>
				{
					if (args.IsNew)
					{
						newDebtorAccountId = args.Data.DebtorBankAccountId;
					}
				};

			form.OnSaveDebtorAccount += newAccountHandler;

			// The handlers are removed in finally, so they are detached even if ShowDialog throws,
			// before the form is disposed.
			using (form)
			{
				try
				{
					form.StartPosition = FormStartPosition.CenterParent;
					form.ShowDialog(viewState.ParentForm);
				}
				finally
				{
					//Снимаем обработчик
					form.OnSaveDebtorAccount -= AfterSaveAccount;
					form.OnSaveDebtorAccount -= newAccountHandler;
				}
			}


			// An id that does not parse as a GUID gives null.
			if (!string.IsNullOrEmpty(newDebtorAccountId))
			{
				Guid id = Guid.Empty;
				if (Guid.TryParse(newDebtorAccountId, out id))
					return id;
			}

			return null;
		}


		#region Блок блокировки/закрытия счетов


		/// <summary>
		/// Вызывается событием сохранения/создания счета должника
		/// </summary>
		private void AfterSaveAccount(object sender, GARTARO.Data.CS.Debtor.Forms.SaveDebtorAccountArgs args)
		{
			//Создание счета
			if (args.IsNew)
			{
				// If parsing fails, id stays Guid.Empty, and the lookup then usually yields null,
				// which CheckCountForClosedAccount ignores.
				Guid id = default(Guid);
				Guid.TryParse(args.Data.DebtorBankAccountId, out id);
				//Находим реквизиты созданного счета
				var debtorAccountRow = viewState.DebtorAccountDS.DeptorAccount.FirstOrDefault(row => row.deptor_account_id == id);

				// A new account is checked for cards whatever its status.
				CheckCountForClosedAccount(debtorAccountRow);
			}
			else //Редактирование созданного счета. при этом статус его изменился и стал закрытым, или изменился его статус с закрытого на открыт/не открыт
			{
				Guid accountId = default(Guid);
				Guid.TryParse(args.Data.DebtorBankAccountId, out accountId);

				//достаем DeptorAccountDS.DeptorAccountRow
				DeptorAccountDS.DeptorAccountRow deptorAccount = viewState.DebtorAccountDS.DeptorAccount.FirstOrDefault(row => row.deptor_account_id == accountId);

				// An edited account is checked only when its status differs from the list row.
				if ((deptorAccount != null) && IsAccountChangedState(args.Data, deptorAccount))
				{
					CheckCountForClosedAccount(deptorAccount);
				}
			}
		}

		/// <summary>
		/// Определяет, изменился ли статус сохраненного счета по сравнению с записью в списке счетов.
		/// </summary>
		private bool IsAccountChangedState(GARTARO.Domain.Debtor.BankAccount.DebtorBankAccount databaseRow, DeptorAccountDS.DeptorAccountRow viewRow)
		{
			//не менялся статус счета
			if (
				((databaseRow.BankAccountStatus == "Открыт") && (!viewRow.is_close) && (!viewRow.is_blocked)) ||
				((databaseRow.BankAccountStatus == "Заблокирован") && (!viewRow.is_close) && (viewRow.is_blocked)) ||
				((databaseRow.BankAccountStatus == "Закрыт") && (viewRow.is_close) && (!viewRow.is_blocked))
				)
			{
				// For example, status "Открыт" with the row neither closed nor blocked counts as
				// unchanged; any other status string, or a row both closed and blocked, counts as
				// changed.
				return false;
			}

			return true;
		}
		/// <summary>
		/// Если к счету привязаны банковские карты должника, оповещает пользователя.
		/// </summary>
		private void CheckCountForClosedAccount(DeptorAccountDS.DeptorAccountRow debtorAccount)
		{
			// Cards are searched by the account number and the tab's debtor id, and the alert
			// appears only if at least one is found.
			if ((debtorAccount != null) && OBVEVO.Data.BO.DebtorBankCardBO.GetByAccountNumber(debtorAccount.account, viewState.DebtorId).DebtorBankCard.Any())
			{
				Alert.Info(viewState.ParentForm, "Статус банковского счета был изменен.\r\nДля изменения состояния карт, привязанных к данному счету, перейдите к списку банковских карт должника.");
			}
		}
		#endregion
	}
}
