/*
 * Turns a text value into a number, for each row of a DataTable or each entry of a string array,
 * guided by a template string. When the template holds the number token or the year-number token,
 * the template text on either side of that token becomes two regexes that are stripped from each
 * value, and the remainder is parsed as a long. The year-number form also finds a year, from the
 * value, from a row date column or from the current date, and combines it as year × 1,000,000,000
 * + number. Values that no template routine handles fall back to keeping only their digits. Each
 * public method sets the shared template field before the private helpers read it.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.CreditorDemands;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace AppointmentSync
{
    [ComVisible(true)]
    public class TableCleaner
    {
        /// <summary>
        /// The four tokens are read once here and used in two ways: to decide which template
        /// routine applies, and to be rewritten inside regex text by EscapeTemplate.
        /// </summary>
        public TableCleaner()
        {
            this.yearToken = StringTable.aaZ();
            this.shortYearToken = StringTable.aBA();
            this.numberToken = StringTable.aaW();
            this.yearNumberToken = StringTable.aaY();
        }

        // Methods
        public void CleanRows(ref DataTable table, Guid procedureId)
        {
            ManagerProcedureDataSet adReturn = ProcedureService.LoadByIdentifier(procedureId);
            // Only the first row of the loaded procedure set is read.
            ManagerProcedureDataSet.ManagerProcedureRow obj = adReturn.A[0];
            // Because && binds tighter than ||, this is two complete alternatives, each keyed on
            // the table name. One table name pairs Column26 with TextValue12, the other pairs
            // Column25 with TextValue11. The text must also be non-empty after trimming, so a
            // template of only spaces goes straight to the digit-only pass.
            if (
                (
                   (Operators.CompareString(table.TableName, StringTable.tk(), false) == 0) && (obj.IsColumn26Null() == false))
                && (string.IsNullOrEmpty(obj.TextValue12.Trim()) == false)
                ||
                (
                    (Operators.CompareString(table.TableName, StringTable.tj(), false) == 0) && (obj.IsColumn25Null() == false))
                && (string.IsNullOrEmpty(obj.TextValue11.Trim()) == false))
            {
                if ((Operators.CompareString(table.TableName, StringTable.tk(), false) == 0))
                {
                    this.template = obj.TextValue12;
                }
                else
                {
                    this.template = obj.TextValue11;
                }
                // Short-circuiting puts the number token first: the year-number routine is tried
                // only when the template lacks the number token or that routine returns false. The
                // method returns early only when a routine reports success. Otherwise it falls
                // through to the digit-only pass below.
                if (this.template.Contains(this.numberToken) && this.ApplyNumberTemplate(ref table)
                    || this.template.Contains(this.yearNumberToken) && this.ApplyYearNumberTemplate(ref table))
                {
                    return;
                }
            }
            // Every digit is kept and all else is dropped, so "A-12/3" becomes "123" and parses to
            // 123. The source column and the target column differ.
            foreach (DataRow row in table.Rows)
            {
                string expression = row[StringTable.abA()].ToString();
                string str = new string(expression.Where(char.IsDigit).ToArray<char>());
                row[StringTable.aba()] = ConversionHelper.ParseLeadingLong(str);
            }
        }

        /// <summary>
        /// The array is rewritten in place, and the template comes from the caller rather than from
        /// a procedure record. An empty array leaves num at -1, so the loop never runs.
        /// </summary>
        public void CleanValues(ref string[] values, string template)
        {
            this.template = template;
            if (this.template.Contains(this.numberToken) && this.ApplyNumberTemplate(ref values))
            {
            }
            else
            {
                if (this.template.Contains(this.yearNumberToken) && this.ApplyYearNumberTemplate(ref values))
                {
                }
                else
                {
                    int num = values.Length - 1;
                    int index = 0;
                    while (index <= num)
                    {
                        // As in the row fallback, every digit is kept and all else is dropped
                        // before parsing.
                        values[index] = ConversionHelper.ParseLeadingLong(new string(values[index].Where(char.IsDigit).ToArray<char>())).ToString();
                        index++;
                    }
                }
            }
        }

        private bool ApplyNumberTemplate(ref DataTable table)
        {
            // With a limit of 2, the template splits only at the first token. A template of "pre"
            // + token + "post" yields ["pre", "post"], and a template ending in the token yields
            // ["pre", ""]. Any later token stays inside the second part.
            string[] strArray = Strings.Split(this.template, this.numberToken, 2, CompareMethod.Binary);
            if (strArray.Length > 0)
            {
                Regex regex = null;
                Regex regex2 = null;
                this.BuildPatterns(ref regex, ref regex2, strArray);
                foreach (DataRow row in table.Rows)
                {
                    string str = row[StringTable.abA()].ToString();
                    string expression = this.StripPatterns(regex, regex2, str);
                    // Whatever the two patterns leave is parsed by
                    // ConversionHelper.ParseLeadingLong and stored in the target column.
                    row[StringTable.aba()] = ConversionHelper.ParseLeadingLong(expression);
                }
                return true;
            }
            return false;
        }

        private bool ApplyNumberTemplate(ref string[] values)
        {
            string[] strArray = Strings.Split(this.template, this.numberToken, 2, CompareMethod.Binary);
            if (strArray.Length > 0)
            {
                Regex regex = null;
                Regex regex2 = null;
                this.BuildPatterns(ref regex, ref regex2, strArray);
                int num2 = values.Length - 1;
                for (int i = 0; i <= num2; i++)
                {
                    string str = this.StripPatterns(regex, regex2, values[i]);
                    values[i] = Conversions.ToString(ConversionHelper.ParseLeadingLong(str));
                }
                return true;
            }
            return false;
        }

        private bool ApplyYearNumberTemplate(ref DataTable table)
        {
            string[] strArray = Strings.Split(this.template, this.yearNumberToken, 2, CompareMethod.Binary);
            if (strArray.Length > 0)
            {
                Regex regex5 = null;
                Regex regex6 = null;
                this.BuildPatterns(ref regex5, ref regex6, strArray);
                bool flag = false;
                string[] strArray2 = null;
                // The year token is checked before the short year token, so a template holding
                // both splits on the year token. The flag records whether the year is read from
                // the value text itself.
                if (this.template.Contains(this.yearToken))
                {
                    strArray2 = Strings.Split(this.template, this.yearToken, 2, CompareMethod.Binary);
                    flag = true;
                }
                else
                {
                    if (this.template.Contains(this.shortYearToken))
                    {
                        strArray2 = Strings.Split(this.template, this.shortYearToken, 2, CompareMethod.Binary);
                        flag = true;
                    }
                }
                Regex regex = null;
                Regex regex2 = null;
                if (flag)
                {
                    this.BuildPatterns(ref regex, ref regex2, strArray2);
                }
                foreach (DataRow row in table.Rows)
                {
                    string ch = string.Empty;
                    if (flag)
                    {
                        ch = this.StripPatterns(regex, regex2, row[StringTable.abA()].ToString());
                    }
                    else
                    {
                        // The template carries no year token, so the year comes from the row's
                        // date columns. The two tables use the same two columns in opposite
                        // priority.
                        if (Operators.CompareString(row.Table.TableName, StringTable.tj(), false) == 0)
                        {
                            ch = this.GetRowYear(row, StringTable.LocalText701(), StringTable.abB());
                        }
                        else
                        {
                            ch = this.GetRowYear(row, StringTable.abB(), StringTable.LocalText701());
                        }
                    }
                    string expression = this.StripPatterns(regex5, regex6, row[StringTable.abA()].ToString());
                    // For example, year "2023" and number "45" give 2023 × 1,000,000,000 + 45 =
                    // 2023000000045. A number part of 1,000,000,000 or more carries into the year
                    // digits. Being checked, an overflowing result throws OverflowException
                    // instead of wrapping.
                    row[StringTable.aba()] = checked((ConversionHelper.ParseLeadingLong(ch) * 1000000000L) + ConversionHelper.ParseLeadingLong(expression));
                }
                return true;
            }
            return false;
        }

        private bool ApplyYearNumberTemplate(ref string[] values)
        {
            Regex regex5 = null;
            Regex regex6 = null;
            string[] strArray = Strings.Split(this.template, this.yearNumberToken, 2, CompareMethod.Binary);
            if (strArray.Length > 0)
            {
                this.BuildPatterns(ref regex5, ref regex6, strArray);
                bool flag = false;
                string[] strArray2 = null;
                if (this.template.Contains(this.yearToken))
                {
                    strArray2 = Strings.Split(this.template, this.yearToken, 2, CompareMethod.Binary);
                    flag = true;
                }
                else
                {
                    if (this.template.Contains(this.shortYearToken))
                    {
                        strArray2 = Strings.Split(this.template, this.shortYearToken, 2, CompareMethod.Binary);
                        flag = true;
                    }
                }
                Regex regex = null;
                Regex regex2 = null;
                if (flag)
                {
                    this.BuildPatterns(ref regex, ref regex2, strArray2);
                }
                int num2 = values.Length - 1;
                for (int i = 0; i <= num2; i++)
                {
                    string str = string.Empty;
                    if (flag)
                    {
                        str = this.StripPatterns(regex, regex2, values[i]);
                    }
                    else
                    {
                        // An array entry has no date columns, so without a year token the current
                        // year is used for every entry.
                        DateTime now = DateTime.Now;
                        str = Conversions.ToString(now.Year);
                    }
                    string str2 = this.StripPatterns(regex5, regex6, values[i]);
                    values[i] = Conversions.ToString(checked((ConversionHelper.ParseLeadingLong(str) * 1000000000L) + ConversionHelper.ParseLeadingLong(str2)));
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the year of primaryColumn when it holds a value, else the year of
        /// fallbackColumn, else the current year. A value that Conversions.ToDate cannot convert
        /// throws.
        /// </summary>
        private string GetRowYear(DataRow row, string primaryColumn, string fallbackColumn)
        {
            DateTime now = DateTime.Now;
            string str = Conversions.ToString(now.Year);
            if (row[primaryColumn] == System.DBNull.Value)
            {
                if (row[fallbackColumn] != System.DBNull.Value)
                {
                    now = Conversions.ToDate(row[fallbackColumn]);
                    str = Conversions.ToString(now.Year);
                }
                return str;
            }
            now = Conversions.ToDate(row[primaryColumn]);
            return Conversions.ToString(now.Year);
        }

        /// <summary>
        /// The template parts are joined with StringTable fragments as regex source, so escaped
        /// template text is read as a regex. With one part, the result depends on whether the
        /// prefix marker matches that text: on a match, the text goes into the prefix pattern and
        /// the suffix pattern is only the nW fragment; otherwise, the marker alone is the prefix
        /// and the text moves into the suffix pattern. With two parts, the leading text forms the
        /// prefix and the trailing text forms the suffix.
        /// </summary>
        private void BuildPatterns(ref Regex prefixPattern, ref Regex suffixPattern, string[] parts)
        {
            string leadingText = this.EscapeTemplate(parts[0]);
            Regex prefixMarker = new Regex(StringTable.nv());
            if (parts.Length == 1)
            {
                if (prefixMarker.Match(leadingText).Length > 0)
                {
                    prefixPattern = new Regex(StringTable.nv() + leadingText);
                    suffixPattern = new Regex(StringTable.nW());
                }
                else
                {
                    prefixPattern = prefixMarker;
                    suffixPattern = new Regex(leadingText + StringTable.nW());
                }
            }
            else
            {
                string trailingText = this.EscapeTemplate(parts[1]);
                prefixPattern = new Regex(StringTable.nv() + leadingText);
                suffixPattern = new Regex(trailingText + StringTable.nW());
            }
        }

        private string EscapeTemplate(string text)
        {
            if (text.Length > 0)
            {
                // The replacements run in sequence, so each one sees the output of the ones before
                // it. The number token and the year-number token get the same replacement.
                return text.Replace(this.yearToken, StringTable.aaz()).Replace(this.shortYearToken, StringTable.aBa()).Replace(this.numberToken, StringTable.TR()).Replace(this.yearNumberToken, StringTable.TR());
            }
            return text;
        }

        private string StripPatterns(Regex prefixPattern, Regex suffixPattern, string text)
        {
            string str = text;
            // The prefix is removed first and the suffix is matched against what remains.
            // Regex.Replace removes every match, not just the first.
            str = prefixPattern.Replace(str, string.Empty);
            return suffixPattern.Replace(str, string.Empty);
        }

        // Fields
        private string yearToken;
        private string shortYearToken;
        private string numberToken;
        private string yearNumberToken;
        /// <summary>
        /// CleanValues always sets this field, but CleanRows sets it only when a procedure template
        /// applies. In either case the private template routines read it afterward.
        /// </summary>
        private string template;
    }

}
