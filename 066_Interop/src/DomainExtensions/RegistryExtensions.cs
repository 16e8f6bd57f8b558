/*
 * Null-safe read helpers over an assembly data row, meeting objects and absentee meeting results,
 * plus a postal-code stripper for address strings. Each getter returns a fixed fallback for a
 * missing value instead of throwing: default DateTime (DateTime.MinValue) for dates, null for
 * text, zero for counts and a new empty MemberAddress for addresses.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using static OBVEVO.Data.AssemblyDS;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Member;

namespace DomainExtensions
{
    static class RegistryExtensions
    {
        public static string GetInitiatorsInfo(this AssemblyRow d) {
            return !d.Isinitiators_infoNull() ? d.initiators_info : null;
        }

        /// <summary>
        /// The typed row property would throw on a DBNull column, so the Is...Null check runs
        /// first; the date getters that follow use the same pattern.
        /// </summary>
        public static System.DateTime GetAssemblyDate(this AssemblyRow d) {
            return !d.Isassembly_dateNull() ? d.assembly_date : new System.DateTime();
        }

        public static System.DateTime GetAssemblyRegBegin(this AssemblyRow d) {
            return !d.Isassembly_reg_beginNull() ? d.assembly_reg_begin : new System.DateTime();
        }

        public static System.DateTime GetAssemblyRegEnd(this AssemblyRow d) {
            return !d.Isassembly_reg_endNull() ? d.assembly_reg_end : new System.DateTime();
        }

        public static System.DateTime GetAssemblyDocBegin(this AssemblyRow d) {
            return !d.Isassembly_doc_beginNull() ? d.assembly_doc_begin : new System.DateTime();
        }

        public static System.DateTime GetAssemblyDocEnd(this AssemblyRow d) {
            return !d.Isassembly_doc_endNull() ? d.assembly_doc_end : new System.DateTime();
        }
        public static MemberAddress GetMeetingAddress(this Meeting d) {
            return d.MeetingAddress;
        }

        /// <summary>
        /// A null WorkersCount yields 0; a non-numeric string makes Convert.ToInt32 throw
        /// FormatException.
        /// </summary>
        public static int GetWorkersCount(this Meeting d) {
            return Convert.ToInt32(d.WorkersCount ?? "0");
        }

        /// <summary>
        /// Counts only creditors flagged IsRegistred; a null Members collection yields 0.
        /// </summary>
        public static int CountCreditors(this Meeting d) {
            return d.Members?.Creditors.Count(a => a.IsRegistred) ?? 0;
        }

        public static System.DateTime GetAbsenteeDate(this AbsenteeMeetingResult d) {
            return d?.Date ?? new System.DateTime();
        }

        public static System.DateTime GetAbsenteeBegin(this AbsenteeMeetingResult d) {
            return d?.Begin ?? new System.DateTime();
        }

        public static System.DateTime GetAbsenteeEnd(this AbsenteeMeetingResult d) {
            return d?.End ?? new System.DateTime();
        }

        /// <summary>
        /// Returns a new MemberAddress both when the result itself is null and when its Address is
        /// null.
        /// </summary>
        public static MemberAddress GetAbsenteeAddress(this AbsenteeMeetingResult d) {
            return d?.Address ?? new MemberAddress();
        }

        /// <summary>
        /// Removes every six-digit group followed by a comma and one whitespace character, so
        /// "123456, X" becomes "X"; null or empty input yields an empty string, never null.
        /// </summary>
        public static string StripPostalCodes(this string d) {
            return
                string.IsNullOrEmpty(d)
                    ? string.Empty
                    : Regex.Replace(
                        d,
                        @"\d{6}\,\s",
                        string.Empty
                    );
        }
    }
}
