/*
 * Collects the debtor's active family members for the report, one entry per member with birth
 * date, formatted name, whether the living wage is paid and, if not, the reason. Any exception
 * while loading or mapping is logged, and the entries gathered so far are returned, so a failure
 * yields a partial or empty array instead of an error reaching the caller.
 */
using AmaCore;
using App.Data4;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using CreditorRegistry;
using DataAccess;
using log4net;
using Newtonsoft.Json;
using Reporting2;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.DebtorFamily;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Сведения об иждивенцах
    /// </summary>
    class DebtorDependentsData
    {
        /// <summary>
        /// Логгер текущего класса
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(DebtorDependentsData));

        /// <summary>
        /// Перечень иждивенцев
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства</param>
        /// <returns>Сведения об иждивенцах</returns>
        public static Иждивенец[] Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            var dependentList = new List<Иждивенец>();

            try
            {
                IList<DebtorFamilyModel> dependents = new DebtorFamilyRepository(DbConnectionManager.Connection).GetActiveByDebtor(manProcRow.Debtor, null);
                // A missing debtor row or JSON that cannot be read throws here, before any member
                // is added, which leaves the result empty.
                DebtorPhysicalModel debtor = JsonConvert.DeserializeObject<DebtorPhysicalModel>(DebtorRepository.LoadDebtorDefault(manProcRow.Debtor).Debtor[0].FormatedJson);

                foreach (DebtorFamilyModel member in dependents)
                {
                    // Only LivingWageType NoPay counts as unpaid; every other type is reported as
                    // paid.
                    bool payed = !(member.LivingWageType == LivingWageTypes.NoPay);

                    // The reason is kept only for an unpaid member, and only when it is non-empty
                    // after trimming; otherwise the field is an empty string.
                    string cause = "";
                    if (!payed)
                        if (member.NoPayReason != null)
                            if (member.NoPayReason.Trim() != string.Empty)
                                cause = member.NoPayReason.Trim();

                    // The birth date prints as dd.MM.yyyy, or as an empty string when the passport
                    // or its date is missing.
                    dependentList.Add(new Иждивенец
                    {
                        Дата_рождения = member.Passport != null && member.Passport.BirthDate != null ? ((DateTime)member.Passport.BirthDate).ToString("dd.MM.yyyy") : string.Empty,
                        Имя = TextUtils.FormatPersonName(member.Firstname, member.Middlename, member.Lastname),
                        Прожиточный_минимум_выплачивается = payed,
                        Основание_не_выплаты_прожиточного_минимума = cause

                    });
                }
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при получении сведений об иждивенцах: {0}", exc);
            }
            return dependentList.ToArray();
        }
    }
}
