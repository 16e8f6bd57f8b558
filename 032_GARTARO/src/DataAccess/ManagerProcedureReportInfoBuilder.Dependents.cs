/*
 * Builds the dependents list for the debtor of a manager procedure. Each family member returned by
 * DebtorFamilyDAO.GetDependentsByDebtorId becomes an Иждивенец with a birth date, a full name, a
 * living-wage flag and a reason for non-payment. Any exception is logged and not rethrown, so
 * callers receive the entries gathered up to that point, possibly an empty array, instead of an
 * error.
 */
using System;
using System.Collections.Generic;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using log4net;

namespace DataAccess
{
    class DependentsReport
    {
        public static Иждивенец[] GetDependents(ManagerProcedureDS.ManagerProcedureRow mainRow)
        {
            var dependents = new List<Иждивенец>();

            try
            {
                var debtorRepository = new DebtorFamilyDAO(DB.g_Connection);
                var familyItems = debtorRepository.GetDependentsByDebtorId(mainRow.deptor_id);

                // If this lookup finds no Deptor row or its JSON fails to parse, the exception
                // goes to the catch before any dependent is added.
                var debtor = JsonConvert.DeserializeObject<DebtorPhysicalModel>(DeptorBO.GetById(mainRow.deptor_id).Deptor[0].json);

                foreach (var familyItem in familyItems)
                {
                    // The flag is true for every wage type except NoPay. The reason is filled only
                    // when the wage is not paid and the trimmed NoPayReason is not blank;
                    // otherwise it stays "".
                    var lspim = familyItem.LivingWageType != LivingWageTypes.NoPay;
                    var reasonLspim = "";
                    if (!lspim && familyItem.NoPayReason != null && familyItem.NoPayReason.Trim() != string.Empty)
                    {
                        reasonLspim = familyItem.NoPayReason.Trim();
                    }

                    // The birth date is written as "dd.MM.yyyy". It is "" when the passport or its
                    // birth date is missing.
                    dependents.Add(new Иждивенец
                    {
                        Дата_рождения = familyItem.Passport?.BirthDate?.ToString("dd.MM.yyyy") ?? string.Empty,
                        Имя = StringUtils.FullName(familyItem.Firstname, familyItem.Middlename, familyItem.Lastname),
                        Прожиточный_минимум_выплачивается = lspim,
                        Основание_не_выплаты_прожиточного_минимума = reasonLspim
                    });
                }
            }
            catch (Exception e)
            {
                // The full exception is written to the log, and the method falls through to return
                // whatever was collected.
                _logger.ErrorFormat("Ошибка при получении сведений об иждивенцах: {0}", e);
            }

            return dependents.ToArray();
        }
        private static readonly ILog _logger = LogManager.GetLogger(typeof(DependentsReport));
    }
}
