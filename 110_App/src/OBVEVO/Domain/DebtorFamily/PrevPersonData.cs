/*
 * Holds a person's earlier name parts and passport, and Clone produces a copy that does not share
 * its passport object with the original.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.DebtorFamily
{
    public class PrevPersonData
    {
        public PrevPersonData Clone()
        {
            // Strings are reused as they are, since they are immutable. Only the seven listed
            // passport fields are copied, so any other PassportInfo members keep their defaults in
            // the clone. A null Passport throws here.
            return new PrevPersonData
            {
                LastName = LastName,
                FirstName = FirstName,
                MiddleName = MiddleName,
                Passport = new PassportInfo
                {
                    Serial = Passport.Serial,
                    Number = Passport.Number,
                    GivenBy = Passport.GivenBy,
                    GivenCode = Passport.GivenCode,
                    GivenDate = Passport.GivenDate,
                    BirthDate = Passport.BirthDate,
                    BirthPlace = Passport.BirthPlace
                }
            };
        }

        [JsonProperty("lastname")]
        public string LastName { get; set; } = string.Empty;

        [JsonProperty("firstname")]
        public string FirstName { get; set; } = string.Empty;

        [JsonProperty("middlename")]
        public string MiddleName { get; set; } = string.Empty;

        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();
    }
}
