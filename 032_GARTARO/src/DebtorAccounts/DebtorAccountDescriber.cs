/*
 * Builds the tooltip text that describes a debtor's bank accounts, using the account and
 * bank-contact datasets held by the tab context. Either the unsaved selected ids or every row of
 * the account table is passed to GenerateMultipleAccountHint. That method numbers the entries when
 * there are several and gets each entry's text from GenerateOneAccountHint. GenerateOneAccountHint
 * finds the account row, then its bank contact, then the parent bank if there is one, and joins
 * the fields that are present with commas. When there is nothing to describe, every public method
 * returns null rather than an empty string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using DataAccess;
using OBVEVO.Data;

namespace DebtorAccounts
{
	/// <summary>
	/// Подсказки по счетам должника для вкладки "главная" карточки должника
	/// </summary>
    class DebtorAccountDescriber
    {
		/// <summary>
		/// Supplies DebtorAccountDS and BankContactDS; if it is null, every per-account hint is
		/// null.
		/// </summary>
		private IDebtorAccountsTabContext viewState;

		/// <summary>
		/// Счета должника, выбранные отсюда, но не сохраненные
		/// </summary>
		public IEnumerable<Guid> SelectedDebtorAccountIds { private get; set; }

		public DebtorAccountDescriber(IDebtorAccountsTabContext viewState)
		{
			this.viewState = viewState;
		}

		/// <summary>
		/// Подсказка для выделенных счетов
		/// </summary>
		public string GetSelectedAccountsDescription()
		{
			// A selection that was never set or is empty gives null.
			if (SelectedDebtorAccountIds != null && SelectedDebtorAccountIds.Any())
			{
				IEnumerable<Guid> accountIds = SelectedDebtorAccountIds;
				return this.GenerateMultipleAccountHint(accountIds);
			}

			return null;
		}

		/// <summary>
		/// Подсказка для всех счетов
		/// </summary>
		public string GetAllAccountsDescription()
		{
			// Each level may be null, so each is checked before the table is read; an empty table
			// also gives null.
			if ((viewState != null) && (viewState.DebtorAccountDS != null)
						&& (viewState.DebtorAccountDS.DeptorAccount != null) && (viewState.DebtorAccountDS.DeptorAccount.Count > 0))
			{
				IEnumerable<Guid> accountIds = from row in viewState.DebtorAccountDS.DeptorAccount select row.deptor_account_id;
				return this.GenerateMultipleAccountHint(accountIds);
			}

			return null;
		}

		/// <summary>
		/// Генерирует подсказку для списка банковских счетов
		/// </summary>
		private string GenerateMultipleAccountHint(IEnumerable<Guid> accountIds)
		{
			// Count() enumerates the sequence, and the loop below enumerates it again.
			int totalCount = accountIds != null ? accountIds.Count() : 0;
			if (totalCount == 0)
			{
				return null;
			}
			else if (totalCount > 1)
			{
				int index = 1;
				StringBuilder sb = new StringBuilder();
				foreach (var accountId in accountIds)
				{
					// The separator goes only before the second and later entries, so entries are
					// split by one blank line with nothing trailing, e.g. "1. …", blank line, "2.
					// …".
					if (index > 1)
					{
						sb.AppendLine().AppendLine();
					}
					sb.AppendFormat("{0}. ", index);
					// A null hint appends nothing, leaving just the number, e.g. "2. ".
					sb.Append(GenerateOneAccountHint(accountId));
					index++;
				}
				return sb.ToString();
			}
			else
			{
				// A single account gets no number prefix.
				Guid accountId = accountIds.First();
				return GenerateOneAccountHint(accountId);
			}
		}

		/// <summary>
		/// Генерирует подсказку для выбранного банковского счета
		/// </summary>
		private string GenerateOneAccountHint(Guid accountId)
		{
			if (viewState == null)
				return null;

			// запись счета
			DeptorAccountDS.DeptorAccountRow accountRow = null;
			if ((viewState.DebtorAccountDS != null) && (viewState.DebtorAccountDS.DeptorAccount != null))
			{
				accountRow = viewState.DebtorAccountDS.DeptorAccount.FirstOrDefault(row => row.deptor_account_id == accountId);
			}

			// запись банка
			ContactDS.ContactRow bankAccountRow = null;
			if ((accountRow != null) && (viewState.BankContactDS != null) && (viewState.BankContactDS.Contact != null))
			{
				// The bank contact is found through the account's account_contact_id.
				bankAccountRow = viewState.BankContactDS.Contact.FirstOrDefault(g => g.contact_id == accountRow.account_contact_id);
			}

			// запись контакта банка
			ContactDS.ContactRow accountBankAccountRow = null;
			// A main_bank_id that is set and differs from the contact's own id marks a branch; its
			// parent is looked up in the same Contact table.
			if ((bankAccountRow != null) && (!bankAccountRow.Ismain_bank_idNull()) && (bankAccountRow.main_bank_id != bankAccountRow.contact_id))
			{
				accountBankAccountRow = viewState.BankContactDS.Contact.FirstOrDefault(g => g.contact_id == bankAccountRow.main_bank_id);
			}

			// если нет счета или нет банка, то подсказать нечего
			if ((accountRow == null) || (bankAccountRow == null))
				return null;

			List<string> tipLines = new List<string>();

			// For a branch the parent bank is named first and the branch second; if the parent row
			// was not found, only the single bank line is written.
			if (accountBankAccountRow != null)
			{
				tipLines.Add("Банк " + accountBankAccountRow.lastname);
				tipLines.Add("отделение банка " + bankAccountRow.lastname);
			}
			else
			{
				tipLines.Add("Банк " + bankAccountRow.lastname);
			}

			if (!string.IsNullOrEmpty(bankAccountRow.inn))
			{
				tipLines.Add("ИНН: " + bankAccountRow.inn);
			}
			if (!string.IsNullOrEmpty(bankAccountRow.ogrn))
			{
				tipLines.Add("ОГРН: " + bankAccountRow.ogrn);
			}
			if (!string.IsNullOrEmpty(bankAccountRow.firstname))
			{
				// The BIK label is filled from the contact's firstname column, and the
				// correspondent account from middlename.
				tipLines.Add("БИК: " + bankAccountRow.firstname);
			}
			if (!string.IsNullOrEmpty(bankAccountRow.middlename))
			{
				tipLines.Add("корр.счет: " + bankAccountRow.middlename);
			}
			if (!string.IsNullOrEmpty(accountRow.account))
			{
				tipLines.Add("номер счета: " + accountRow.account);
			}
			if (!accountRow.Isopen_dateNull())
			{
				tipLines.Add("дата открытия " + accountRow.open_date.ToString("dd.MM.yyyy"));
			}
			// Blocked takes precedence over closed, so at most one of these dates is shown; a
			// blocked account with no blocked date falls through to the closed check.
			if (accountRow.is_blocked && !accountRow.Isblocked_dateNull())
			{
				tipLines.Add("дата блокировки " + accountRow.blocked_date.ToString("dd.MM.yyyy"));
			}
			else if (accountRow.is_close && !accountRow.Isclose_dateNull())
			{
				tipLines.Add("дата закрытия " + accountRow.close_date.ToString("dd.MM.yyyy"));
			}
			// Types 1, 2 and 3 map to the three named purposes; a null or any other value gives
			// the "no purpose" line, so this entry is always present.
			if (!accountRow.Isaccount_typeNull() && accountRow.account_type == 1)
			{
				tipLines.Add("назначение счета: основной");
			}
			else if (!accountRow.Isaccount_typeNull() && accountRow.account_type == 2)
			{
				tipLines.Add("назначение счета: для задатков");
			}
			else if (!accountRow.Isaccount_typeNull() && accountRow.account_type == 3)
			{
				tipLines.Add("назначение счета: залоговый");
			}
			else
			{
				tipLines.Add("назначение счета: без назначения");
			}

			return string.Join(", ", tipLines);
		}
	}
}
