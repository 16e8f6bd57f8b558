/*
 * Copies a family member's fields into a Dependent and back, field by field; the property names
 * match except for the spelling of sex, INN and SNILS. Both directions reuse a supplied
 * destination object or create one, so neither ever returns null, and a null source returns the
 * destination unchanged. The birth date is the only field that changes form: it becomes a short
 * date string one way and is parsed back the other way.
 */
using System;
using DataAccess2;
using OBVEVO.Domain.DebtorFamily.Dependent;

namespace Reporting2
{
    public class DependentEntityConverter : IEntityConverter<Dependent>
    {
        /// <summary> Конвертация модели FamilyMember в модель Dependent </summary>
        /// <param name="source"> Модель FamilyMember (источник) </param>
        /// <param name="dest">   Модель Dependent (приемник) </param>
        /// <returns> Модель Dependent с переданными данными </returns>
        public Dependent ConvertFrom(FamilyMember source, Dependent dest = null)
        {
            // The destination is created before the source null check, so a null source still
            // returns a fresh, empty Dependent rather than null.
            if (dest == null)
            {
                dest = new Dependent();
            }

            if (source == null)
            {
                return dest;
            }

            // A missing source Id becomes the default value of its type.
            dest.Id = source.Id.GetValueOrDefault();
            dest.IsDependent = source.IsDependent;
            dest.LastName = source.LastName;
            dest.FirstName = source.FirstName;
            dest.MiddleName = source.MiddleName;
            dest.Sex = source.IsMale;
            dest.INN = source.Inn;
            dest.SNILS = source.Snils;
            // ToShortDateString follows the current culture, so the text depends on where the code
            // runs; a missing date becomes an empty string.
            dest.BirthDate = source.BirthDate.HasValue ? source.BirthDate.Value.ToShortDateString() : string.Empty;
            dest.LivingWageType = source.LivingWageType;
            dest.NotificationReachAge = source.NotificationReachAge;
            dest.Passport = source.Passport;
            dest.Address = source.Address;
            dest.Relationship = source.Relationship;
            dest.Certificate = source.Certificate;
            dest.RequestFoundation = source.RequestFoundation;
            dest.NoPayReason = source.NoPayReason;

            return dest;
        }

        /// <summary> Конвертация модели Dependent в модель FamilyMember </summary>
        /// <param name="source"> Модель Dependent (источник) </param>
        /// <param name="dest">   Модель FamilyMember (приемник) </param>
        /// <returns> Модель FamilyMember с переданными данными </returns>
        public FamilyMember ConvertTo(Dependent source, FamilyMember dest = null)
        {
            if (dest == null)
            {
                dest = new FamilyMember();
            }

            if (source == null)
            {
                return dest;
            }

            dest.Id = source.Id;
            dest.IsDependent = source.IsDependent;
            dest.LastName = source.LastName;
            dest.FirstName = source.FirstName;
            dest.MiddleName = source.MiddleName;
            dest.IsMale = source.Sex;
            dest.Inn = source.INN;
            dest.Snils = source.SNILS;
            DateTime date;
            // TryParse also uses the current culture; on failure dest.BirthDate is left as it was,
            // so a reused destination keeps its earlier value.
            if (DateTime.TryParse(source.BirthDate, out date))
                dest.BirthDate = date;
            dest.LivingWageType = source.LivingWageType;
            dest.NotificationReachAge = source.NotificationReachAge;
            dest.Passport = source.Passport;
            dest.Address = source.Address;
            dest.Relationship = source.Relationship;
            dest.Certificate = source.Certificate;
            dest.RequestFoundation = source.RequestFoundation;
            dest.NoPayReason = source.NoPayReason;

            return dest;
        }
    }
}
