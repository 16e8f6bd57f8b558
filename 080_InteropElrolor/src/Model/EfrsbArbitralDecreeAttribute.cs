/*
 * Attaches a decree name to members of ArbitralDecreeType. Extension methods read it back through
 * reflection on the enum field that has the value's name.
 */
using System;
using System.Linq;

namespace Interop.Elrolor.Model
{
    public class EfrsbArbitralDecreeAttribute : Attribute
    {
        private string arbitralDecreeName;
        public string ArbitralDecreeName
        {
            get
            {
                return arbitralDecreeName;
            }
            private set
            {
                arbitralDecreeName = value;
            }
        }

        public EfrsbArbitralDecreeAttribute(string arbitralDecreeText)
        {
            ArbitralDecreeName = arbitralDecreeText;
        }
    }

    public static class ArbitralDecreeTypeExtension
    {
        public static TAttribute GetAttribute<TAttribute>(this ArbitralDecreeType val) where TAttribute : Attribute
        {
            // Looks up the enum field whose name equals the value's text and returns its single
            // attribute of the requested type, or null if it has none.
            return val.GetType().GetField(val.ToString()).GetCustomAttributes(false).OfType<TAttribute>().SingleOrDefault();
        }

        public static string GetArbitralDecreeName(this ArbitralDecreeType val)
        {
            var attribute = val.GetAttribute<EfrsbArbitralDecreeAttribute>();
            // Members without the attribute yield an empty string.
            return attribute == null ? string.Empty : attribute.ArbitralDecreeName;
        }
    }
}
