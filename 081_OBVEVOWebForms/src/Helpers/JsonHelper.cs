/*
 * Pretty-prints an object as JSON. FormatJson serializes it with ToJsonString, then walks the text
 * one character at a time. It adds line breaks and four-space indents around brackets and commas,
 * and a space after colons. It also tracks whether it is inside a string literal, so punctuation
 * inside values is left unchanged. Extensions.ForEach writes each indent, and GetDescription reads
 * a type's DescriptionAttribute.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace OBVEVO.WebForms.Helpers
{
    public static class JsonHelper
    {
        private const string IndentString = "    ";

        public static string FormatJson(object obj)
        {
            string json = obj.ToJsonString();
            int indentation = 0;
            bool quoted = false;
            var sb = new StringBuilder();

            for (int i = 0; i < json.Length; i++)
            {
                var ch = json[i];
                // indentation counts open brackets, and a closing bracket lowers it before writing
                // so it lines up with its opener. For example, {"a":1} becomes {, a newline, four
                // spaces, "a": 1, a newline, and }.
                switch (ch)
                {
                    case '{':
                    case '[':
                        sb.Append(ch);
                        if (!quoted)
                        {
                            sb.AppendLine();
                            Enumerable.Range(0, ++indentation).ForEach(item => sb.Append(IndentString));
                        }
                        break;
                    case '}':
                    case ']':
                        if (!quoted)
                        {
                            sb.AppendLine();
                            // If closing brackets ever outnumber opening ones, the count passed to
                            // Range goes negative and Range throws ArgumentOutOfRangeException.
                            Enumerable.Range(0, --indentation).ForEach(item => sb.Append(IndentString));
                        }
                        sb.Append(ch);
                        break;
                    case '"':
                        sb.Append(ch);
                        bool escaped = false;
                        // A quote counts as escaped only when an odd number of backslashes come
                        // before it. In "a\"b" the inner quote has one backslash, so quoted stays
                        // set. With two backslashes they escape each other, and the quote toggles
                        // quoted.
                        var index = i;
                        while (index > 0 && json[--index] == '\\')
                            escaped = !escaped;
                        if (!escaped)
                            quoted = !quoted;
                        break;
                    case ',':
                        sb.Append(ch);
                        if (!quoted)
                        {
                            sb.AppendLine();
                            Enumerable.Range(0, indentation).ForEach(item => sb.Append(IndentString));
                        }
                        break;
                    case ':':
                        sb.Append(ch);
                        if (!quoted)
                            sb.Append(" ");
                        break;
                    default:
                        sb.Append(ch);
                        break;
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Returns the Description of the first DescriptionAttribute declared directly on the type,
        /// ignoring inherited ones, or null when there is none.
        /// </summary>
        static string GetDescription(this Type type)
        {
            var attr = (DescriptionAttribute[])type.GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attr.Length == 0)
            {
                return null;
            }
            return attr[0].Description;
        }
    }

    public static class Extensions
    {
        /// <summary>
        /// This extension method adds .ForEach extension method
        /// to any enumerable type. we are using it mainly
        /// to bring List<T>.ForEach functionality to
        /// custom extensions like IEnumerable<T>.Union
        /// which does not support ForEach naitivly
        /// </summary>
        /// <typeparam name="T">Type</typeparam>
        /// <param name="ie">Enumerable param</param>
        /// <param name="action">Action to perform on each item</param>
        public static void ForEach<T>(this System.Collections.Generic.IEnumerable<T> ie, Action<T> action)
        {
            foreach (var i in ie)
            {
                action(i);
            }
        }
    }
}
