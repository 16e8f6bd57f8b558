/*
 * Turns the confirmed incoming transfers of a procedure's debtor-funds account into report
 * entries, each with a source text, a date string and an amount string. Two entry points share the
 * same per-row logic: one loads the account and transfers through the business-object layer by
 * procedure id, the other reads them from a preview data buffer. Transfers are taken in
 * payment-date order, and those paid after the optional action execution date are skipped.
 */
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.Reports.Income
{
	/// <summary>
	/// Помощник для хелпера XML моделей источников поступлений
	/// </summary>
	class IncomeReportBuilder
	{


        /// <summary>
        /// источник поступления XML модель атрибута
        /// </summary>
        /// <param name="manproc_id">идентификатор процедуры</param>
        /// <param name="actionExecutionDate">дата исполнения поручения</param>
        /// <returns>источник поступления XML модель атрибута</returns>
        public static GARTARO.ReportPreviewPersonal.Report.Models.Поступление[] BuildIncomes(Guid manproc_id, DateTime? actionExecutionDate = null)
		{
			//источник поступления
			List < GARTARO.ReportPreviewPersonal.Report.Models.Поступление > result_Поступление_List
				= new List < GARTARO.ReportPreviewPersonal.Report.Models.Поступление > ();

            // Only the first returned account is used when several match; with none, the result is
            // an empty array.
            OBVEVO.Data.AccountDS account = AccountBO.GetByGroupAndManprocId(manproc_id,
                GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds, null);
            if(account.Account.Count > 0)
            {
                // Ordering by a nullable date puts transfers without a payment date before dated
                // ones, since the default comparer ranks null lowest.
                var transfers = AccountTransactionBO.GetIncomesTransferIsConfirmed(manproc_id,
                    account.Account[0].account_id).AccountingAll.OrderBy(at => at.Ispayment_dateNull() ? (DateTime?)null : at.payment_date);

                foreach (var income in transfers)
                {
                    // Undated transfers are always kept, and with no actionExecutionDate nothing
                    // is filtered. The bound is inclusive, so a payment at exactly that date-time
                    // stays in.
                    if (!income.Ispayment_dateNull() && actionExecutionDate.HasValue)
                    {
                        if (income.payment_date > actionExecutionDate.Value)
                        {
                            continue;
                        }
                    }

                    // Source is the trimmed category, extended with " - payer" when a payer is
                    // present and differs from it. For example, category "Зарплата" and payer
                    // "Завод" give "Зарплата - Завод". Without a category, the source stays empty
                    // and the payer is ignored.
                    string source = string.Empty;
                    if (!income.IscategoryNull())
                    {
                        source = income.category.Trim();
                        if (!income.IspayerNull() && income.payer.Length > 0 && source != income.payer.Trim())
                        {
                            source = String.Format("{0} - {1}", source, income.payer.Trim());
                        }

                    }

                    // A missing payment date or amount yields a null field, whereas a missing
                    // category yields an empty Источник.
                    GARTARO.ReportPreviewPersonal.Report.Models.Поступление value_Поступление
                        = new GARTARO.ReportPreviewPersonal.Report.Models.Поступление
                        {
                            
                            Источник = source,
                            Дата = (!income.Ispayment_dateNull() ? (XMLModelDateHelper.GetDateString(income.payment_date)) : (null)),
                            Сумма = (!income.IsamountNull() ? (Convert.ToString(income.amount)) : (null)),
                        };

                    result_Поступление_List.Add(value_Поступление);
                }
            }           

			return result_Поступление_List.ToArray();
		}
    
        /// <summary>
        /// источник поступления XML модель атрибута
        /// </summary>
        /// <param name="dataBuffer">буфер данных</param>
        /// <param name="actionExecutionDate">дата исполнения поручения</param>
        /// <returns>источник поступления XML модель атрибута</returns>
        public static GARTARO.ReportPreviewPersonal.Report.Models.Поступление[] BuildIncomesFromBuffer(ManagerReportPreviewDataBuffer dataBuffer, DateTime? actionExecutionDate = null)
		{
			//источник поступления
			List < GARTARO.ReportPreviewPersonal.Report.Models.Поступление > result_Поступление_List
				= new List < GARTARO.ReportPreviewPersonal.Report.Models.Поступление > ();

            // Same output as BuildIncomes, using the buffer's account of the main (DebtorsFounds) group. When the
            // buffer has no such account, an empty array is returned.
            OBVEVO.Data.AccountDS.AccountRow account = dataBuffer.GetAccountByGroup(GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds);
            if (account == null)
                return result_Поступление_List.ToArray();

            // Applies the same ordering, date filter and source rules as BuildIncomes to the
            // buffer's confirmed transfers for this account.
            foreach (var income in dataBuffer.GetIncomesTransferIsConfirmed(account.account_id).OrderBy(at => at.Ispayment_dateNull() ? (DateTime?)null : at.payment_date))
            {
                if (!income.Ispayment_dateNull() && actionExecutionDate.HasValue)
                {
                    if (income.payment_date > actionExecutionDate.Value)
                    {
                        continue;
                    }
                }

                string source = string.Empty;
                if (!income.IscategoryNull())
                {
                    source = income.category.Trim();
                    if (!income.IspayerNull() && income.payer.Length > 0 && source != income.payer.Trim())
                    {
                        source = String.Format("{0} - {1}", source, income.payer.Trim());
                    }

                }

                GARTARO.ReportPreviewPersonal.Report.Models.Поступление value_Поступление
                    = new GARTARO.ReportPreviewPersonal.Report.Models.Поступление
                    {

                        Источник = source,
                        Дата = (!income.Ispayment_dateNull() ? (XMLModelDateHelper.GetDateString(income.payment_date)) : (null)),
                        Сумма = (!income.IsamountNull() ? (Convert.ToString(income.amount)) : (null)),
                    };

                result_Поступление_List.Add(value_Поступление);
            }

            return result_Поступление_List.ToArray();
		}

	}
}
