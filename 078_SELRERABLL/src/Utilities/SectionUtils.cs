/*
 * Builds Russian header text for groups of linked records keyed by Section: a phrase for the
 * section, the number of items and a noun in the grammatical form that fits that number.
 * GetHeaderText counts the group, GetWhoIs supplies the phrase, and GetEntityName picks a triple
 * of noun forms and lets GetNumEnding choose one by count. A section with no case gives an empty
 * phrase and an empty noun.
 */
using System.Linq;
using SELRERA.Entity.Entities;

namespace SELRERA.BLL.Utilities
{
    public static class SectionUtils
    {
        public static string GetHeaderText(this IGrouping<Section, string> group)
        {

            // The count is the number of strings in the group.
            var dbquantity = group.Count();
            // For example, a LinkedProcedure group of 3 items gives "Привязан к 3 должникам:",
            // since 3 selects the second form.
            return $"{group.Key.GetWhoIs()} {dbquantity} {GetEntityName(group.Key, dbquantity)}:";
        }

        public static string GetWhoIs(this Section section)
        {
            switch (section)
            {
                case Section.LinkedProcedure: return "Привязан к";
                case Section.CreditorRegistry: return "Является конкурсным кредитором в";
                case Section.CurrentClaim: return "Является текущим кредитором в";
                case Section.LivingQuarters: return "Является участником строительства в";
                case Section.Debitors: return "Является дебитором в";
                case Section.Declarants: return "Является заявителем в";
                case Section.Newspapers: return "Указан как печатный орган в";
                case Section.Workers: return "Является работником";
                case Section.ControlPersons: return "Является контролирующим органом в";
                case Section.MailOut: return "Зарегистрировано исходящее письмо в";
                case Section.MailIn: return "Зарегистрировано входящее письмо в";
                case Section.RosReestr: return "Указан как контролирующий/уполномоченный орган Росреестр в";
                case Section.RegistryOwners: return "Является держателем реестра в";
                case Section.Ifns: return "Указан как ИФНС у";
                case Section.LawCourts: return "Указан как суд в";
                case Section.DeptorAccount: return "Используется в списке счетов";
            }

            // A section with no case returns an empty string, so the header then begins with a
            // space.
            return string.Empty;
        }

        /// <summary>
        /// Each array holds the forms for a count ending in one, ending in two to four, and for all
        /// other counts, in that order.
        /// </summary>
        public static string GetEntityName(Section section, int count)
        {
            switch (section)
            {
                case Section.LinkedProcedure: return GetNumEnding(count, new[] { "должнику", "должникам", "должникам" });
                case Section.CreditorRegistry: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.CurrentClaim: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.LivingQuarters: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.Debitors: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.Declarants: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.Newspapers: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.Workers: return GetNumEnding(count, new[] { "должника", "должников", "должников" });
                case Section.ControlPersons: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.MailOut: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.MailIn: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.RosReestr: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.RegistryOwners: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.Ifns: return GetNumEnding(count, new[] { "должника", "должников", "должников" });
                case Section.LawCourts: return GetNumEnding(count, new[] { "процедуре", "процедурах", "процедурах" });
                case Section.DeptorAccount: return GetNumEnding(count, new[] { "должника", "должников", "должников" });
            }

            return string.Empty;
        }

        /// <summary>
        /// Throws unless exactly three forms are given.
        /// </summary>
        public static string GetNumEnding(int num, string[] endingsArray)
        {
            if (endingsArray.Length != 3) throw new System.ArgumentOutOfRangeException("endingsArray", "В массиве окончаний должно быть 3 элемента");
            // Counts ending in 11 to 19, such as 12 or 112, always take the third form before the
            // last digit is checked.
            int rest = num % 100;
            if (rest >= 11 && rest <= 19)
            {
                return endingsArray[2];
            }

            rest = num % 10;
            // A last digit of 1 takes the first form, for example 21 or 101.
            if (rest == 1)
            {
                return endingsArray[0];
            }

            // A last digit of 2 to 4 takes the second form, for example 23.
            if (rest >= 2 && rest <= 4)
            {
                return endingsArray[1];
            }

            // All other counts take the third form, for example 0, 25 and negative numbers, whose
            // remainder in C# is negative.
            return endingsArray[2];
        }
    }
}
