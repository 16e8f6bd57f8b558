/*
 * Maps MemberSource rows into domain CreditorMember, NotifyMember and MemberAddress objects. Both
 * member builders assemble the full name from NAME plus the optional PNAME and FNAME. They fall
 * back to that full name when no short name is stored. They build the address through
 * CreateMemberAddress and fill AddressString from the address's ToString. The creditor builder
 * also sets passport, person flag, voting rights, a copied claim sum and joint claim ids.
 */
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using RSDN_DBF;
using Reports;
using System;
using System.Text;
using System.Text.RegularExpressions;

namespace App.Messages
{
    public static class MemberMappingExtensions
    {
        /// <summary>
        /// Rows whose COUNTRY_ID equals this value are flagged as persons whatever the length of
        /// ID_FSGS.
        /// </summary>
        private static readonly Guid CanadaId = Guid.Parse("57EA9038-69BF-4598-BEC3-DE453C505443");

        /// <summary>
        /// The address is built with the default isNewAdress false, so creditors always take the
        /// ASS_ address fields.
        /// </summary>
        public static CreditorMember CreateCreditorMember(this MemberSource row, string status, bool canVote, OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum claimSum, Guid[] JointClaimIds, bool isChecked = true)
        {
            var address = row.CreateMemberAddress();
            address.AddressString = address.ToString();

            var regexChek = new Regex(ConstStrings.RegexChekSpase);

            // The full name starts with NAME. A space plus PNAME, then a space plus FNAME, is
            // appended only when that part is non-empty and matches the
            // ConstStrings.RegexChekSpase pattern. Example: NAME "Ivanov", PNAME "Ivan", empty
            // FNAME gives "Ivanov Ivan" when "Ivan" matches.
            StringBuilder NameBulder = new StringBuilder(row.NAME);
            if (!string.IsNullOrEmpty(row.PNAME) && regexChek.IsMatch(row.PNAME))
            {
                NameBulder.Append(ConstStrings.Space + row.PNAME);
            }
            if (!string.IsNullOrEmpty(row.FNAME) && regexChek.IsMatch(row.FNAME))
            {
                NameBulder.Append(ConstStrings.Space + row.FNAME);
            }

            string shortName = "";
            // The short name falls back to the full name when the column is null or empty.
            if (row.IsShortNameNull() || string.IsNullOrEmpty(row.SHORTNAME))
            {
                shortName = NameBulder.ToString();
            }
            else
            {
                shortName = row.SHORTNAME;
            }

            // IsPerson is true when ID_FSGS has exactly 12 characters or the country is CanadaId,
            // so ID_FSGS must be non-null. Passport parts that are null become ConstStrings.Empty.
            // IsRegistred is always false. The claim sum is copied into a new instance.
            // JointClaimId is null for a null or empty array.
            return new CreditorMember
            {
                Id = row.ID,
                FullName = NameBulder.ToString(),
                ShortName = shortName,
                Status = status,
                Address = address,
                Passport = new MemberPassport
                {
                    Serial = row.IsPASSVIDNull() ? ConstStrings.Empty : row.PASSVID,
                    Number = row.IsPNOMNull() ? ConstStrings.Empty : row.PNOM,
                    GivenBy = row.IsPNOM2Null() ? ConstStrings.Empty : row.PNOM2,
                },
                IsChecked = isChecked,
                IsRegistred = false,
                IsPerson = (row.ID_FSGS.Length == 12 || row.COUNTRY_ID == CanadaId) ? true : false,
                CanVote = canVote,
                ClaimSum = new OBVEVO.Domain.CreditorMeetings.Claim.ClaimSum
                {
                    Deposit = claimSum.Deposit,
                    NotDeposit = claimSum.NotDeposit,
                    NotAllVote = claimSum.NotAllVote
                },
                JointClaimId = JointClaimIds != null && JointClaimIds.Length > 0 ? JointClaimIds : null
            };
        }

        /// <summary>
        /// Builds a notify member with only identity, name, status and address; isChecked defaults
        /// to false here, unlike the creditor builder.
        /// </summary>
        public static NotifyMember CreateNotifyMember(this MemberSource row, string status, bool isChecked = false)
        {
            // The flag is true when any of SUBJECT, INDEX, CITY or STREET is present, and it
            // selects those fields over the ASS_ fields in CreateMemberAddress. Example: a row
            // with only CITY filled uses the main fields; a row with none uses the ASS_ fields.
            bool isNopNul = (!string.IsNullOrEmpty(row.SUBJECT) || !string.IsNullOrEmpty(row.INDEX) || !string.IsNullOrEmpty(row.CITY) || !string.IsNullOrEmpty(row.STREET));

            if (status == ConstStrings.IsSuccessor)
            {
                // For successors the flag is recomputed: it is true if any ASS_ field is empty. So
                // the ASS_ address is used only when all four ASS_ fields are filled; otherwise
                // the main fields are used.
                isNopNul = (string.IsNullOrEmpty(row.ASS_SUBJECT) || string.IsNullOrEmpty(row.ASS_INDEX) || string.IsNullOrEmpty(row.ASS_CITY) || string.IsNullOrEmpty(row.ASS_STREET));
            }

            var address = row.CreateMemberAddress(isNopNul);
            address.AddressString = address.ToString();

            var regexChek = new Regex(ConstStrings.RegexChekSpase);

            StringBuilder NameBulder = new StringBuilder(row.NAME);
            if (!string.IsNullOrEmpty(row.PNAME) && regexChek.IsMatch(row.PNAME))
            {
                NameBulder.Append(ConstStrings.Space + row.PNAME);
            }
            if (!string.IsNullOrEmpty(row.FNAME) && regexChek.IsMatch(row.FNAME))
            {
                NameBulder.Append(ConstStrings.Space + row.FNAME);
            }

            string shortName = "";
            if (row.IsShortNameNull() || string.IsNullOrEmpty(row.SHORTNAME))
            {
                shortName = NameBulder.ToString();
            }
            else
            {
                shortName = row.SHORTNAME;
            }

            return new NotifyMember
            {
                Id = row.ID,
                FullName = NameBulder.ToString(),
                ShortName = shortName,
                Status = status,
                Address = address,
                IsChecked = isChecked
            };
        }

        /// <summary>
        /// Starts from an empty address with Guid.Empty ids on subject, city and street, and empty
        /// house, building and housing. It then copies Index and the three texts from the main
        /// fields when isNewAdress is true, or from the ASS_ fields otherwise. Area gets no text
        /// and no id.
        /// </summary>
        public static MemberAddress CreateMemberAddress(this MemberSource row, bool isNewAdress = false)
        {
            var address = new MemberAddress
            {
                Subject = new AddressField { Id = Guid.Empty },
                Area = new AddressField(),
                City = new AddressField { Id = Guid.Empty },
                Street = new AddressField { Id = Guid.Empty },
                House = ConstStrings.Empty,
                Building = ConstStrings.Empty,
                Housing = ConstStrings.Empty,
                AddressString = ConstStrings.Empty
            };
            if (isNewAdress)
            {
                address.Index = row.INDEX;
                address.Subject.Text = row.SUBJECT;
                address.City.Text = row.CITY;
                address.Street.Text = row.STREET;
            }
            else
            {
                address.Index = row.ASS_INDEX;
                address.Subject.Text = row.ASS_SUBJECT;
                address.City.Text = row.ASS_CITY;
                address.Street.Text = row.ASS_STREET;
            }

            return address;
        }
    }
}
