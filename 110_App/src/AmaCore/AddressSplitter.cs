/*
 * Pulls fragments out of a line of text with regular expressions and strips them off, returning
 * either the fragment or what remains. Every pattern comes from StringTable; six are cached in
 * static fields when the type initializes, and the rest are read on each call. StripExtractedParts
 * and NormalizeText find fragments with ExtractFirstMatch, ExtractAllNames, ExtractName and the
 * NdsSum pattern, then cut each one out through RemoveNdsStr. ExtractAfterMarker builds on
 * StripExtractedParts. The remaining Extract methods are standalone single-pattern lookups that
 * return an empty string, or -1, when nothing matches.
 */
using System.Text.RegularExpressions;
using System;
using System.Text;
using System.Runtime.InteropServices;
using App.Resources;

namespace AmaCore
{
    [ComVisible(true)]
    public class AddressSplitter
    {
        private static string regexPattern_NdsRate = StringTable.nn();
        private static string regexPattern_NdsRate_All = StringTable.nO();
        private static string regexPattern_NdsPatternFromMatch = StringTable.no();
        private static string regexPattern_Section = StringTable.nP();
        private static string regexPattern_NdsRate_WithoutNds = StringTable.np();
        private static string regexPattern_NdsSum = StringTable.nQ();
        /// <summary>
        /// Only the first match counts, with commas and spaces trimmed from both ends; no match
        /// gives an empty string because a failed Match has an empty Value. A new Regex is built on
        /// each call, so an invalid pattern throws ArgumentException here.
        /// </summary>
        public static string MatchPattern(string source, string pattern, RegexOptions regexOption = RegexOptions.None)
        {
            Regex qRegEx = new Regex(pattern, regexOption);
            return qRegEx.Match(source).Value.Trim(new char[] { ',', ' ' });
        }
        public static string ExtractFirstMatch(string source)
        {
            return MatchPattern(source, StringTable.nq(), RegexOptions.None);
        }
        /// <summary>
        /// Reads two named groups from the format pattern built around regexPattern_NdsRate; if
        /// both are empty, falls back to plain searches for regexPattern_NdsRate and then
        /// regexPattern_NdsRate_All.
        /// </summary>
        public static string ExtractName(string inputText)
        {
            Regex qRegEx;
            string resultNds = string.Empty;
            string withoutNdsExpression = string.Format(StringTable.nR(), regexPattern_NdsRate);
            qRegEx = new Regex(withoutNdsExpression);
            var withoutNdsMatch = qRegEx.Match(inputText).Groups[StringTable.nr()].Value;
            var withNdsMatch = qRegEx.Match(inputText).Groups[StringTable.nS()].Value;
            // A first group accepted by SubStringIsWithoutNds is dropped, and only the second
            // group is kept.
            if (SubStringIsWithoutNds(withoutNdsMatch))
                resultNds = withNdsMatch;
            else
            {
                // The joiner is chosen by whether the second group is empty; an empty first group
                // adds nothing.
                if (!string.IsNullOrEmpty(withoutNdsMatch))
                    resultNds += withoutNdsMatch + Microsoft.VisualBasic.Interaction.IIf(string.IsNullOrEmpty(withNdsMatch), StringTable.ao(), StringTable.LocalText487()).ToString();
                resultNds += withNdsMatch;
            }
            string result;
            if (resultNds.Length > 0)
                result = resultNds;
            else
            {
                resultNds = MatchPattern(inputText, regexPattern_NdsRate, RegexOptions.None);
                // A match longer than 3 characters is kept after removing every occurrence of its
                // first regexPattern_NdsRate_WithoutNds hit (case-insensitive); a 2-character
                // match or no match (length 0) moves to the broader search below, whose result may
                // also be empty.
                if (resultNds.Length > 3)
                {
                    var findstr = MatchPattern(resultNds, regexPattern_NdsRate_WithoutNds, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                    if (!string.IsNullOrEmpty(findstr))
                        resultNds = resultNds.Replace(findstr, string.Empty).Trim();
                    result = resultNds;
                }
                else
                {
                    resultNds = MatchPattern(inputText, regexPattern_NdsRate_All, RegexOptions.None);
                    var findstr = MatchPattern(resultNds, regexPattern_NdsRate_WithoutNds, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                    if (!string.IsNullOrEmpty(findstr))
                        resultNds = resultNds.Replace(findstr, string.Empty).Trim();
                    result = resultNds;
                }
            }
            return result;
        }
        /// <summary>
        /// True when the table pattern matches anywhere in substring, ignoring case.
        /// </summary>
        private static bool SubStringIsWithoutNds(string substring)
        {
            Regex qRegEx = new Regex(StringTable.ns(), RegexOptions.IgnoreCase);
            return qRegEx.IsMatch(substring);
        }
        /// <summary>
        /// Uses the same format pattern as ExtractName but keeps the first group only when
        /// SubStringIsWithoutNds accepts it, the reverse of ExtractName's rule.
        /// </summary>
        public static string ExtractAllNames(string inputText)
        {
            Regex qRegEx;
            string result;
            string regexp = string.Format(StringTable.nR(), regexPattern_NdsRate);
            qRegEx = new Regex(regexp);
            string ndsRate = qRegEx.Match(inputText).Groups[StringTable.nr()].Value;
            if (!SubStringIsWithoutNds(ndsRate))
                ndsRate = string.Empty;
            if (ndsRate.Length > 0)
                result = ndsRate;
            else
            {
                // regexPattern_NdsPatternFromMatch is wrapped in fixed pieces; for each wrapped
                // match, the inner pattern is run again on the matched text, and the results are
                // joined with LocalText487().
                string patternStr = StringTable.nT() + regexPattern_NdsPatternFromMatch + StringTable.nt();
                Regex regex1 = new Regex(patternStr);
                if (regex1.Match(inputText).Success)
                {
                    Regex r2 = new Regex(regexPattern_NdsPatternFromMatch);
                    string resultText = string.Empty;
                    var qCol = regex1.Matches(inputText);
                    foreach (Match qM1 in qCol)
                    {
                        var match2 = r2.Match(qM1.Value.ToString());
                        if (!string.IsNullOrEmpty(resultText))
                            resultText += StringTable.LocalText487();
                        resultText += GetStringFromMatch(match2);
                    }
                    result = resultText;
                }
                else
                {
                    // ndsRate is always empty on this path, so the result is empty.
                    result = ndsRate;
                }
            }
            return result;
        }
        public static string ExtractLeadingToken(string inputText)
        {
            Regex regEx = new Regex(StringTable.nU(), RegexOptions.IgnoreCase);
            Match match = regEx.Match(inputText);
            string result = string.Empty;
            if (match != null && match.Success)
                result = match.Value;
            return result;
        }
        /// <summary>
        /// When regexPattern_Section matches, fragments are found in and removed from that trimmed
        /// section, so text outside it is dropped; otherwise the whole input is used.
        /// </summary>
        public static string StripExtractedParts(string inputText)
        {
            string result = MatchPattern(inputText, regexPattern_Section, RegexOptions.IgnoreCase);
            if (!string.IsNullOrEmpty(result))
                result = result.Trim();
            if (!string.IsNullOrEmpty(result))
            {
                Regex sumRegex = new Regex(regexPattern_NdsSum);
                string sums = GetStringFromMatch(sumRegex.Match(result));
                string firstMatch = ExtractFirstMatch(result);
                string allNames = ExtractAllNames(result);
                string name = ExtractName(result);
                // NdsSum matches were taken from the section before any removal and are removed
                // first.
                result = RemoveNdsStr(sums, result);
                result = RemoveNdsStr(firstMatch, result);
                result = RemoveNdsStr(allNames, result);
                result = RemoveNdsStr(name, result);
            }
            else
            {
                string firstMatch = ExtractFirstMatch(inputText);
                string allNames = ExtractAllNames(inputText);
                string name = ExtractName(inputText);
                result = inputText;
                result = RemoveNdsStr(firstMatch, result);
                // Here NdsSum matches are collected after firstMatch was removed, so they come
                // from the shortened text, and they are removed last.
                Regex sumRegex = new Regex(regexPattern_NdsSum);
                string sums = GetStringFromMatch(sumRegex.Match(result));
                result = RemoveNdsStr(allNames, result);
                result = RemoveNdsStr(name, result);
                result = RemoveNdsStr(sums, result);
            }
            return result;
        }
        /// <summary>
        /// Unlike StripExtractedParts, each fragment is searched for in the text left by the
        /// previous removal, and ExtractLeadingToken's match is removed as well.
        /// </summary>
        public static string NormalizeText(string inputText)
        {
            string result = MatchPattern(inputText, regexPattern_Section, RegexOptions.IgnoreCase);
            if (string.IsNullOrEmpty(result))
                result = inputText;
            result = result.Trim();
            Regex sumRegex = new Regex(regexPattern_NdsSum);
            result = RemoveNdsStr(GetStringFromMatch(sumRegex.Match(result)), result);
            result = RemoveNdsStr(ExtractFirstMatch(result), result);
            result = RemoveNdsStr(ExtractLeadingToken(result), result);
            result = RemoveNdsStr(ExtractAllNames(result), result);
            result = RemoveNdsStr(ExtractName(result), result);
            return result;
        }
        /// <summary>
        /// A null or empty patternStr returns sourceStr unchanged and untrimmed. Otherwise the
        /// fragment, rewritten by RemoveYo, is combined with a fixed piece before it and another
        /// after it, all matches of both are replaced, then all matches of the two fixed cleanup
        /// patterns, and the result is trimmed.
        /// </summary>
        private static string RemoveNdsStr(string patternStr, string sourceStr)
        {
            Regex regex1 = new Regex(StringTable.nu());
            Regex regex2 = new Regex(StringTable.nV());
            if (!string.IsNullOrEmpty(patternStr))
            {
                Regex qRegEx1 = new Regex(StringTable.nv() + RemoveYo(patternStr));
                Regex qRegEx2 = new Regex(RemoveYo(patternStr) + StringTable.nW());
                sourceStr = qRegEx1.Replace(sourceStr, StringTable.ao());
                sourceStr = qRegEx2.Replace(sourceStr, StringTable.ao());
                sourceStr = regex1.Replace(sourceStr, StringTable.ao());
                sourceStr = regex2.Replace(sourceStr, StringTable.ao());
                if (!string.IsNullOrEmpty(sourceStr))
                    sourceStr = sourceStr.Trim();
            }
            return sourceStr;
        }
        
        /// <summary>
        /// Literal replacements run in order, each seeing the output of the earlier ones: the MU()
        /// text put before each guillemet is turned into nw()'s text by the very next step, so
        /// reordering these lines changes the result.
        /// </summary>
        private static string RemoveYo(string text)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(text);
            sb.Replace("«", StringTable.MU() + "«");
            sb.Replace("»", StringTable.MU() + "»");
            sb.Replace(StringTable.MU(), StringTable.nw());
            sb.Replace(StringTable.Cw(), StringTable.nX());
            sb.Replace(StringTable.nx(), StringTable.nY());
            sb.Replace(StringTable.aB(), StringTable.ny());
            sb.Replace(StringTable.mv(), StringTable.nZ());
            sb.Replace(StringTable.nz(), StringTable.OA());
            sb.Replace(StringTable.Oa(), StringTable.OB());
            sb.Replace(StringTable.Ob(), StringTable.OC());
            sb.Replace(StringTable.Oc(), StringTable.OD());
            sb.Replace(StringTable.nW(), StringTable.Od());
            sb.Replace(StringTable.nv(), StringTable.OE());
            sb.Replace(StringTable.Cv(), StringTable.Oe());
            sb.Replace(StringTable.OF(), StringTable.Of());
            sb.Replace(StringTable.OG(), StringTable.Og());
            sb.Replace(StringTable.BJ(), StringTable.OH());
            return sb.ToString();
        }

        /// <summary>
        /// Keeps the text after the first occurrence of the StripExtractedParts result; for
        /// example, an empty stripped result is found at index 0 and removes nothing. The NdsSum
        /// matches in that tail are joined, cleaned with the Oh() pattern and trimmed.
        /// </summary>
        public static string ExtractAfterMarker(string sourceStr)
        {
            string shortName = StripExtractedParts(sourceStr);
            int markerIndex = sourceStr.IndexOf(shortName);
            string strAfter = markerIndex < 0 ? sourceStr : sourceStr.Remove(0, (markerIndex + shortName.Length));
            Regex regex3 = new Regex(regexPattern_NdsSum);
            string moneyStr = GetStringFromMatch(regex3.Match(strAfter));
            Regex regex02 = new Regex(StringTable.Oh());
            moneyStr = regex02.Replace(moneyStr, StringTable.ao());
            if (!string.IsNullOrEmpty(moneyStr))
                moneyStr = moneyStr.Trim();
            return moneyStr;
        }

        /// <summary>
        /// Joins the trimmed value of this match and of every later match of the same regex, each
        /// followed by LocalText487(), then trims commas and spaces from the ends; a failed first
        /// match still adds its empty value.
        /// </summary>
        private static string GetStringFromMatch(Match qMatch)
        {
            string result = qMatch.Value.ToString().Trim() + StringTable.LocalText487();
            while (true)
            {
                qMatch = qMatch.NextMatch();
                if (!qMatch.Success)
                    break;
                result += qMatch.Value.Trim() + StringTable.LocalText487();
            }
            return result.Trim(new char[] { ',', ' ' });
        }

        /// <summary>
        /// No match, non-numeric text or a value outside the range of long all give -1.
        /// </summary>
        public static long ExtractNumericId(string inputText)
        {
            Regex regEx = new Regex(StringTable.OI());
            long result;
            if (!long.TryParse(regEx.Match(inputText).Groups[StringTable.Oi()].Value.Trim(), out result))
                result = -1L;
            return result;
        }

        /// <summary>
        /// Returns an empty string when nothing matches; ExtractTrailingCode works the same way
        /// with a different pattern.
        /// </summary>
        public static string ExtractCode(string inputText)
        {
            Regex regEx = new Regex(StringTable.OJ());
            return regEx.Match(inputText).Groups[StringTable.Oi()].Value.Trim();
        }
        /// <summary>
        /// The group text is returned only when the second check pattern also matches it; otherwise
        /// the result is empty.
        /// </summary>
        public static string ExtractAddress(string inputText)
        {
            Regex regEx = new Regex(StringTable.Oj());
            var findText = regEx.Match(inputText).Groups[StringTable.Oi()].Value.Replace(StringTable.d(), StringTable.ao()).Trim();
            Regex regexForCheck = new Regex(StringTable.CachedString1047());
            string result;
            if (regexForCheck.IsMatch(findText))
                result = findText;
            else
                result = string.Empty;
            return result;
        }
        public static string ExtractTrailingCode(string inputText)
        {
            Regex regEx = new Regex(StringTable.OK());
            return regEx.Match(inputText).Groups[StringTable.Oi()].Value.Trim();
        }
        /// <summary>
        /// On a match, expands the OL() template, removes 5 characters at the first spot where the
        /// lowercased value contains Ol()'s text, and trims OM()'s characters from both ends.
        /// </summary>
        public static string ExtractTitle(string sourceStr)
        {
            Match regEx = new Regex(StringTable.Ok(), RegexOptions.IgnoreCase).Match(sourceStr);
            string result;
            if (!regEx.Success)
                result = string.Empty;
            else
            {
                string value = regEx.Result(StringTable.OL());
                var startIndex = value.ToLower().IndexOf(StringTable.Ol());
                if (startIndex != -1)
                    value = value.Remove(startIndex, 5);
                result = value.Trim(StringTable.OM().ToCharArray());
            }
            return result;
        }
        /// <summary>
        /// ExtractTitle is used only when ExtractTrailingCode finds nothing.
        /// </summary>
        public static string ExtractNameOrTitle(string text)
        {
            var ShortName = ExtractTrailingCode(text);
            if (ShortName != string.Empty)
            {
                return ShortName;
            }
            return ExtractTitle(text);
        }
        public static string ExtractSuffix(string sourceStr)
        {
            string text = StringTable.Om();
            return MatchPattern(sourceStr, text, System.Text.RegularExpressions.RegexOptions.None);
        }
        public static string ExtractPrefix(string sourceStr)
        {
            string text = StringTable.ON();
            return MatchPattern(sourceStr, text, System.Text.RegularExpressions.RegexOptions.None);
        }
        /// <summary>
        /// Expands the OO() substitution template against the first match.
        /// </summary>
        public static string ExtractResult(string inputText)
        {
            var our = new Regex(StringTable.On()).Match(inputText);
            string result;
            if (!our.Success)
            {
                result = string.Empty;
            }
            else
            {
                result = our.Result(StringTable.OO());
            }
            return result;
        }
    }
}
