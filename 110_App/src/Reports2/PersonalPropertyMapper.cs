/*
 * Reads the ItemInfo JSON of a personal property item and turns it into display text or an
 * integer. The rule is chosen by comparing the group's Title with the titles in StringTable.
 * ConvertItemValue takes the price entry, or the year entry for the third group, and hands it to
 * the matching per-group mapper; ParseIntValue returns the year for the third group and the price
 * for the others. Both catch every exception, log it, and return an empty string or zero.
 */
using App.Resources;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;

namespace Reports2
{
    internal class PersonalPropertyMapper
    {
        /// <summary>
        /// Shared by both entry points to log the exceptions they catch.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(PersonalPropertyMapper));

        internal static string ConvertItemValue(PersonalPropertyItem item, PersonalPropertyGroup propertyType)
        {
            // A missing group gives empty text before any JSON is read.
            if (propertyType == null)
            {
                return string.Empty;
            }
            try
            {
                var itemInfoPropertyValue = string.Empty;
                // Newtonsoft turns JSON numbers into long or double, so ToString below yields
                // their text form: a price of 1500 becomes "1500". A missing or null price becomes
                // empty text.
                var jsonItemInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                if (jsonItemInfo.ContainsKey(StringTable.PriceKey()) &&
                    jsonItemInfo[StringTable.PriceKey()] != null)
                {
                    itemInfoPropertyValue = jsonItemInfo[StringTable.PriceKey()].ToString();
                }
                else
                {
                    itemInfoPropertyValue = string.Empty;
                }

                var title = propertyType.Title;
                if (title == StringTable.PropertyGroupTitle1())
                {
                    return getGroup1Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle2())
                {
                    return getGroup2Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle3())
                {
                    // The third group ignores the price and reads the year instead. A key that is
                    // present with a null value throws here and ends in the catch, which returns
                    // empty text.
                    itemInfoPropertyValue = jsonItemInfo.ContainsKey(StringTable.YearKey()) ? jsonItemInfo[StringTable.YearKey()].ToString() : string.Empty;

                    return getGroup3Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle4())
                {
                    return getGroup4Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle5())
                {
                    return getGroup5Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle6())
                {
                    return getGroup6Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle7())
                {
                    return getGroup7Value(itemInfoPropertyValue);
                }
                if (title == StringTable.PropertyGroupTitle8())
                {
                    return getGroup8Value(itemInfoPropertyValue);
                }
                // A title that matches none of the eight group titles gives empty text.
                return string.Empty;
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.PriceLookupErrorFormat(), ex);
                return string.Empty;
            }
        }

        /// <summary>
        /// The value text is compared with StringTable keys in order. Text that matches none of
        /// them, empty text included, gets the same result as the last key.
        /// </summary>
        private static string getGroup1Value(string itemInfoPropertyValue)
        {
            if (itemInfoPropertyValue == StringTable.LocalText511())
                return StringTable.Group1Text1();
            if (itemInfoPropertyValue == StringTable.StateKey2())
                return StringTable.Group1Text2();
            if (itemInfoPropertyValue == StringTable.StateKey3())
                return StringTable.Group1Text3();
            if (itemInfoPropertyValue == StringTable.StateKey4())
                return StringTable.Group1Text4();
            if (itemInfoPropertyValue == StringTable.StateKey5())
                return StringTable.Group1Text5();
            return StringTable.Group1Text5();
        }

        /// <summary>
        /// Same scheme with seven keys; unmatched text maps to the seventh text.
        /// </summary>
        private static string getGroup2Value(string itemInfoPropertyValue)
        {
            if (itemInfoPropertyValue == StringTable.LocalText511())
                return StringTable.Group2Text1();
            if (itemInfoPropertyValue == StringTable.StateKey2())
                return StringTable.Group2Text2();
            if (itemInfoPropertyValue == StringTable.StateKey3())
                return StringTable.Group2Text3();
            if (itemInfoPropertyValue == StringTable.StateKey4())
                return StringTable.Group2Text4();
            if (itemInfoPropertyValue == StringTable.StateKey5())
                return StringTable.Group2Text5();
            if (itemInfoPropertyValue == StringTable.StateKey6())
                return StringTable.Group2Text6();
            if (itemInfoPropertyValue == StringTable.StateKey7())
                return StringTable.Group2Text7();
            return StringTable.Group2Text7();
        }

        /// <summary>
        /// Only the second key is singled out; any other year text, empty included, gives the
        /// second text.
        /// </summary>
        private static string getGroup3Value(string itemInfoPropertyValue)
        {
            if (itemInfoPropertyValue == StringTable.StateKey2())
                return StringTable.Group3Text1();
            return StringTable.Group3Text2();
        }

        /// <summary>
        /// Groups four, five, seven and eight give empty text whatever the value.
        /// </summary>
        private static string getGroup4Value(string itemInfoPropertyValue)
        {
            return string.Empty;
        }

        private static string getGroup5Value(string itemInfoPropertyValue)
        {
            return string.Empty;
        }

        /// <summary>
        /// Four keys; unmatched text maps to the fourth text.
        /// </summary>
        private static string getGroup6Value(string itemInfoPropertyValue)
        {
            if (itemInfoPropertyValue == StringTable.LocalText511())
                return StringTable.Group6Text1();
            if (itemInfoPropertyValue == StringTable.StateKey2())
                return StringTable.Group6Text2();
            if (itemInfoPropertyValue == StringTable.StateKey3())
                return StringTable.Group6Text3();
            if (itemInfoPropertyValue == StringTable.StateKey4())
                return StringTable.Group6Text4();
            return StringTable.Group6Text4();
        }

        private static string getGroup7Value(string itemInfoPropertyValue)
        {
            return string.Empty;
        }

        private static string getGroup8Value(string itemInfoPropertyValue)
        {
            return string.Empty;
        }

        /// <summary>
        /// A null group makes the Title read throw, and the catch turns that into zero, the same
        /// result as unparsable JSON.
        /// </summary>
        internal static int ParseIntValue(PersonalPropertyItem item, PersonalPropertyGroup propertyType)
        {
            try
            {
                var jsonItemInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                if (propertyType.Title == StringTable.PropertyGroupTitle3())
                {
                    if (jsonItemInfo.ContainsKey(StringTable.YearKey()))
                    {
                        int carYear;
                        // On failure TryParse sets carYear to zero, so "2015" gives 2015 and text
                        // that is not a whole number gives 0.
                        int.TryParse(jsonItemInfo[StringTable.YearKey()].ToString(), out carYear);
                        return carYear;
                    }
                    else
                    {
                        return 0;
                    }
                }
                else
                {
                    if (jsonItemInfo.ContainsKey(StringTable.PriceKey()))
                    {
                        var price = 0;
                        // int.TryParse accepts only whole numbers in int range. A price stored as
                        // 1500.5, or one above 2147483647, therefore gives 0 rather than a rounded
                        // or clipped value.
                        if (int.TryParse(jsonItemInfo[StringTable.PriceKey()].ToString(), out price))
                        {
                            return price;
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
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.YearLookupErrorFormat(), ex);
                return 0;
            }
        }
    }
}
