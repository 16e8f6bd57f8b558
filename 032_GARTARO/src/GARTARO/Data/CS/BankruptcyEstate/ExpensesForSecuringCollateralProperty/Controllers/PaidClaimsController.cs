/*
 * Builds the input for the claim-payment dialog and shows that dialog modally.
 * GetForClaimPaidInfoModel fills a ForClaimPaidInfoModel with the sum, the earliest allowed date,
 * the current time as the payment date, and the procedure's eligible debtor accounts.
 * OpenFormFormPaidClaims then hands that model to FormPaidClaims. Accounts come from
 * DeptorAccountBO, are filtered to types 1 and 3, and are each labelled with their contact's name
 * by GetAccountInfo. On OK a statistics record is sent and the dialog's edited model is returned;
 * otherwise the caller gets null.
 */
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Forms;
using GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models;
using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers
{
    public class PaidClaimsController
    {
        /// <summary>
        /// Returns null whenever the dialog closes with any result other than OK, so callers treat
        /// null as cancellation. The using block disposes the form only after its result has been
        /// read.
        /// </summary>
        public static ForClaimPaidInfoModel OpenFormFormPaidClaims(ForClaimPaidInfoModel forClaimPaidInfo,
            Guid manProcId, string licenseId, DateTime maxSupportDate, IDebtorAccountBridge debtorAccountBridge,
            Guid debtorId, 
            Guid userId, IWin32Window owner = null)
        {
            using (FormPaidClaims frm = new FormPaidClaims(forClaimPaidInfo, manProcId, licenseId, maxSupportDate, debtorAccountBridge, debtorId, userId))
            {
                if (frm.ShowDialog(owner) == DialogResult.OK)
                {
                    // Statistics are sent only for a confirmed dialog, just before the edited
                    // model is returned.
                    Interop.Datamart.DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, Interop.Datamart.DMStatisticSections.dmsBankruptcyEstateExpensesForSecuringCollateralProperty);
                    return frm.GetForClaimPaidInfo;
                }
            }

            return null;
        }

        private static List<AccountInfoModel> GetAccountInfoList(Guid manProcId)
        {
            List<AccountInfoModel> accountInfoList = new List<AccountInfoModel>();

            var debtorAccountDS = DeptorAccountBO.GetByManprocId(manProcId);
            foreach (OBVEVO.Data.DeptorAccountDS.DeptorAccountRow debtorAccountRow in debtorAccountDS.DeptorAccount)
            {
                // Only accounts of type 3 or 1 are offered. GetAccountInfo treats type 3 as the
                // collateral account and the remaining type 1 as the main one.
                if (debtorAccountRow.account_type == 3 || debtorAccountRow.account_type == 1)
                {
                    // Takes the first contact row for the account's contact id. The name falls
                    // back from short name to last name and stays empty if both are null.
                    var contact = ContactBO.GetById(debtorAccountRow.account_contact_id).Contact[0];

                    string contactName = string.Empty;
                    if (!contact.IsshortnameNull())
                        contactName = contact.shortname;
                    else if (!contact.IslastnameNull())
                        contactName = contact.lastname;

                    var item = GetAccountInfo(debtorAccountRow, contactName);
                    accountInfoList.Add(item);
                }
            }

            return accountInfoList;
        }

        public static ForClaimPaidInfoModel GetForClaimPaidInfoModel(Guid manProcId, decimal sumToPaid, DateTime minDatePaid)
        {
            // Defaults: the payment date is now, the confirmation status is the unconfirmed text,
            // no outcome record is requested and no account is preselected.
            return new ForClaimPaidInfoModel
            {
                SumToPaid = sumToPaid,
                MinDatePaid = minDatePaid,
                DatePaid = DateTime.Now,
                IsComfirmed = "неподтвержденные",
                IsCreateRecordOutcome = false,
                ListAccount = GetAccountInfoList(manProcId),
                SelectedAccountId = string.Empty
            };
        }

        public static AccountInfoModel GetAccountInfo(OBVEVO.Data.DeptorAccountDS.DeptorAccountRow debtorAccountRow, string contactName)
        {
            AccountInfoModel accountInfoModel = new AccountInfoModel
            {
                IsMortgage = debtorAccountRow.account_type == 3,
                Id = debtorAccountRow.deptor_account_id
            };

            // For example, contact "Bank", account "123" and type 3 give "Bank 123 (Залоговый)";
            // type 1 gives "Bank 123 (Основной)".
            accountInfoModel.Info = string.Format("{0} {1} {2}", contactName, debtorAccountRow.account, accountInfoModel.IsMortgage ? "(Залоговый)" : "(Основной)");

            return accountInfoModel;
        }
    }
}
