/*
 * Turns a personal property item's ItemInfo JSON into display text or a number, chosen by the
 * title of the item's group. Both public methods parse ItemInfo into a key/value map. Most groups
 * read one shared key, and one group reads a different key. GetGroupedValue sends the raw value to
 * a per-group formatter that maps known codes to localized text. ParseItemNumber reads the same
 * keys as integers. Errors are logged and turned into an empty string or 0 instead of being
 * thrown.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using App.Resources;

namespace App.Mail.Tracking
{
    internal class PersonalPropertyFormatter
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(PersonalPropertyFormatter));

        /// <summary>
        /// A null group returns an empty string before any parsing. A title that matches no group
        /// also ends with an empty string.
        /// </summary>
        internal static string GetGroupedValue(PersonalPropertyItem item, PersonalPropertyGroup group)
        {
            if (group == null)
                return string.Empty;
            try
            {
                string value = string.Empty;
                Dictionary<string, object> values = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                // A missing key or a JSON null both leave value empty, which each formatter then
                // treats as an unknown code.
                if (values.ContainsKey(StringTable.vy()) && values[StringTable.vy()] != null)
                {
                    value = values[StringTable.vy()].ToString();
                }
                else
                {
                    value = string.Empty;
                }
                string title = group.Title;
                if (title == StringTable.atG())
                    return FormatFirstGroup(value);
                if (title == StringTable.atg())
                    return FormatSecondGroup(value);
                // This group ignores the shared key and reads its own key. A JSON null under that
                // key makes ToString throw, which is caught and gives an empty string.
                if (title == StringTable.atH())
                {
                    value = values.ContainsKey(StringTable.BPL()) ? values[StringTable.BPL()].ToString() : string.Empty;
                    return FormatThirdGroup(value);
                }
                if (title == StringTable.ath())
                    return FormatFourthGroup(value);
                if (title == StringTable.Bpw())
                    return FormatFifthGroup(value);
                if (title == StringTable.ati())
                    return FormatSixthGroup(value);
                if (title == StringTable.atJ())
                    return FormatSeventhGroup(value);
                if (title == StringTable.atj())
                    return FormatEighthGroup(value);
            }
            catch (Exception e)
            {
                // Parse errors and a null ItemInfo map land here, so callers never see an
                // exception.
                Log.ErrorFormat(StringTable.bgA(), e);
            }
            return string.Empty;
        }

        /// <summary>
        /// Maps known codes to localized text. An unknown code, including empty, gets the same text
        /// as the last explicit case.
        /// </summary>
        private static string FormatFirstGroup(string value)
        {
            if (value == StringTable.LocalText511())
                return StringTable.BpH();
            if (value == StringTable.aGo())
                return StringTable.atk();
            if (value == StringTable.Bpa())
                return StringTable.atL();
            if (value == StringTable.ra())
                return StringTable.atl();
            if (value == StringTable.rA())
                return StringTable.atM();
            return StringTable.atM();
        }

        /// <summary>
        /// An unknown code falls back to the same text as the last listed code.
        /// </summary>
        private static string FormatSecondGroup(string value)
        {
            if (value == StringTable.LocalText511())
                return StringTable.ato();
            if (value == StringTable.aGo())
                return StringTable.atP();
            if (value == StringTable.Bpa())
                return StringTable.atp();
            if (value == StringTable.ra())
                return StringTable.atQ();
            if (value == StringTable.rA())
                return StringTable.atq();
            if (value == StringTable.awK())
                return StringTable.atR();
            if (value == StringTable.Bpn())
                return StringTable.atr();
            return StringTable.atr();
        }

        /// <summary>
        /// Only one code gets its own text. Every other value, including empty, gets the second
        /// text.
        /// </summary>
        private static string FormatThirdGroup(string value)
        {
            if (value == StringTable.aGo())
                return StringTable.BPK();
            if (value == StringTable.LocalText511())
                return StringTable.BPr();
            return StringTable.BPr();
        }

        /// <summary>
        /// The fourth, fifth, seventh and eighth groups always yield an empty string, whatever the
        /// value.
        /// </summary>
        private static string FormatFourthGroup(string value)
        {
            return string.Empty;
        }

        private static string FormatFifthGroup(string value)
        {
            return string.Empty;
        }

        private static string FormatSixthGroup(string value)
        {
            if (value == StringTable.LocalText511())
                return StringTable.atm();
            if (value == StringTable.aGo())
                return StringTable.atN();
            if (value == StringTable.Bpa())
                return StringTable.atn();
            if (value == StringTable.ra())
                return StringTable.atO();
            return StringTable.atO();
        }

        private static string FormatSeventhGroup(string value)
        {
            return string.Empty;
        }

        private static string FormatEighthGroup(string value)
        {
            return string.Empty;
        }

        /// <summary>
        /// Follows the same key choice as GetGroupedValue. A stored 12 yields 12, while text such
        /// as "abc" or a missing key yields 0. A null group or null map throws inside the try and
        /// also yields 0.
        /// </summary>
        internal static int ParseItemNumber(PersonalPropertyItem item, PersonalPropertyGroup group)
        {
            try
            {
                Dictionary<string, object> values = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                if (group.Title == StringTable.atH())
                {
                    if (values.ContainsKey(StringTable.BPL()))
                    {
                        int number;
                        // The TryParse result can be ignored because a failed parse sets number to
                        // 0.
                        int.TryParse(values[StringTable.BPL()].ToString(), out number);
                        return number;
                    }
                    else
                    {
                        return 0;
                    }
                }
                else
                {
                    if (values.ContainsKey(StringTable.vy()))
                    {
                        int number = 0;
                        if (int.TryParse(values[StringTable.vy()].ToString(), out number))
                        {
                            return number;
                        }
                        else
                        {
                            return 0;
                        }
                    }
                    else
                    {
                        return 0;
                    }
                }
            }
            catch (Exception e)
            {
                Log.ErrorFormat(StringTable.bga(), e);
                return 0;
            }
        }
    }
}
