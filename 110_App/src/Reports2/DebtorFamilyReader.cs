/*
 * Turns a debtor's family members into RequestOptions records for a report, reading them from the
 * database by the procedure's PersonId or from a PersonalPropertyContext. Both overloads skip
 * anyone born after the optional report date. They fill UserName with the birth date, Host with
 * the formatted name, UseSsl with whether the member receives pay, and Password with the no-pay
 * reason. Any exception is logged, and the members built before it are still returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using OBVEVO.Domain.DebtorFamily;
using AmaCore;
using App.Core;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using Reporting2;

namespace Reports2
{
    internal class DebtorFamilyReader
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(DebtorFamilyReader));

        /// <summary>
        /// Reads the active members for procedure.PersonId. A failure before the first member
        /// yields an empty array rather than an exception.
        /// </summary>
        public static BankCards.RequestOptions[] BuildFamilyMembers(ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime? reportDate = null)
        {
            var members = new List<BankCards.RequestOptions>();
            try
            {
                var repository = new DebtorFamilyRepository(DbConnectionManager.Connection);
                foreach (DebtorFamilyModel member in repository.GetActiveByDebtor(procedure.PersonId, null))
                {
                    // The reason is kept only for members who receive no pay and have a non-blank
                    // reason, which is trimmed. Everyone else gets StringTable.NoValue().
                    var receivesPay = member.LivingWageType != LivingWageTypes.NoPay;
                    string reason = StringTable.NoValue();
                    if (!receivesPay && member.NoPayReason != null && member.NoPayReason.Trim() != string.Empty)
                        reason = member.NoPayReason.Trim();

                    var birthDate = member.Passport?.BirthDate;
                    // A member is excluded only when both the birth date and reportDate are known
                    // and the birth date is later. Missing values always keep the member.
                    if (birthDate.HasValue && reportDate.HasValue && birthDate.Value > reportDate.Value)
                        continue;

                    var options = new BankCards.RequestOptions();
                    string birthDateText;
                    // A missing birth date becomes an empty string, not NoValue.
                    if (!birthDate.HasValue) birthDateText = string.Empty;
                    else
                    {
                        birthDateText = birthDate.Value.ToString(StringTable.DateFormat());
                    }
                    options.UserName(birthDateText);
                    options.Host(TextUtils.FormatPersonName(member.Firstname, member.Middlename, member.Lastname));
                    options.UseSsl(receivesPay);
                    options.Password(reason);
                    members.Add(options);
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.FamilyMembersError(), ex);
            }

            return members.ToArray();
        }

        /// <summary>
        /// Uses only context members whose IsDependentType is true, and then builds each record
        /// exactly as the procedure overload does.
        /// </summary>
        public static BankCards.RequestOptions[] BuildFamilyMembers(PersonalPropertyContext context, DateTime? reportDate = null)
        {
            var members = new List<BankCards.RequestOptions>();
            try
            {
                foreach (var member in context.DebtorFamilyMembers().Where(candidate => candidate.IsDependentType()))
                {
                    var receivesPay = member.LivingWageType != LivingWageTypes.NoPay;
                    string reason = StringTable.NoValue();
                    if (!receivesPay && member.NoPayReason != null && member.NoPayReason.Trim() != string.Empty)
                        reason = member.NoPayReason.Trim();

                    var birthDate = member.Passport?.BirthDate;
                    if (birthDate.HasValue && reportDate.HasValue && birthDate.Value > reportDate.Value)
                        continue;

                    var options = new BankCards.RequestOptions();
                    string birthDateText;
                    if (!birthDate.HasValue) birthDateText = string.Empty;
                    else
                    {
                        birthDateText = birthDate.Value.ToString(StringTable.DateFormat());
                    }
                    options.UserName(birthDateText);
                    options.Host(TextUtils.FormatPersonName(member.Firstname, member.Middlename, member.Lastname));
                    options.UseSsl(receivesPay);
                    options.Password(reason);
                    members.Add(options);
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.FamilyMembersError(), ex);
            }

            return members.ToArray();
        }
    }
}
