/*
 * Turns a markup string into WPF inline content. Setting MarkupText fires the changed callback,
 * which rebuilds Inlines from the new value. ApplyMarkup does the regex parsing and is also called
 * by InlineParagraph, so both controls render markup the same way.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Text.RegularExpressions;
using App.Resources;

namespace App.Grid
{
    public class InlineTextBlock : TextBlock
    {
        /// <summary>
        /// WPF raises this callback only when the value actually changes, so assigning the same
        /// string again does not rebuild the inlines.
        /// </summary>
        public static readonly DependencyProperty MarkupProperty = DependencyProperty.Register(StringTable.Lz(), typeof(string), typeof(InlineTextBlock), new PropertyMetadata(new PropertyChangedCallback(InlineTextBlock.OnMarkupTextChanged)));

        public string MarkupText
        {
            get { return (String)GetValue(MarkupProperty); }
            set { SetValue(MarkupProperty, value); }
        }

        private static void OnMarkupTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            InlineTextBlock.ApplyMarkup((d as InlineTextBlock).Inlines, d, e);
        }

        internal static void ApplyMarkup(InlineCollection inlines, DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Clearing first makes a new value replace the previous runs rather than add to them.
            // A null value therefore leaves the control empty.
            inlines.Clear();

            // get new value
            String str = (string)e.NewValue;
            if (str == null)
                return;
            // parse the string
            string groups = string.Format(StringTable.Lw(), Environment.NewLine);
            // The pattern is a StringTable format with Environment.NewLine substituted in, so line
            // breaks are matched along with styled spans.
            MatchCollection mc = Regex.Matches(str, groups);

            if (mc.Count > 0)
            {
                // interate results
                int pos = 0;
                foreach (Match m in mc)
                {
                    // A match is used only when two named groups hold equal text or when it is a
                    // bare newline. Other matches are skipped, and their text ends up in the next
                    // plain run.
                    if (m.Groups[StringTable.LX()].Value == m.Groups[StringTable.Lx()].Value || m.Value == Environment.NewLine)
                    {
                        string part;

                        //Grab the data before the match
                        part = str.Substring(pos, m.Index - pos);
                        // Text between the cursor and the match becomes a plain Run. For example,
                        // with pos 0 and a match at index 5 of length 7, characters 0 to 4 go here
                        // and pos moves to 12.
                        if (part.Length > 0)
                            inlines.Add(new Run() { Text = part });

                        //If the match is a new line, form a line break
                        if (m.Value == Environment.NewLine)
                            inlines.Add(new LineBreak());
                        else
                        {
                            //Otherwise, another match was found.  Modify the appropriate text
                            part = m.Groups[StringTable.LY()].Value;
                            string group = m.Groups[StringTable.LX()].Value;

                            if (part.Length > 0)
                            {
                                // The group name selects bold, italic, or gray italic, and any
                                // other name gets an unstyled Run. Empty content adds no Run, but
                                // its markup is still consumed.
                                if (group == StringTable.Ly())
                                    inlines.Add(new Run() { Text = part, FontWeight = FontWeights.Bold });
                                else if (group == StringTable.CachedString971())
                                    inlines.Add(new Run() { Text = part, FontStyle = FontStyles.Italic });
                                else if (group == StringTable.LZ())
                                    inlines.Add(new Run() { Text = part, FontStyle = FontStyles.Italic, Foreground = Brushes.Gray });
                                else
                                    inlines.Add(new Run() { Text = part });
                            }
                        }

                        //Move the cursor
                        pos = (m.Index + m.Length);
                    }
                }

                // Everything after the last accepted match is added as a final Run, even when that
                // tail is empty.
                string last = str.Substring(pos);
                inlines.Add(new Run() { Text = last });
            }
            else
            {
                //Make one big chunk with no seperations
                string text = str;

                inlines.Add(new Run() { Text = text });
            }
        }
    }
}
