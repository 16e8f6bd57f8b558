/*
 * Defines an attribute carrying a display name and a font value for CustomeFontType members, and
 * extensions that read it back by reflection. GetDisplayName and GetFontValue both go through
 * GetAttribute and return an empty string when the member has no attribute.
 */
using System;
using System.Linq;

namespace OBVEVO.Domain.ManagerReportPreview
{
    public class CustomeFontTypeAttribute : Attribute
    {

        public string DisplayName { get; private set; }
        public string FontValue { get; private set; }

        /// <summary>
        /// Chains to the one-argument form, so both DisplayName and FontValue become empty strings.
        /// </summary>
        public CustomeFontTypeAttribute() : this(string.Empty) {}

        /// <summary>
        /// Reuses the display name as the font value: [CustomeFontType("Arial")] gives DisplayName
        /// "Arial" and FontValue "Arial".
        /// </summary>
        public CustomeFontTypeAttribute(string displayName) : this(displayName, displayName) 
        {
        }

        public CustomeFontTypeAttribute(string displayName, string fontValue)
        {
            this.DisplayName = displayName;
            this.FontValue = fontValue;
        }
    }

    public static class CustomeFontTypeExtension
    {
        public static T GetAttribute<T>(this CustomeFontType val) where T : CustomeFontTypeAttribute
        {
            // Looks up the enum field whose name ToString returns, then returns its single
            // attribute of type T, or null when the field has none.
            return val.GetType().GetField(val.ToString()).GetCustomAttributes(false).OfType<T>().SingleOrDefault();
        }

        public static string GetDisplayName(this CustomeFontType val)
        {
            CustomeFontTypeAttribute attribute = val.GetAttribute<CustomeFontTypeAttribute>();
            return attribute?.DisplayName ?? string.Empty;
        }

        public static string GetFontValue(this CustomeFontType val)
        {
            CustomeFontTypeAttribute attribute = val.GetAttribute<CustomeFontTypeAttribute>();
            return attribute?.FontValue ?? string.Empty;
        }

    }
}
