/*
 * Looks up records in the shared catalog returned by EntryCatalog.GetEntries, matching either
 * their title or their subtitle against numeric codes, names or address fragments. Name lookups
 * compare case-insensitively and can strip a short leading prefix of a letter, dots and spaces
 * from both sides, done by ReplaceFirstGroup, before comparing again. FindByMatch pulls a locality
 * fragment out of an address, turns it into a title with ResolveLabel, and then finds the record
 * with that title. Every lookup re-reads the catalog and scans it in order, so the first matching
 * record wins when several match. The class keeps no state of its own.
 */
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace Reporting
{
    /// <summary>
    /// Makes the public type visible to COM; all members are static and read only the catalog.
    /// </summary>
    [ComVisible(true)]
    public class EntryLookup
    {
        /// <summary>
        /// The comparison is exact and case-sensitive on the subtitle, unlike GetName and
        /// FindEntry, which lower-case both sides. An empty catalog gives false.
        /// </summary>
        public static bool ContainsName(string Name)
        {
            return EntryCatalog.GetEntries().FirstOrDefault(el => el.GetSubtitle() == Name) != null;
        }

        /// <summary>
        /// Turns a numeric code into the text form used as a title, then returns the subtitle of
        /// the first record with that title, or an empty string if none matches.
        /// </summary>
        public static string GetNameByCode(int Code)
        {
            var strCode = string.Empty;

            // Codes below 10, including zero and negative values, are formatted with the
            // CodeFormat pattern, so their text may differ from plain ToString. Codes of 10 and
            // above use the plain decimal form, so 42 becomes "42".
            if (Code < 10)
                strCode = string.Format(StringTable.CodeFormat(), Code);
            else
                strCode = Code.ToString();

            var obj = EntryCatalog.GetEntries().FirstOrDefault(el => el.GetTitle() == strCode);

            if (obj != null)
                return obj.GetSubtitle();

            return string.Empty;
        }

        /// <summary>
        /// Reverse of GetNameByCode: finds a record by subtitle and returns its title. A null or
        /// empty input gives null, while a name that is not found gives an empty string, so callers
        /// can tell the two cases apart.
        /// </summary>
        public static string GetName(string strUnitName, bool bReplaceFirstGroup = false)
        {
            if (string.IsNullOrEmpty(strUnitName))
                return null;

            // Both sides are lower-cased, so "ABC" and "abc" match the same record.
            var strBuf = strUnitName.ToLower();
            var obj = EntryCatalog.GetEntries().FirstOrDefault(el => el.GetSubtitle().ToLower() == strBuf);

            if (obj != null)
                return obj.GetTitle();

            // The second, looser pass only runs when the caller asks for it; otherwise a failed
            // exact match ends the lookup.
            if (!bReplaceFirstGroup)
                return string.Empty;

            // Strips the leading prefix from both the input and each candidate subtitle, so an
            // input of "Г. X" can match a subtitle of plain "X" or "г. X".
            strBuf = ReplaceFirstGroup(strBuf).ToLower();
            obj = EntryCatalog.GetEntries().FirstOrDefault(el => ReplaceFirstGroup(el.GetSubtitle()).ToLower() == strBuf);

            return obj == null ? string.Empty : obj.GetTitle();
        }

        /// <summary>
        /// Removes a leading prefix made of one letter from the set in the pattern, one or more
        /// dots and one or more whitespace characters, then trims. A string without such a prefix
        /// comes back unchanged, and a null or empty string gives null.
        /// </summary>
        private static string ReplaceFirstGroup(string strUnitDesc)
        {
            if (string.IsNullOrEmpty(strUnitDesc))
                return null;

            // The pattern is anchored with ^, so it matches only at the start. IgnoreCase lets a
            // lower-cased input still match the upper-case letters in the set.
            var RegexObj = new Regex(@"^(В|Г|К|М|Р|С|г|п|р)[\.]{1,}[\s]{1,}", RegexOptions.Singleline | RegexOptions.ExplicitCapture | RegexOptions.IgnoreCase);
            var objMatch = RegexObj.Match(strUnitDesc);

            // The matched text is removed with String.Replace and the rest is trimmed. For "Г.  X"
            // the match is "Г.  " and the result is "X".
            if (objMatch.Success && objMatch.Length > 0)
                return strUnitDesc.Replace(objMatch.Value, "").Trim();
            else
                return strUnitDesc;
        }

        /// <summary>
        /// Returns whether the name exists, using the same exact subtitle check as ContainsName.
        /// Only when it is missing does it show a modal dialog naming the value. The call blocks
        /// until the user closes the dialog, and the return value does not depend on what the user
        /// chose.
        /// </summary>
        public static bool ShowNotFoundDialog(string Name)
        {
            var bFound = ContainsName(Name);

            if (!bFound)
            {
                var strMess = string.Format("Код субъекта №{0} отсутствует в справочнике АС ЕФРСБ", Name);
                var objMess = new CustomMessageDialog("Справочник отсутствует", strMess, string.Empty, StringTable.DialogStyle(), SystemIcons.Information, 620, 0, false, false);

                objMess.ShowDialog();
                var objResult = objMess.Result;
            }

            return bFound;
        }

        /// <summary>
        /// Returns the record itself rather than its title. Null or empty input gives null. The
        /// input is lower-cased first, and ReplaceFirstGroup still strips the prefix because its
        /// pattern ignores case.
        /// </summary>
        public static Record FindEntry(string FullName, bool bReplaceFirstGroup = false)
        {
            if (string.IsNullOrEmpty(FullName))
                return null;

            FullName = FullName.ToLower();

            // With the flag set, both sides are stripped of the prefix and trimmed before
            // comparison. Without it, only the candidate subtitle is lower-cased, and neither side
            // is trimmed.
            if (bReplaceFirstGroup)
            {
                FullName = ReplaceFirstGroup(FullName).Trim();
                return EntryCatalog.GetEntries().FirstOrDefault(el => ReplaceFirstGroup(el.GetSubtitle()).ToLower().Trim() == FullName);
            }
            else
                return EntryCatalog.GetEntries().FirstOrDefault(el => el.GetSubtitle().ToLower() == FullName);
        }

        /// <summary>
        /// Finds a record from a row's address rather than from a name. It returns null for a null
        /// row, for an empty address, or when the address holds no recognised locality fragment.
        /// </summary>
        public static Record FindByMatch(ManagerProcedureDataSet.ManagerProcedureRow objStruct)
        {
            if (objStruct == null || objStruct.IsEmptyAddress())
                return null;
            else
            {
                // Captures the first fragment made of one of the listed abbreviations, optional
                // whitespace, a run of letters in the а-я range, spaces, hyphens or pipe
                // characters, then an optional dot and an optional comma. The captured text,
                // including any trailing comma, goes unchanged to ResolveLabel.
                var objMatch = Regex.Match(objStruct.Address, @"((г\.|п\.|п\.г\.т\.|р\.п\.|с\. |с\.п\.|х\.|ст\.|уч\.)[\s]?[а-я|\s|\-]{1,}[\.]{0,1}[,]{0,1})", RegexOptions.IgnoreCase);

                if (objMatch.Success)
                {
                    // ResolveLabel compares exactly, so the fragment must equal a stored key
                    // character for character. An unmatched fragment gives an empty string, and
                    // the search then looks for a record whose title is empty.
                    var strCode = ResolveLabel(objMatch.ToString());

                    return EntryCatalog.GetEntries().FirstOrDefault(el => el.GetTitle() == strCode);
                }
                else
                    return null;
            }
        }

        /// <summary>
        /// Chooses which field of the row to search by: LocationRegionCode when bIsLocation is
        /// true, AddressRegion otherwise. It returns null if the row is null or the chosen field is
        /// empty. The search always strips the prefix, through FindEntry with the flag set.
        /// </summary>
        public static Record FindByItem(DebtorTable.DebtorRow objMessage, bool bIsLocation = true)
        {
            if (objMessage == null)
                return null;
            else if (bIsLocation && objMessage.IsEmptyLocation())
                return null;
            else if (!bIsLocation && objMessage.IsEmptyAddress())
                return null;
            else
                return FindEntry(bIsLocation ? objMessage.LocationRegionCode : objMessage.AddressRegion, true);
        }

        /// <summary>
        /// Maps an exact string to a paired value from StringTable by checking the keys one after
        /// another. The first equal key wins, so if two keys were equal only the earlier pair would
        /// ever be used. Null or empty input, or input that matches no key, gives an empty string.
        /// </summary>
        public static string ResolveLabel(string strHomeDesc)
        {
            if (string.IsNullOrEmpty(strHomeDesc))
                return string.Empty;
            else
            {
                // The comparison uses string equality, so it is case-sensitive and leading or
                // trailing spaces and punctuation must match exactly.
                string strResult = strHomeDesc;

                if (strResult == StringTable.LabelKey01())
                    return StringTable.LabelValue01();
                if (strResult == StringTable.LabelKey02())
                    return StringTable.LabelValue02();
                if (strResult == StringTable.LabelKey03())
                    return StringTable.LabelValue03();
                if (strResult == StringTable.LabelKey04())
                    return StringTable.LabelValue04();
                if (strResult == StringTable.LabelKey05())
                    return StringTable.LabelValue05();
                if (strResult == StringTable.LabelKey06())
                    return StringTable.LabelValue06();
                if (strResult == StringTable.LabelKey07())
                    return StringTable.LabelValue07();
                if (strResult == StringTable.LabelKey08())
                    return StringTable.LabelValue08();
                if (strResult == StringTable.LabelKey09())
                    return StringTable.LabelValue09();
                if (strResult == StringTable.LabelKey10())
                    return StringTable.LabelValue10();
                if (strResult == StringTable.LabelKey11())
                    return StringTable.LabelValue11();
                if (strResult == StringTable.LabelKey12())
                    return StringTable.LabelValue12();
                if (strResult == StringTable.LabelKey13())
                    return StringTable.LabelValue13();
                if (strResult == StringTable.LabelKey14())
                    return StringTable.LabelValue14();
                if (strResult == StringTable.LabelKey15())
                    return StringTable.LabelValue15();
                if (strResult == StringTable.LabelKey16())
                    return StringTable.LabelValue16();
                if (strResult == StringTable.LabelKey17())
                    return StringTable.LabelValue17();
                if (strResult == StringTable.LabelKey18())
                    return StringTable.LabelValue18();
                if (strResult == StringTable.LabelKey19())
                    return StringTable.LabelValue19();
                if (strResult == StringTable.LabelKey20())
                    return StringTable.LabelValue20();
                if (strResult == StringTable.LabelKey21())
                    return StringTable.LabelValue21();
                if (strResult == StringTable.LabelKey22())
                    return StringTable.LabelValue22();
                if (strResult == StringTable.LabelKey23())
                    return StringTable.LabelValue23();
                if (strResult == StringTable.LabelKey24())
                    return StringTable.LabelValue24();
                if (strResult == StringTable.LabelKey25())
                    return StringTable.LabelValue25();
                if (strResult == StringTable.LabelKey26())
                    return StringTable.LabelValue26();
                if (strResult == StringTable.LabelKey27())
                    return StringTable.LabelValue27();
                if (strResult == StringTable.LabelKey28())
                    return StringTable.LabelValue28();
                if (strResult == StringTable.LabelKey29())
                    return StringTable.LabelValue29();
                if (strResult == StringTable.LabelKey30())
                    return StringTable.LabelValue30();
                if (strResult == StringTable.LabelKey31())
                    return StringTable.LabelValue31();
                if (strResult == StringTable.LabelKey32())
                    return StringTable.LabelValue32();
                if (strResult == StringTable.LabelKey33())
                    return StringTable.LabelValue33();
                if (strResult == StringTable.LabelKey34())
                    return StringTable.LabelValue34();
                if (strResult == StringTable.LabelKey35())
                    return StringTable.LabelValue35();
                if (strResult == StringTable.LabelKey36())
                    return StringTable.LabelValue36();
                if (strResult == StringTable.LabelKey37())
                    return StringTable.LabelValue37();
                if (strResult == StringTable.LabelKey38())
                    return StringTable.LabelValue38();
                if (strResult == StringTable.LabelKey39())
                    return StringTable.LabelValue39();
                if (strResult == StringTable.LabelKey40())
                    return StringTable.LabelValue40();
                if (strResult == StringTable.LabelKey41())
                    return StringTable.LabelValue41();
                if (strResult == StringTable.LabelKey42())
                    return StringTable.LabelValue42();
                if (strResult == StringTable.LabelKey43())
                    return StringTable.LabelValue43();
                if (strResult == StringTable.LabelKey44())
                    return StringTable.LabelValue44();
                if (strResult == StringTable.LabelKey45())
                    return StringTable.LabelValue45();
                if (strResult == StringTable.LabelKey46())
                    return StringTable.LabelValue46();
                if (strResult == StringTable.LabelKey47())
                    return StringTable.LabelValue47();
                if (strResult == StringTable.LabelKey48())
                    return StringTable.LabelValue48();
                if (strResult == StringTable.LabelKey49())
                    return StringTable.LabelValue49();
                if (strResult == StringTable.LabelKey50())
                    return StringTable.LabelValue50();
                if (strResult == StringTable.LabelKey51())
                    return StringTable.LabelValue51();
                if (strResult == StringTable.LabelKey52())
                    return StringTable.LabelValue52();
                if (strResult == StringTable.LabelKey53())
                    return StringTable.LabelValue53();
                if (strResult == StringTable.LabelKey54())
                    return StringTable.LabelValue54();
                if (strResult == StringTable.LabelKey55())
                    return StringTable.LabelValue55();
                if (strResult == StringTable.LabelKey56())
                    return StringTable.LabelValue56();
                if (strResult == StringTable.LabelKey57())
                    return StringTable.LabelValue57();
                if (strResult == StringTable.LabelKey58())
                    return StringTable.LabelValue58();
                if (strResult == StringTable.LabelKey59())
                    return StringTable.LabelValue59();
                if (strResult == StringTable.LabelKey60())
                    return StringTable.LabelValue60();
                if (strResult == StringTable.LabelKey61())
                    return StringTable.LabelValue61();
                if (strResult == StringTable.LabelKey62())
                    return StringTable.LabelValue62();
                if (strResult == StringTable.LabelKey63())
                    return StringTable.LabelValue63();
                if (strResult == StringTable.LabelKey64())
                    return StringTable.LabelValue64();
                if (strResult == StringTable.LabelKey65())
                    return StringTable.LabelValue65();
                if (strResult == StringTable.LabelKey66())
                    return StringTable.LabelValue66();
                if (strResult == StringTable.LabelKey67())
                    return StringTable.LabelValue67();
                if (strResult == StringTable.LabelKey68())
                    return StringTable.LabelValue68();
                if (strResult == StringTable.LabelKey69())
                    return StringTable.LabelValue69();
                if (strResult == StringTable.LabelKey70())
                    return StringTable.LabelValue70();
                if (strResult == StringTable.LabelKey71())
                    return StringTable.LabelValue71();
                if (strResult == StringTable.LabelKey72())
                    return StringTable.LabelValue72();
                if (strResult == StringTable.LabelKey73())
                    return StringTable.LabelValue73();
                if (strResult == StringTable.LabelKey74())
                    return StringTable.LabelValue74();
                if (strResult == StringTable.LabelKey75())
                    return StringTable.LabelValue75();
                if (strResult == StringTable.LabelKey76())
                    return StringTable.LabelValue76();
                if (strResult == StringTable.LabelKey77())
                    return StringTable.LabelValue77();
                if (strResult == StringTable.LabelKey78())
                    return StringTable.LabelValue78();
                if (strResult == StringTable.LabelKey79())
                    return StringTable.LabelValue29();
                if (strResult == StringTable.LabelKey80())
                    return StringTable.LabelValue80();
                if (strResult == StringTable.LabelKey81())
                    return StringTable.LabelValue81();
                if (strResult == StringTable.LabelKey82())
                    return StringTable.LabelValue82();
                if (strResult == StringTable.LabelKey83())
                    return StringTable.LabelValue83();
                if (strResult == StringTable.LabelKey84())
                    return StringTable.LabelValue84();
                if (strResult == StringTable.LabelKey85())
                    return StringTable.LabelValue58();

                // No key matched, so callers such as FindByMatch receive an empty string instead
                // of null.
                return string.Empty;
            }
        }

        /// <summary>
        /// Tests the text against the pattern from StringTable, ignoring case. A null argument
        /// makes Regex.IsMatch throw ArgumentNullException instead of returning false.
        /// </summary>
        public static bool MatchesPattern(string strText)
        {
            return Regex.IsMatch(strText, StringTable.MatchPattern(), RegexOptions.IgnoreCase);
        }
    }
}
