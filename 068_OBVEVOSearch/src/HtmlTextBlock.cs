/*
 * Renders a small markup language into WPF inline content: a string set on the Html dependency
 * property is split by a regex into plain, bold, italic and grey italic runs and line breaks.
 * HtmlTextBlock and HtmlParagraph each register their own Html property, and both change callbacks
 * funnel into the shared static RenderInlines, which rebuilds the target's inline collection from
 * scratch on every change.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Text.RegularExpressions;

namespace OBVEVO.Search
{
    public class HtmlTextBlock : TextBlock
    {
        /// <summary>
        /// The change callback fires whenever the value changes, which keeps the displayed inlines
        /// in step with Html.
        /// </summary>
        public static readonly DependencyProperty HtmlProperty =
            DependencyProperty.Register("Html", typeof(string), typeof(HtmlTextBlock), new PropertyMetadata(Html_PropertyChanged));

        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        private static void Html_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RenderInlines((d as HtmlTextBlock).Inlines, d, e);
        }

        internal static void RenderInlines(InlineCollection inlines, DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Clearing first means a null value leaves the element empty rather than showing stale
            // text.
            inlines.Clear();
            string htmlstring = (string)e.NewValue;
            if (htmlstring == null) return;
            // смотрим на наличие форматирования
            string pattern = string.Format(@"(<(?<sim1>B|I|IGRAY)>(?'text'.*?)</(?<sim2>B|I|IGRAY)>)|({0})", Environment.NewLine);
            var m = Regex.Matches(htmlstring, pattern);
            if (m.Count > 0)
            {
                int stindex = 0;
                string s;
                string s1;
                foreach (Match mm in m)
                {
                    // если пометка не симметричная, то пропускаем ее (чтобы показать ее в явном виде)
                    // также пропускаем неудавшиеся пометки
                    if (mm.Groups["sim1"].Value != mm.Groups["sim2"].Value && mm.Value != Environment.NewLine) continue;
                    // Text between the previous match's end and this match is emitted unformatted.
                    s = htmlstring.Substring(stindex, mm.Index - stindex);
                    if (s.Length > 0) inlines.Add(new Run() { Text = s });
                    if (mm.Value == Environment.NewLine) inlines.Add(new LineBreak()); else
                    {
                        s = mm.Groups["text"].Value;
                        s1 = mm.Groups["sim1"].Value;
                        if (s.Length > 0)
                        {
                            switch (s1)
                            {
                                case "B": inlines.Add(new Run() { Text = s, FontWeight = FontWeights.Bold }); break;
                                case "I": inlines.Add(new Run() { Text = s, FontStyle = FontStyles.Italic }); break;
                                case "IGRAY": inlines.Add(new Run() { Text = s, FontStyle = FontStyles.Italic, Foreground = Brushes.Gray }); break;
                                default: inlines.Add(new Run() { Text = s }); break;
                            }
                        }
                    }
                    // Example: for "a<B>b</B>c" the match starts at 1 with length 8. This gives
                    // the run "a", then bold "b", then stindex 9 and a final run "c".
                    stindex = mm.Index + mm.Length;
                }
                s = htmlstring.Substring(stindex);
                // The remainder is added even when it is empty.
                inlines.Add(new Run() { Text = s });
            }
            else
            {
                string s = htmlstring;
                inlines.Add(new Run() { Text = s });
            }
        }
    }

    // параграф, который содержит html-текст
    public class HtmlParagraph : Paragraph
    {
        public static readonly DependencyProperty HtmlProperty =
            DependencyProperty.Register("Html", typeof(string), typeof(HtmlParagraph), new PropertyMetadata(Html_PropertyChanged));

        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        /// <summary>
        /// Same rendering as HtmlTextBlock, but into a paragraph's inlines for use in a flow
        /// document.
        /// </summary>
        private static void Html_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            HtmlTextBlock.RenderInlines((d as HtmlParagraph).Inlines, d, e);
        }
    }

}
