/*
 * Lets fields of ArbitralDecreeType carry a decree name in an attribute and reads that name back
 * by reflection.
 */
using System;
using System.Linq;

namespace Interop.Elrolor.Model
{
    public class EfrsbArbitralDecreeAttribute : Attribute
    {                            
        public string ArbitralDecreeName { get; private set; }

        public EfrsbArbitralDecreeAttribute(string arbitralDecreeText)
        {
            ArbitralDecreeName = arbitralDecreeText;
        }
    }

    public static class ArbitralDecreeTypeExtension
    {
        public static TAttribute GetAttribute<TAttribute>(this ArbitralDecreeType val) where TAttribute : Attribute
        {
            // Looks up the field whose name equals the value's text, so the value must be a named
            // member. A member without the attribute gives null.
            return val.GetType()
                .GetField(val.ToString())
                .GetCustomAttributes(false)
                .OfType<TAttribute>()
                .SingleOrDefault();
        }

        /// <summary>
        /// Returns an empty string when the member has no EfrsbArbitralDecreeAttribute.
        /// </summary>
        public static string GetArbitralDecreeName(this ArbitralDecreeType val) => val.GetAttribute<EfrsbArbitralDecreeAttribute>()?.ArbitralDecreeName ?? string.Empty;
    }
}
