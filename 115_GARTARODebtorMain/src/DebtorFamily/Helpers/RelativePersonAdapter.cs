/*
 * Copies person data both ways between Dependent and RelativePersonModel, filling the target
 * passed in or a new one. A null source returns that target unchanged. Passport, address,
 * certificate and request foundation are assigned as whole objects; only the id and the birth date
 * change form.
 */
using OBVEVO.Domain.DebtorFamily.Dependent;
using GARTARO.Debtor.Seed.Interfaces;
using GARTARO.Debtor.Seed.Model;
using System;

namespace GARTARO.Debtor.Main.DebtorFamily.Helpers
{
    public class RelativePersonAdapter : IRelativePersonAdapter<Dependent>
    {
        /// <summary>
        /// When toModel is given, the fields assigned below are overwritten and its other fields
        /// keep their values.
        /// </summary>
        public Dependent MapFromRelativePerson(RelativePersonModel fromModel, Dependent toModel = null)
        {
            if (toModel == null)
                toModel = new Dependent();
            if (fromModel == null)
                return toModel;
            // A missing id becomes Guid.Empty.
            toModel.Id = fromModel.Id.GetValueOrDefault();
            toModel.IsDependent = fromModel.IsDependent;
            toModel.LastName = fromModel.LastName;
            toModel.FirstName = fromModel.FirstName;
            toModel.MiddleName = fromModel.MiddleName;
            toModel.Sex = fromModel.Sex;
            toModel.INN = fromModel.INN;
            toModel.SNILS = fromModel.SNILS;
            // The birth date becomes a current-culture short date string, or empty text when
            // absent.
            toModel.BirthDate = fromModel.BirthDate.HasValue ? fromModel.BirthDate.Value.ToShortDateString() : string.Empty;
            toModel.LivingWageType = fromModel.LivingWageType;
            toModel.NotificationReachAge = fromModel.NotificationReachAge;
            toModel.Passport = fromModel.Passport;
            toModel.Address = fromModel.Address;
            toModel.Relationship = fromModel.Relationship;
            toModel.Certificate = fromModel.Certificate;
            toModel.RequestFoundation = fromModel.RequestFoundation;
            toModel.NoPayReason = fromModel.NoPayReason;
            return toModel;
        }

        public RelativePersonModel MapToRelativePerson(Dependent fromModel, RelativePersonModel toModel = null)
        {
            if (toModel == null)
                toModel = new RelativePersonModel();
            if (fromModel == null)
                return toModel;
            toModel.Id = fromModel.Id;
            toModel.IsDependent = fromModel.IsDependent;
            toModel.LastName = fromModel.LastName;
            toModel.FirstName = fromModel.FirstName;
            toModel.MiddleName = fromModel.MiddleName;
            toModel.Sex = fromModel.Sex;
            toModel.INN = fromModel.INN;
            toModel.SNILS = fromModel.SNILS;
            // Parsing uses the current culture, so text written by MapFromRelativePerson under the
            // same culture reads back; on failure BirthDate keeps the target's previous value.
            var dateTime = new DateTime();
            if (DateTime.TryParse(fromModel.BirthDate, out dateTime))
                toModel.BirthDate = dateTime;
            toModel.LivingWageType = fromModel.LivingWageType;
            toModel.NotificationReachAge = fromModel.NotificationReachAge;
            toModel.Passport = fromModel.Passport;
            toModel.Address = fromModel.Address;
            toModel.Relationship = fromModel.Relationship;
            toModel.Certificate = fromModel.Certificate;
            toModel.RequestFoundation = fromModel.RequestFoundation;
            toModel.NoPayReason = fromModel.NoPayReason;
            return toModel;
        }
    }
}
