/*
 * Null-safe accessors read meeting data from typed assembly rows, meeting objects and absentee
 * meeting results. When a value is missing they return a fallback instead of throwing: null for
 * text, default(DateTime) (DateTime.MinValue) for dates, zero for counts and an empty
 * MemberAddress for addresses. A separate string helper removes six-digit postal codes from
 * address text.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using static OBVEVO.Data.AssemblyDS;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Member;

namespace App.Extensions {
internal static class MeetingExtensions {
    /// <summary>
    /// Each row accessor checks the generated Is…Null method first, because reading a DBNull column
    /// directly from a typed row throws.
    /// </summary>
    public static string GetInitiatorsInfo(this OBVEVO.Data.AssemblyDS.AssemblyRow d) => d.Isinitiators_infoNull() ? null : d.initiators_info;

    public static DateTime GetAssemblyDate(this OBVEVO.Data.AssemblyDS.AssemblyRow d) => d.Isassembly_dateNull() ? default(DateTime) : d.assembly_date;

    public static DateTime GetAssemblyRegBegin(this OBVEVO.Data.AssemblyDS.AssemblyRow d) => d.Isassembly_reg_beginNull() ? default(DateTime) : d.assembly_reg_begin;

    public static DateTime GetAssemblyRegEnd(this OBVEVO.Data.AssemblyDS.AssemblyRow d) => d.Isassembly_reg_endNull() ? default(DateTime) : d.assembly_reg_end;

    public static DateTime GetAssemblyDocBegin(this OBVEVO.Data.AssemblyDS.AssemblyRow d) => d.Isassembly_doc_beginNull() ? default(DateTime) : d.assembly_doc_begin;

    public static DateTime GetAssemblyDocEnd(this OBVEVO.Data.AssemblyDS.AssemblyRow d) => d.Isassembly_doc_endNull() ? default(DateTime) : d.assembly_doc_end;

    public static MemberAddress GetMeetingAddress(this Meeting d) => d.MeetingAddress;

    /// <summary>
    /// A null count becomes "0", which gives 0. A non-numeric string makes Convert.ToInt32 throw a
    /// FormatException.
    /// </summary>
    public static int GetWorkersCount(this Meeting d) => Convert.ToInt32(d.WorkersCount ?? "0");

    /// <summary>
    /// Only creditors whose IsRegistred flag is set are counted. Null Members gives 0.
    /// </summary>
    public static int CountRegisteredCreditors(this Meeting d) => d.Members?.Creditors.Count(q => q.IsRegistred) ?? 0;

    public static DateTime GetDate(this AbsenteeMeetingResult d) => d?.Date ?? default;
    public static DateTime GetBegin(this AbsenteeMeetingResult d) => d?.Begin ?? default;
    public static DateTime GetEnd(this AbsenteeMeetingResult d) => d?.End ?? default;
    public static MemberAddress GetAddress(this AbsenteeMeetingResult d) => d?.Address ?? new MemberAddress();

    public static string StripPostalCodes(this string d) {
        if (string.IsNullOrEmpty(d)) {
            return string.Empty;
        }

        var rep = string.Empty;
        // The pattern needs six digits, a comma and one whitespace character, so "123456, Moscow,
        // 654321, Kazan" becomes "Moscow, Kazan".
        return Regex.Replace(d,@"\d{6}\,\s", rep);
    }
}
}
