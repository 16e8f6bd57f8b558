/*
 * Maps contact rows of the member data set to the CreditorMember and NotifyMember domain objects.
 * Both builders put together the full name the same way: the last name, then the first and middle
 * names only when they consist of letters, spaces, dots and hyphens. The short name falls back to
 * that full name. ConstructMemberAddress picks either the primary or the second set of address
 * columns, and the notify builder decides which set to use.
 */
using GARTARO.CreditorMeetings.Data.DataSet;
using GARTARO.CreditorMeetings.Data.Utils;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Text;
using System.Text.RegularExpressions;
using static GARTARO.CreditorMeetings.Data.DataSet.CreditorMemberDS;

namespace GARTARO.CreditorMeetings.Core
{
    public static class CreditorMeetingMemberMapping
    {
        // Person GUID {00000001-0000-0000-0000-000000000000}
        private static readonly Guid s_personGuid = Guid.Parse("{00000001-0000-0000-0000-000000000000}");

        /// <summary>
        /// The claim sums are copied into a new ClaimSum, so later changes to the caller's object
        /// do not reach the member.
        /// </summary>
        public static CreditorMember ConstructCreditorMemberModel(this ContactRow creditorRow, string status, bool canVote, ClaimSum claimSum, Guid[] JointClaimId, bool isChecked = true)
        {
            MemberAddress address = creditorRow.ConstructMemberAddress();
            // The address text is derived once from the filled fields and stored on the address
            // itself.
            address.AddressString = address.ToString();

            // A first or middle name holding any other character, such as a digit, is left out of
            // the full name rather than cleaned.
            Regex pattern = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");

            StringBuilder fullName = new StringBuilder(creditorRow.lastname);

            if (!string.IsNullOrEmpty(creditorRow.firstname) && pattern.IsMatch(creditorRow.firstname))
            {
                fullName.Append(" " + creditorRow.firstname);
            }

            if (!string.IsNullOrEmpty(creditorRow.middlename) && pattern.IsMatch(creditorRow.middlename))
            {
                fullName.Append(" " + creditorRow.middlename);
            }

            // A null or empty short name is replaced by the full name built above.
            var creditorShortName = creditorRow.IsshortnameNull() || string.IsNullOrEmpty(creditorRow.shortname)
                ? fullName.ToString()
                : creditorRow.shortname;

            // IsPerson is true for a 12-character inn or for the type id above. An empty
            // JointClaimId array becomes null, so callers see null whether they passed null or an
            // empty array.
            var member = new CreditorMember()
            {
                Id = creditorRow.contact_id,
                FullName = fullName.ToString(),
                ShortName = creditorShortName,
                Status = status,
                Address = address,
                Passport = new MemberPassport
                {
                    Serial = creditorRow.Ispassport_seriesNull() ? "" : creditorRow.passport_series,
                    Number = creditorRow.Ispassport_numberNull() ? "" : creditorRow.passport_number,
                    GivenBy = creditorRow.Ispassport_givenNull() ? "" : creditorRow.passport_given
                },
                IsChecked = isChecked,
                IsRegistred = false,
                IsPerson = creditorRow.inn.Length == 12 || creditorRow.type_id == s_personGuid,
                CanVote = canVote,
                ClaimSum = new ClaimSum()
                {
                    Deposit = claimSum.Deposit,
                    NotDeposit = claimSum.NotDeposit,
                    NotAllVote = claimSum.NotAllVote,
                },
                JointClaimId = JointClaimId?.Length > 0 ? JointClaimId : null
            };
            return member;
        }

        public static NotifyMember ConstructNotifyMember(this ContactRow creditorRow, string status, bool isChecked = false)
        {
            // By default the second address is used as soon as any one of its four fields is
            // filled.
            bool forceUsePost = !string.IsNullOrEmpty(creditorRow.region2) ||
                                !string.IsNullOrEmpty(creditorRow.post_index2) ||
                                !string.IsNullOrEmpty(creditorRow.city2) ||
                                !string.IsNullOrEmpty(creditorRow.a_address2);
            // For this status the rule is reversed: the second address is used when any field of
            // the primary address is missing.
            if (status == "должник")
            {
                forceUsePost = string.IsNullOrEmpty(creditorRow.region1) ||
                               string.IsNullOrEmpty(creditorRow.post_index) ||
                               string.IsNullOrEmpty(creditorRow.city) ||
                               string.IsNullOrEmpty(creditorRow.a_address);
            }

            MemberAddress address = creditorRow.ConstructMemberAddress(forceUsePost);
            address.AddressString = address.ToString();

            Regex pattern = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");

            StringBuilder fullName = new StringBuilder(creditorRow.lastname);

            if (!string.IsNullOrEmpty(creditorRow.firstname) && pattern.IsMatch(creditorRow.firstname))
            {
                fullName.Append(" " + creditorRow.firstname);
            }

            if (!string.IsNullOrEmpty(creditorRow.middlename) && pattern.IsMatch(creditorRow.middlename))
            {
                fullName.Append(" " + creditorRow.middlename);
            }

            var creditorShortName = creditorRow.IsshortnameNull() || string.IsNullOrEmpty(creditorRow.shortname)
                ? fullName.ToString()
                : creditorRow.shortname;

            var member = new NotifyMember()
            {
                Id = creditorRow.contact_id,
                FullName = fullName.ToString(),
                ShortName = creditorShortName,
                Status = status,
                Address = address,
                IsChecked = isChecked,
            };
            return member;
        }

        /// <summary>
        /// Subject, City and Street start with Id "0" and only their Text is filled; Area and the
        /// house fields stay empty.
        /// </summary>
        public static MemberAddress ConstructMemberAddress(this ContactRow creditorRow, bool usePostAddress = false)
        {
            MemberAddress address = new MemberAddress
            {
                Subject = new AddressField { Id = "0" },
                Area = new AddressField(),
                City = new AddressField { Id = "0" },
                Street = new AddressField { Id = "0" },
                House = "",
                Building = "",
                Housing = "",
                AddressString = ""
            };

            if (usePostAddress)
            {
                address.Index = creditorRow.post_index2;
                address.Subject.Text = creditorRow.region2;
                address.City.Text = creditorRow.city2;
                address.Street.Text = creditorRow.a_address2;
            }
            else
            {
                address.Index = creditorRow.post_index;
                address.Subject.Text = creditorRow.region1;
                address.City.Text = creditorRow.city;
                address.Street.Text = creditorRow.a_address;
            }
            return address;
        }
    }
}
