/*
 * Lists the incoming payments recorded on the debtor-funds account of a procedure, optionally cut
 * off at a report date. Only the first account of that group is read. Its entries are sorted by
 * UpdatedAt, with undated entries first, since a null sorts before any date. Each entry becomes
 * one Поступление with source, date and amount text, and with no account the result is an empty
 * array.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Domain;
using App.Mail.Tracking;
using AppointmentSync;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class MainBankAccountIncomeData
    {
        public static Поступление[] Collect(Guid manProcId, DateTime? dateReport = null)
        {
            var incomesDataList = new List<Поступление>();

            //Основные поступления
            var baRow = AccountRepository.LoadAccountDataByGroup(manProcId, AccountingGroupsEnum.DebtorsFounds, null);

            if (baRow.Accounts.Count > 0)
            {
                var rows = AccountRepository2.LoadRowsForOwner(manProcId, baRow.Accounts[0].Id).Entries.OrderBy(x => x.IsUpdatedAtNull() ? (DateTime?)null : x.UpdatedAt);
                foreach (var row in rows)
                {
                    // An entry is skipped only when both its date and dateReport are present and
                    // the entry date is later. Undated entries are always kept, and with a null
                    // dateReport every entry is kept.
                    if (!row.IsUpdatedAtNull() && dateReport != null && row.UpdatedAt > dateReport) continue;
                    //источник
                    string source = string.Empty;
                    // The source is the trimmed Description, with the trimmed Title appended after
                    // " - " when it is non-empty and different. For example, Description " Rent "
                    // and Title "May" give "Rent - May". Without a Description the source stays
                    // empty, even if Title is set.
                    if (!row.IsDescriptionNull())
                    {
                        source = row.Description.Trim();
                        if (!row.IsTitleNull() && row.Title.Length > 0 && source != row.Title.Trim())
                        {
                            source = string.Format("{0} - {1}", source, row.Title.Trim());
                        }
                    }
                    // The amount text comes from UnitPrice but is filled only when Weight is not
                    // null. Convert.ToString formats it under the current culture.
                    var item = new Поступление
                    {
                        Источник = source,
                        Дата = !row.IsUpdatedAtNull() ? DateFormatter.FormatDate(row.UpdatedAt) : null,
                        Сумма = !row.IsWeightNull() ? Convert.ToString(row.UnitPrice) : null
                    };

                    incomesDataList.Add(item);
                }
            }

            return incomesDataList.ToArray();
        }
    }
}
