/*
 * Builds a notification text listing dependents who have reached a notification age.
 * BuildNotification keeps dependent-type family members, and CollectDependents sorts the eligible
 * ones into an age-18 list and an age-23 list. BuildMessage then picks a string-table template by
 * which lists are non-empty and how many names they hold, each followed by the same footer. The
 * result is null when no dependent qualifies.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using log4net;
using OBVEVO.Domain.DebtorFamily;
using System.Data;
using AmaCore;
using App.Resources;

namespace App.Audit
{
    public class DependentNotificationBuilder
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(DependentNotificationBuilder));

        public string BuildNotification(IEnumerable<DebtorFamilyModel> dependents)
        {
            dependents = dependents.Where(x => x.IsDependentType());
            // mallDependent receives the age-18 names and halfDependent the age-23 names; the
            // living-wage type only decides eligibility.
            List<string> mallDependent = new List<string>();
            List<string> halfDependent = new List<string>();
            CollectDependents(mallDependent, halfDependent, dependents);
            return BuildMessage(mallDependent, halfDependent);
        }
        private void CollectDependents(List<string> mallDependent, List<string> halfDependent, IEnumerable<DebtorFamilyModel> dependents)
        {
            if (dependents == null || !dependents.Any())
            {
                return;
            }
            var mall = LivingWageTypes.Full;
            var half = LivingWageTypes.Half;
            var age18 = NotificationReachAge.Age18;
            var age23 = NotificationReachAge.Age23;
            var noNotify = NotificationReachAge.NoNotify;
            foreach (var item in dependents)
            {
                // Only Full or Half living-wage dependents can be notified.
                if (item.LivingWageType != mall && item.LivingWageType != half)
                {
                    continue;
                }

                // A NoNotify setting, a missing passport or a missing birth date skips the
                // dependent, since the age is taken from the passport.
                if (item.ReachAgeNotify == noNotify || item.Passport == null)
                {
                    continue;
                }
                var birth = item.Passport.BirthDate;
                if (!birth.HasValue)
                {
                    continue;
                }
                // Age is counted in whole years as of the current local date.
                var age = GetAge(birth.Value, DateTime.Now);
                if (age < 18)
                {
                    continue;
                }
                // The Age18 check comes first and needs only age 18 or more; an Age23 dependent
                // must be at least 23, so one aged 20 with Age23 is skipped, and any other notify
                // value adds nothing.
                if (age >= 18 && item.ReachAgeNotify == age18)
                {
                    mallDependent.Add(TextUtils.FormatPersonName(item.Firstname, item.Middlename, item.Lastname));
                    continue;
                }
                if (age >= 23 && item.ReachAgeNotify == age23)
                {
                    halfDependent.Add(TextUtils.FormatPersonName(item.Firstname, item.Middlename, item.Lastname));
                    continue;
                }
            }
        }
        private string BuildMessage(List<string> age18Dependent, List<string> age23Dependent)
        {
            var any18Dependent = age18Dependent.Any();
            var a23Dependent = age23Dependent.Any();
            // When both lists have names, the age-23 names are appended to the passed age-18 list
            // and a single mixed template is used.
            if (any18Dependent && a23Dependent)
            {
                age18Dependent.AddRange(age23Dependent);
                return BuildMixedMessage(age18Dependent);
            }
            // One name uses the singular template, while several names use the plural one, joined
            // by the string-table separator.
            if (any18Dependent && !a23Dependent)
            {
                if (age18Dependent.Count == 1)
                {
                    return BuildAge18Message(age18Dependent[0]);
                }
                return BuildAge18Message(age18Dependent);
            }
            if (!any18Dependent && a23Dependent)
            {
                if (age23Dependent.Count == 1)
                {
                    return BuildAge23Message(age23Dependent[0]);
                }
                return BuildAge23Message(age23Dependent);
            }
            // Reached only when both lists are empty.
            return null;
        }
        private string BuildAge18Message(string fio)
        {
            StringBuilder sb = new StringBuilder();
            // Each message is the formatted name line, a line break, one blank line, then the
            // footer.
            sb.AppendFormat(StringTable.cgs(), fio)
                .AppendLine()
                .AppendLine();
            sb.Append(BuildFooter());
            return sb.ToString();
        }
        private string BuildAge18Message(IEnumerable<string> fIOList)
        {
            StringBuilder sb = new StringBuilder();
            string fio = string.Join(StringTable.LocalText487(), fIOList);
            sb.AppendFormat(StringTable.cgT(), fio)
                .AppendLine()
                .AppendLine();
            sb.Append(BuildFooter());
            return sb.ToString();
        }
        private string BuildAge23Message(string fio)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat(StringTable.cgt(), fio)
                .AppendLine()
                .AppendLine();
            sb.Append(BuildFooter());
            return sb.ToString();
        }
        private string BuildAge23Message(IEnumerable<string> fIOList)
        {
            StringBuilder sb = new StringBuilder();
            string fio = string.Join(StringTable.LocalText487(), fIOList);
            sb.AppendFormat(StringTable.cgU(), fio)
                .AppendLine()
                .AppendLine();
            sb.Append(BuildFooter());
            return sb.ToString();
        }
        private string BuildMixedMessage(IEnumerable<string> fIOList)
        {
            StringBuilder sb = new StringBuilder();
            string fio = string.Join(StringTable.LocalText487(), fIOList);
            sb.AppendFormat(StringTable.cgu(), fio)
                .AppendLine()
                .AppendLine();
            sb.Append(BuildFooter());
            return sb.ToString();
        }
        private string BuildFooter()
        {
            var sb = new StringBuilder();
            // The footer is two string-table texts concatenated with no separator between them.
            sb.Append(StringTable.cgV());
            sb.Append(StringTable.cgv());
            return sb.ToString();
        }
        /// <summary>
        /// Получает возраст полных лет на момент времени
        /// </summary>
        /// <param name="birthDate">День рождения</param>
        /// <param name="now">Момент времени</param>
        /// <returns></returns>
        private static int GetAge(DateTime birthDate, DateTime now)
        {
            var bday = birthDate.Date;
            var cdt = now.Date;
            // Starts from the difference in years and subtracts one if this year's birthday is
            // still ahead: someone whose birthday is tomorrow gets the difference minus one, while
            // on the birthday itself total is 0 and the full difference is returned.
            var age = cdt.Year - bday.Year;
            // For a 29 February birthday AddYears gives 28 February in a non-leap year, so the
            // year is counted from that day.
            var addMonth = bday.AddYears(age);
            var total = (addMonth - cdt).TotalDays;
            if (total <= 0)
            {
                return age;
            }
            return age - 1;
        }
    }
}
