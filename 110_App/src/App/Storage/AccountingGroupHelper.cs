/*
 * Builds accounting-group rows in an AccountDataSet. CreateGroup adds one account for a group plus
 * one opening transaction linked to it, and GroupName supplies the display name stored on that
 * account.
 */
using System;
using GARTARO.Domain;
using App.Resources;
using AppointmentSync;
using DataSync;

namespace App.Storage
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class AccountingGroupHelper
	{


		public AccountingGroupHelper()
		{
		}

		/// <summary>
		/// Only adds rows to the passed data set and does not save them. The account is active for
		/// every group whose numeric value is not zero, flagged as debtor funds only for
		/// DebtorsFounds, and ordered by the group's numeric value. The transaction links to it
		/// through the newly generated AccountId.
		/// </summary>
		public static void CreateGroup(AccountDataSet accounts, Guid ownerId, AccountingGroupsEnum group)
		{
			AccountDataSet.AccountRow account = AccountRepository.NewAccountRow(accounts);
			account.AccountId = System.Guid.NewGuid();
			account.Name = ownerId;
			account.Active = (int)group != 0;
			account.IsDebtorFunds = group == AccountingGroupsEnum.DebtorsFounds;
			account.Email = AccountingGroupHelper.GroupName(group);
			account.SortOrder = (int)group;
			account.IsChecked = true;
			accounts.Accounts.Add(account);
			AccountDataSet.TransactionRow transaction = AccountRepository2.NewEntry(accounts);
			transaction.TransactionId = System.Guid.NewGuid();
			transaction.AccountId = account.AccountId;
			transaction.Fee = decimal.Zero;
			transaction.Amount = 5;
			transaction.Date = System.DateTime.Now;
			transaction.CreatedAt = System.DateTime.Now;
			transaction.ModifiedAt = System.DateTime.Now;
			accounts.Transactions.Add(transaction);
		}

		/// <summary>
		/// Groups outside the five listed cases map to an empty string.
		/// </summary>
		public static string GroupName(AccountingGroupsEnum group)
		{
			AccountingGroupsEnum selectedGroup = group;
			string result;
			switch (selectedGroup)
			{
			case AccountingGroupsEnum.OwnFoundsAU:
				result = StringTable.OwnFundsGroupName();
				break;
			case AccountingGroupsEnum.DebtorsFounds:
				result = StringTable.DebtorFundsGroupName();
				break;
			case AccountingGroupsEnum.Cashbox:
				result = StringTable.CashboxGroupName();
				break;
			case AccountingGroupsEnum.Mortgage:
				result = StringTable.MortgageGroupName();
				break;
			case AccountingGroupsEnum.Makings:
				result = StringTable.DepositsGroupName();
				break;
			default:
				result = string.Empty;
				break;
			}
			return result;
		}
	}
}
