/*
 * Builds the array of Иждивенец report entries for a debtor's dependents. It gets them either by
 * querying a DebtorFamilyDAO on DB.g_Connection or by filtering the family records already held in
 * a ManagerReportPreviewDataBuffer. Both paths map each record the same way: a reason is kept only
 * when the living wage is not paid, anyone born after the optional toDate is dropped, and the
 * birth date is formatted as dd.MM.yyyy. Any exception is logged rather than thrown, and whatever
 * was collected before it is returned.
 */
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Models;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.FA;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;


namespace App.Claims
{
    internal class DependentsReportBuilder
    {

        private static readonly ILog log = LogManager.GetLogger(typeof(DependentsReportBuilder));

        /// <summary>
        /// Получить сведения об иждивенцах для отчёта из переданных данных
        /// </summary>
        /// <param name="managerProcedureRow">Процедура, по должнику которой получать сведения</param>
        /// <param name="toDate">Дата, за которую получать сведения об иждивенцах</param>
        public static Иждивенец[] GetDependents(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow, DateTime? toDate = null)
        {
            // The list is created outside the try so that entries added before a failure still
            // reach the caller.
            List<Иждивенец> иждивенцы = new List<Иждивенец>();

            try
            {
                var дб = new GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(DB.g_Connection);
                // The second argument is passed as null, so the lookup is keyed only by the
                // procedure's deptor_id.
                var dependents = дб.GetDependentsByDebtorId(managerProcedureRow.deptor_id, null);
                foreach (var sd_иждивенц in dependents)
                {
                    // Every LivingWageType other than NoPay counts as paid.
                    Boolean Прожиточный_минимум_выплачивается = sd_иждивенц.LivingWageType != LivingWageTypes.NoPay;
                    String Основание_не_выплаты_прожиточного_минимума = "";
                    // A reason is recorded only for an unpaid dependent whose NoPayReason has
                    // non-whitespace text, and it is trimmed. In every other case the field stays
                    // an empty string rather than null.
                    if (!Прожиточный_минимум_выплачивается && sd_иждивенц.NoPayReason != null && sd_иждивенц.NoPayReason.Trim() != String.Empty)
                    {
                        Основание_не_выплаты_прожиточного_минимума = sd_иждивенц.NoPayReason.Trim();
                    }

                    // A missing Passport yields a null birth date, which later becomes an empty
                    // Дата_рождения.
                    DateTime? birthDate = sd_иждивенц.Passport?.BirthDate;

                    // Skips anyone born after toDate. With toDate 01.01.2020, a birth date of
                    // 15.03.2021 is skipped, while an unknown birth date or a null toDate keeps
                    // the entry.
                    if (birthDate.HasValue && toDate.HasValue && birthDate.Value > toDate.Value) continue;

                    иждивенцы.Add(new Иждивенец
                    {
                        Дата_рождения = !birthDate.HasValue ? string.Empty : birthDate.Value.ToString("dd.MM.yyyy"),
                        Имя = StringUtils.FullName(sd_иждивенц.Firstname, sd_иждивенц.Middlename, sd_иждивенц.Lastname),
                        Прожиточный_минимум_выплачивается = Прожиточный_минимум_выплачивается,
                        Основание_не_выплаты_прожиточного_минимума = Основание_не_выплаты_прожиточного_минимума
                    });
                }
            }
            catch (Exception ex)
            {
                // The exception is only logged; the method still returns the entries gathered so
                // far.
                log.ErrorFormat("Ошибка при получении сведений об иждивенцах: {0}", ex);
            }

            return иждивенцы.ToArray();
        }

        /// <summary>
        /// Получить сведения об иждивенцах для отчёта из буфера
        /// </summary>
        /// <param name="toDate">Дата, за которую получать сведения об иждивенцах</param>
        public static Иждивенец[] GetDependentsFromBuffer(ManagerReportPreviewDataBuffer _reportBuffer, DateTime? toDate = null)
        {
            List<Иждивенец> иждивенцы = new List<Иждивенец>();

            try
            {
                // No database call is made here: the buffer's DebtorFamilies are filtered to those
                // whose IsDependentType() returns true. The loop body mirrors GetDependents, so a
                // change to the mapping has to be made in both methods.
                foreach (var sd_иждивенц in _reportBuffer.DebtorFamilies.Where(family => family.IsDependentType()))
                {
                    Boolean Прожиточный_минимум_выплачивается = sd_иждивенц.LivingWageType != LivingWageTypes.NoPay;
                    String Основание_не_выплаты_прожиточного_минимума = "";
                    if (!Прожиточный_минимум_выплачивается && sd_иждивенц.NoPayReason != null && sd_иждивенц.NoPayReason.Trim() != String.Empty)
                    {
                        Основание_не_выплаты_прожиточного_минимума = sd_иждивенц.NoPayReason.Trim();
                    }

                    DateTime? birthDate = sd_иждивенц.Passport?.BirthDate;

                    if (birthDate.HasValue && toDate.HasValue && birthDate.Value > toDate.Value) continue;

                    иждивенцы.Add(new Иждивенец
                    {
                        Дата_рождения = !birthDate.HasValue ? string.Empty : birthDate.Value.ToString("dd.MM.yyyy"),
                        Имя = StringUtils.FullName(sd_иждивенц.Firstname, sd_иждивенц.Middlename, sd_иждивенц.Lastname),
                        Прожиточный_минимум_выплачивается = Прожиточный_минимум_выплачивается,
                        Основание_не_выплаты_прожиточного_минимума = Основание_не_выплаты_прожиточного_минимума
                    });
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении сведений об иждивенцах: {0}", ex);
            }

            return иждивенцы.ToArray();
        }

    }
}
