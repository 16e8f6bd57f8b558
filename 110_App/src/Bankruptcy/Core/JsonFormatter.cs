/*
 * Pretty-prints an object. ObjectExtensions.ToJson first turns it into compact JSON, and Format
 * then walks that text one character at a time. Format adds line breaks and indentation around
 * brackets and commas, and a separator after colons. An inString flag, toggled by unescaped
 * quotes, leaves characters inside string values untouched. FormatState holds the output builder
 * and lazily cached delegates that append the indentation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using App.Resources;

namespace Bankruptcy.Core
{
    public static class JsonFormatter
    {
        public static string Format(object value)
        {
            var state = new FormatState();
            string json = ObjectExtensions.ToJson(value);
            // depth counts brackets opened but not yet closed. Balanced JSON keeps it at zero or
            // more, which Enumerable.Range needs for its count.
            int depth = 0;
            bool inString = false;
            state.Builder = new StringBuilder();
            for (int index = 0; index < json.Length; index++)
            {
                char ch = json[index];
                switch (ch)
                {
                    // Outside a string, an opening bracket is followed by a newline, then depth
                    // rises and that many indent units are added. Example: {"a":[1,2]} becomes {
                    // on its own line, then a line with one unit holding "a": with the key
                    // separator and [. Next come two-unit lines for 1, and 2, then ] on a one-unit
                    // line and } on a line with none.
                    case '\u005B':
                    case '\u007B':
                        state.Builder.Append(ch);
                        if (inString)
                        {
                            continue;
                        }
                        state.Builder.AppendLine();
                        IEnumerable<int> openRange = Enumerable.Range(0, depth = depth + 1);
                        Action<int> openAction = state.OpenIndentAction;
                        // The delegate is created on first use and reused for later brackets.
                        if (openAction == null)
                        {
                            openAction = (state.OpenIndentAction = new Action<int>(state.AppendOpenIndent));
                        }
                        EnumerableExtensions.ForEach<int>(openRange, openAction);
                        continue;
                    case '\u005D':
                    case '\u007D':
                        // Outside a string, a closing bracket gets a newline and the reduced
                        // depth's indent before it, so it lines up with the line that opened it.
                        if (!inString)
                        {
                            state.Builder.AppendLine();
                            IEnumerable<int> closeRange = Enumerable.Range(0, depth = depth - 1);
                            Action<int> closeAction = state.CloseIndentAction;
                            if (closeAction == null)
                            {
                                closeAction = (state.CloseIndentAction = new Action<int>(state.AppendCloseIndent));
                            }
                            EnumerableExtensions.ForEach<int>(closeRange, closeAction);
                        }
                        state.Builder.Append(ch);
                        continue;
                    case '"':
                        {
                            state.Builder.Append(ch);
                            // Counts the backslashes just before the quote. One backslash means
                            // the quote is escaped and inString stays as it is; two mean an
                            // escaped backslash, so the quote still toggles inString.
                            bool escaped = false;
                            int position = index;
                            while (position > 0 && json[position = position - 1] == '\\')
                            {
                                escaped = !escaped;
                            }
                            if (escaped)
                            {
                                continue;
                            }
                            inString = !inString;
                            continue;
                        }
                    case ',':
                        state.Builder.Append(ch);
                        if (inString)
                        {
                            continue;
                        }
                        // A comma outside a string starts a new line at the current depth.
                        state.Builder.AppendLine();
                        IEnumerable<int> separatorRange = Enumerable.Range(0, depth);
                        Action<int> separatorAction = state.SeparatorAction;
                        if (separatorAction == null)
                        {
                            separatorAction = (state.SeparatorAction = new Action<int>(state.AppendSeparator));
                        }
                        EnumerableExtensions.ForEach<int>(separatorRange, separatorAction);
                        continue;
                    case ':':
                        state.Builder.Append(ch);
                        if (inString)
                        {
                            continue;
                        }
                        // Colons inside strings are left alone; a key's colon gets
                        // StringTable.KeySeparator after it.
                        state.Builder.Append(StringTable.KeySeparator());
                        continue;
                    default:
                        state.Builder.Append(ch);
                        continue;
                }
            }
            return state.Builder.ToString();
        }

        /// <summary>
        /// Each append method ignores its level argument and adds one unit, so ForEach over
        /// Range(0, n) adds n units.
        /// </summary>
        private sealed class FormatState
        {
            public StringBuilder Builder;

            public Action<int> OpenIndentAction;

            public Action<int> CloseIndentAction;

            public Action<int> SeparatorAction;

            public FormatState()
            {
            }

            internal void AppendOpenIndent(int level)
            {
                this.Builder.Append(StringTable.CachedString927());
            }

            internal void AppendCloseIndent(int level)
            {
                this.Builder.Append(StringTable.CachedString927());
            }

            internal void AppendSeparator(int level)
            {
                this.Builder.Append(StringTable.CachedString927());
            }
        }
    }
}
