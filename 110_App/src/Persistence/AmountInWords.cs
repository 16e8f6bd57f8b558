/*
 * Spells a whole number out in words by splitting it into groups of three digits and joining each
 * group's words with a scale word. ToWords walks the groups from the lowest upward and prepends
 * the text that FormatTriplet builds for each one. FormatTriplet takes the hundreds, tens and
 * units words from the static tables and picks a plural form of the scale word through
 * TextUtils.SelectPluralForm. The sign and any fraction are dropped, and only the thousands group
 * uses the alternative words for one and two.
 */
using System;
using System.Linq;
using System.Text;
using AmaCore;
using App.Resources;

namespace Persistence
{
    public static class AmountInWords
    {
        /// <summary>
        /// Hundreds words, indexed by the hundreds digit 0–9. Index 0 is StringTable.ao(), as in
        /// the other digit tables.
        /// </summary>
        private static readonly string[] Numbers000 = new[]
       {
           StringTable.ao(),
           StringTable.Cyy(),
           StringTable.CyZ(),
           StringTable.Cyz(),
           StringTable.CZA(),
           StringTable.CZa(),
           StringTable.CZB(),
           StringTable.CZb(),
           StringTable.CZC(),
           StringTable.CZc(),
       };

        /// <summary>
        /// Tens words, indexed by the tens digit. They are used only when the last two digits are
        /// 20 or more, because FormatTriplet sends 0–19 to NumbersDec.
        /// </summary>
        private static readonly string[] Numbers0 = new[]
      {
           StringTable.ao(),
           StringTable.CZD(),
           StringTable.CZd(),
           StringTable.CZE(),
           StringTable.CZe(),
           StringTable.CZF(),
           StringTable.CZf(),
           StringTable.CZG(),
           StringTable.CZg(),
           StringTable.CZH(),
       };

        /// <summary>
        /// Words for 0–19, indexed by the value itself. Entry 10 is the same string as Numbers0[1].
        /// </summary>
        private static readonly string[] NumbersDec = new[]
        {
            StringTable.ao(),
            StringTable.CZh(),
            StringTable.CZI(),
            StringTable.CZi(),
            StringTable.CZJ(),
            StringTable.CZj(),
            StringTable.CZK(),
            StringTable.CZk(),
            StringTable.CZL(),
            StringTable.CZl(),
            StringTable.CZD(),
            StringTable.CZM(),
            StringTable.CZm(),
            StringTable.CZN(),
            StringTable.CZn(),
            StringTable.CZO(),
            StringTable.CZo(),
            StringTable.CZP(),
            StringTable.CZp(),
            StringTable.CZQ()
        };

        /// <summary>
        /// Each group has three scale forms for SelectPluralForm to choose from. Base holds three
        /// identical entries, so the lowest group gets the same trailer whatever the plural form.
        /// </summary>
        private static readonly string[] Base = new[] { StringTable.ao(), StringTable.ao(), StringTable.ao() };
        private static readonly string[] Thousands = new[] { StringTable.CZq(), StringTable.CZR(), StringTable.CZr() };
        private static readonly string[] Millions = new[] { StringTable.CZS(), StringTable.CZs(), StringTable.CZT() };
        private static readonly string[] Billions = new[] { StringTable.CZt(), StringTable.CZU(), StringTable.CZu() };
        private static readonly string[] Trillions = new[] { StringTable.CZV(), StringTable.CZv(), StringTable.CZW() };
        private static readonly string[] Quadrillions = new[] { StringTable.CZw(), StringTable.CZX(), StringTable.CZx() };

        /// <summary>
        /// Renders only value % 1000. For 347: the hundreds index is 3, and 47 is 20 or more, so
        /// Numbers0[4] is followed by the unit word for 7. For 512: the hundreds index is 5,
        /// followed by NumbersDec[12]. A zero group returns empty, so its scale word is left out
        /// too.
        /// </summary>
        private static string FormatTriplet(double value, string[] forms, bool gender = false)
        {
            double triplet = value % 1000;

            if (0 == triplet)
                return string.Empty;

            var triple = new StringBuilder(Numbers000[(int)Math.Truncate(triplet / 100)]);
            if (triplet % 100 < 20)
            {
                triple.Append(GetUnitWord((int)Math.Truncate(triplet % 100), gender));
            }
            else
            {
                triple.Append(Numbers0[(int)Math.Truncate(triplet % 100 / 10)]);
                triple.Append(GetUnitWord((int)Math.Truncate(triplet % 10), gender));
            }

            // The plural form depends on the whole triplet value, which is passed with the group's
            // three forms. StringTable.d() is appended after the scale word.
            triple.Append(TextUtils.SelectPluralForm((int)Math.Truncate(triplet), forms));

            if (triple.Length != 0)
                triple.Append(StringTable.d());

            return triple.ToString();
        }

        /// <summary>
        /// When gender is set, 1 and 2 are replaced by StringTable.Cyx() and StringTable.CyY().
        /// ToWords sets it only for the thousands group.
        /// </summary>
        private static string GetUnitWord(int number, bool gender = false)
        {
            var result = NumbersDec[number];
            if (gender)
            {
                if (number == 1)
                    result = StringTable.Cyx();
                if (number == 2)
                    result = StringTable.CyY();
            }
            return result;
        }

        private static string ToTrimmedString(StringBuilder stringBuilder)
        {
            return stringBuilder.ToString().Trim();
        }

        public static string ToWords(decimal value)
        {
            return ToWords((double)value);
        }

        public static string ToWords(int value)
        {
            return ToWords((double)value);
        }

        public static string ToWords(double value)
        {
            var result = new StringBuilder();
            // The sign and fraction are discarded, so -1234.9 is handled as 1234. Zero yields an
            // empty string.
            value = Math.Truncate(Math.Abs(value));
            if (0 == value)
                return string.Empty;

            result.Append(FormatTriplet(value, Base));
            value = Math.Truncate(value / 1000);
            // value is a non-negative whole number, so this test holds only when no higher groups
            // remain. For 2005001: group 1 is rendered, 2005 continues to thousands 5, then 2
            // gives millions 2, and the remaining 0 returns.
            if (value % 1000 == 0 && value < 1000)
                return ToTrimmedString(result);

            result.Insert(0, FormatTriplet(value, Thousands, true));
            value = Math.Truncate(value / 1000);
            if (value % 1000 == 0 && value < 1000)
                return ToTrimmedString(result);

            result.Insert(0, FormatTriplet(value, Millions));
            value = Math.Truncate(value / 1000);
            if (value % 1000 == 0 && value < 1000)
                return ToTrimmedString(result);

            result.Insert(0, FormatTriplet(value, Billions));

            value = Math.Truncate(value / 1000);
            if (value % 1000 == 0 && value < 1000)
                return ToTrimmedString(result);

            result.Insert(0, FormatTriplet(value, Trillions));
            value = Math.Truncate(value / 1000);
            if (value % 1000 == 0 && value < 1000)
                return ToTrimmedString(result);

            result.Insert(0, FormatTriplet(value, Quadrillions));

            return ToTrimmedString(result);
        }
    }
}
