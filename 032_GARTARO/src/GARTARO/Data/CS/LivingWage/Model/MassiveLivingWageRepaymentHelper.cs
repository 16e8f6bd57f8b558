/*
 * Builds the living-wage payment summary for one debtor row. It combines the debtor's own amount,
 * chosen by employment status, with amounts for dependents, and can add the receiver's payment
 * details. GetDebtorLivingWageInfo calls FillReceiverData when fillReceiver is set.
 * FillReceiverData reads the transfer kind and the stored requisites JSON from the row. For the
 * PermissonFund kind it builds the bank details from the debtor's account and bank contact records
 * instead of the JSON. Dependents are loaded through DebtorFamilyDAO on the shared
 * DB.g_Connection.
 */
using System;
using System.Linq;
using OBVEVO.Data;
using OBVEVO.Common;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.DebtorFamily;
using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.LivingWage.Model
{
	public static class MassiveLivingWageRepaymentHelper
	{
		/// <summary>
		/// Region comes from region2 when the row asks for the actual region, otherwise from
		/// region1.
		/// </summary>
		public static DebtorLivingWageInfo GetDebtorLivingWageInfo(this DeptorDS.DeptorRow deptorRow, Guid manprocId, decimal infantSum, decimal pensionerSum, decimal employeeSum, bool fillReceiver = false)
		{
			DebtorLivingWageInfo debtorLivingWageInfo = new DebtorLivingWageInfo
			{
				DebtorId = deptorRow.deptor_id.ToString(),
				ManProcId = manprocId.ToString(),
				DebtorName = deptorRow.name,
				IsConfirmed = deptorRow.is_confirmed_living_wage,
				Region = (deptorRow.use_fact_region_for_living_wage ? deptorRow.region2 : deptorRow.region1)
			};
			// The pensioner check runs after the employable check, so a row with both flags ends
			// up Pensioner. A row with neither flag gets no debtor sum from the switch.
			if (deptorRow.is_employable)
			{
				debtorLivingWageInfo.EmployeeStatus = EmployeeStatus.Employable;
			}
			if (deptorRow.is_pensioner)
			{
				debtorLivingWageInfo.EmployeeStatus = EmployeeStatus.Pensioner;
			}
			switch (debtorLivingWageInfo.EmployeeStatus)
			{
			case EmployeeStatus.Employable:
				debtorLivingWageInfo.DebtorLivingWageSum = employeeSum;
				break;
			case EmployeeStatus.Pensioner:
				debtorLivingWageInfo.DebtorLivingWageSum = pensionerSum;
				break;
			}
			if (fillReceiver)
			{
				debtorLivingWageInfo.ReceivingPaymentsInfo = new PaymentReceiverTabInfo();
				FillReceiverData(debtorLivingWageInfo.ReceivingPaymentsInfo, deptorRow);
			}
			// Dependents are loaded only when the json column is non-null and non-empty; otherwise
			// DependentLivingWageSum is left as it is.
			if (!deptorRow.IsjsonNull() && !string.IsNullOrEmpty(deptorRow.json))
			{
				DebtorFamilyDAO debtorFamilyDAO = new DebtorFamilyDAO(DB.g_Connection);
				DebtorFamilyDAO debtorFamilyDAO2 = debtorFamilyDAO;
				// Each Full dependent adds infantSum and each Half dependent adds half of it. With
				// infantSum 12000, two Full dependents and one Half give 12000 + 12000 + 6000 =
				// 30000.
				foreach (DebtorFamilyModel item in debtorFamilyDAO2.GetDependentsByDebtorId(deptorRow.deptor_id, null))
				{
					if (item.LivingWageType == LivingWageTypes.Full)
					{
						debtorLivingWageInfo.DependentLivingWageSum += infantSum;
					}
					if (item.LivingWageType == LivingWageTypes.Half)
					{
						debtorLivingWageInfo.DependentLivingWageSum += infantSum / 2m;
					}
				}
			}
			// An employable debtor with employeeSum 15000 and the dependents above gets PaymentSum
			// 45000.
			debtorLivingWageInfo.PaymentSum = debtorLivingWageInfo.DependentLivingWageSum + debtorLivingWageInfo.DebtorLivingWageSum;
			return debtorLivingWageInfo;
		}

		/// <summary>
		/// Fills the given object and returns it. TransferKind, IsReceive and AccountGroup are
		/// copied every time. The name and bank fields are set only when living_wage_requisites is
		/// non-empty.
		/// </summary>
		public static PaymentReceiverTabInfo FillReceiverData(this PaymentReceiverTabInfo paymentReceiver, DeptorDS.DeptorRow deptorRow)
		{
			paymentReceiver.TransferKind = (TransferKindEnum)deptorRow.transfer_living_wage_kind;
			paymentReceiver.IsReceive = deptorRow.is_receive_living_wage;
			paymentReceiver.AccountGroup = (int)deptorRow.living_wage_account_group;
			if (!deptorRow.Isliving_wage_contact_idNull())
			{
				paymentReceiver.Id = deptorRow.living_wage_contact_id.ToString();
			}
			if (!string.IsNullOrEmpty(deptorRow.living_wage_requisites))
			{
				PaymentReceiver paymentReceiver2 = JsonConvert.DeserializeObject<PaymentReceiver>(deptorRow.living_wage_requisites);
				// For CashForDebtor and PermissonFund the receiver is the debtor, named from the
				// row with a null middle name left out. Other kinds take the name stored in the
				// JSON.
				if (paymentReceiver.TransferKind == TransferKindEnum.CashForDebtor || paymentReceiver.TransferKind == TransferKindEnum.PermissonFund)
				{
					paymentReceiver.Name = StringUtils.FullName(deptorRow.first_name, deptorRow.Ismiddle_nameNull() ? null : deptorRow.middle_name, deptorRow.last_name);
				}
				else
				{
					paymentReceiver.Name = paymentReceiver2.Name;
				}
				// For PermissonFund the bank data comes from the debtor's first account of type 1
				// and that account's bank contact, not from the JSON.
				if (paymentReceiver.TransferKind == TransferKindEnum.PermissonFund)
				{
					paymentReceiver.NameDeclension = DebtorDeclension.GetFullNameDeclension(deptorRow);
					DeptorAccountDS.DeptorAccountRow deptorAccountRow = DeptorAccountBO.GetByDeptorIdAndAccountType(deptorRow.deptor_id, 1).DeptorAccount.FirstOrDefault();
					if (deptorAccountRow != null)
					{
						ContactDS.ContactRow contactRow = ContactBO.GetById(deptorAccountRow.account_contact_id, null, null).Contact.FirstOrDefault();
						if (contactRow != null)
						{
							// A contact with no main bank id, or one pointing to itself, is
							// treated as the main bank. Otherwise it is a branch: BIK comes from
							// the branch, and the main bank is loaded by main_bank_id.
							if (contactRow.Ismain_bank_idNull() || contactRow.main_bank_id == contactRow.contact_id)
							{
								paymentReceiver.MainBank = DebtorAccountHelper.ConstructBankModel(contactRow);
								paymentReceiver.BIK = paymentReceiver.MainBank.BIK;
							}
							else
							{
								paymentReceiver.BranchBank = DebtorAccountHelper.ConstructBankModel(contactRow);
								paymentReceiver.BIK = paymentReceiver.BranchBank.BIK;
								ContactDS.ContactRow contactRow2 = ContactBO.GetById(contactRow.main_bank_id, null, null).Contact.FirstOrDefault();
								if (contactRow2 != null)
								{
									paymentReceiver.MainBank = DebtorAccountHelper.ConstructBankModel(contactRow2);
								}
							}
						}
						// INN is taken from the account row's bank_inn, or is empty when that
						// column is null. Address is built only when the bank contact was found.
						paymentReceiver.INN = (deptorAccountRow.Isbank_innNull() ? string.Empty : deptorAccountRow.bank_inn);
						paymentReceiver.OGRN = paymentReceiver.MainBank.OGRN;
						paymentReceiver.Address = contactRow == null ? null : StringUtils.Address(deptorAccountRow.bank_post_index, deptorAccountRow.bank_region1, deptorAccountRow.bank_city, deptorAccountRow.bank_a_address, StringUtils.AddressForm.City);
						paymentReceiver.AccountNumber = deptorAccountRow.account;
					}
				}
				else
				{
					// Every other transfer kind copies the bank fields straight from the
					// deserialized requisites.
					paymentReceiver.MainBank = paymentReceiver2.MainBank;
					paymentReceiver.BranchBank = paymentReceiver2.BranchBank;
					paymentReceiver.INN = paymentReceiver2.INN;
					paymentReceiver.OGRN = paymentReceiver2.OGRN;
					paymentReceiver.Address = paymentReceiver2.Address;
					paymentReceiver.BIK = paymentReceiver2.BIK;
					paymentReceiver.AccountNumber = paymentReceiver2.AccountNumber;
				}
			}
			return paymentReceiver;
		}
	}
}
