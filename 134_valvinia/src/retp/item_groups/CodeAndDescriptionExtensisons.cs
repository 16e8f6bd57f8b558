/*
 * Reads the CodeAndDescriptionAttribute on an EfrsbClassifier enum member through reflection and
 * returns its Code, or an empty string when that member has no such attribute.
 */
using System;
using System.Reflection;

namespace valvinia.retp.item_groups
{
    public static class CodeAndDescriptionExtensisons
    {
        public static string GetEfrsbCode(this EfrsbClassifier classifier)
        {
            // Only a value matching a named member finds a field here.
            FieldInfo fi =
                classifier.GetType().GetField(classifier.ToString());
            CodeAndDescriptionAttribute[] attributes =
                (CodeAndDescriptionAttribute[])fi.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), false);

            if (attributes != null &&
                attributes.Length > 0)
                return attributes[0].Code;
            else
                return String.Empty;
        }
    }
}
