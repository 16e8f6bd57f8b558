using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Text.RegularExpressions;

namespace OBVEVO.Common.CS.UI
{
    /// <summary>
    /// Элемент - текст очень похож по своим свойствам и методам на те, что применяются в показе данных с использованием HTML.
    /// То есть кроме обычных текстовых свойств - еще используются специальные HTML символы-метки. 
    /// Метки обрабатываются отдельно, а коллекция элемента - TextBlock для большей простоты и скорости работы.
    /// </summary>
    /// 
    #region Поддерживаемые HTML метки:
    /******************
   /	* <B></B> - Текст выделен
   /	* полужирным начертанием (до тех пор, пока не встретиться тег</B>)
   /* <I></I> - Текст выделен
   /	* курсивным начертанием (до тех пор, пока не встретиться тег</I>)
   /* <IGRAY></IGRAY> - Текст выделен
   /	* курсивным начертанием (до тех пор, пока не встретиться тег</IGRAY>)*/
    #endregion

    public class HtmlTextBlock : TextBlock
    {
        #region Public

        #region Public Properties

        public static readonly DependencyProperty HtmlProperty = DependencyProperty.Register("Html",
                                                                                              typeof(string), typeof(HtmlTextBlock),
                                                                                                new PropertyMetadata(RefreshInlines));
        // Сет и Гет на текст. Устанавливаем - меняем текстовое свойство элемента HTML текстблока.
        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        #endregion

        #region Public Methods

        private static void RefreshInlines(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RefreshInlines(((HtmlTextBlock)d).Inlines, d, e);
        }

        /// <summary>
        /// Shared with HtmlParagraph. Every change rebuilds the inlines from scratch, and null
        /// leaves them empty.
        /// </summary>
        internal static void RefreshInlines(InlineCollection inlines, DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            inlines.Clear();
            string strContent = (string)e.NewValue;

            if (strContent == null) return;

            // Matches either a tag pair with the shortest possible content or a line break. The
            // dot never matches a newline character, so a tagged span must stay on one line, and
            // tags cannot nest.
            string pattern = string.Format(@"(<(?<sim1>B|I|IGRAY)>(?'text'.*?)</(?<sim2>B|I|IGRAY)>)|({0})", Environment.NewLine);


            MatchCollection ms = Regex.Matches(strContent, pattern);
            if (ms.Count != 0) // если есть метки
            {
                int ind = 0;
                foreach (Match m in ms)
                {

                    // A pair whose closing tag differs from its opening tag, as in
                    // "<B>a<I>b</I></B>", is skipped without moving ind, so its markup appears as
                    // plain text in the next run.
                    if (m.Groups["sim1"].Value == m.Groups["sim2"].Value || m.Value == Environment.NewLine)  //если прошли все проверки
                    {
                        string firststr = strContent.Substring(ind, m.Index - (ind));
                        // Plain text between accepted matches becomes an unformatted run. An empty
                        // gap adds none.
                        if (firststr.Length > 0) inlines.Add(new Run() { Text = firststr });

                        if (m.Value == Environment.NewLine)
                            inlines.Add(new LineBreak());
                        else
                        {
                            firststr = m.Groups["text"].Value;
                            string sim_type = m.Groups["sim1"].Value;
                            // Empty tags such as "<B></B>" add nothing.
                            if (firststr.Length > 0)
                            {
                                switch (sim_type)
                                {
                                    case "B":
                                        inlines.Add(new Run { Text = firststr, FontWeight = FontWeights.Bold }); break;
                                    case "I":
                                        inlines.Add(new Run { Text = firststr, FontStyle = FontStyles.Italic }); break;
                                    case "IGRAY":
                                        inlines.Add(new Run { Text = firststr, FontStyle = FontStyles.Italic, Foreground = Brushes.Gray }); break;
                                    default:
                                        inlines.Add(new Run { Text = firststr }); break;
                                }
                            }
                        }
                        ind = m.Index + m.Length;

                    }
                }
                // The text after the last accepted match is always added, even when empty.
                // Entities are never decoded, so "&amp;" shows as written.
                string laststr = strContent.Substring(ind);
                inlines.Add(new Run() { Text = laststr });
            }
            else
            {

                string strValue = strContent;
                inlines.Add(new Run() { Text = strValue });

            }
        }

        #endregion

        #endregion
    }

    public class HtmlParagraph : Paragraph
    {
        #region Public

        #region Public Properties

        public static readonly DependencyProperty HtmlProperty = DependencyProperty.Register("Html",
                                                                                              typeof(string), typeof(HtmlParagraph),
                                                                                                new PropertyMetadata(RefreshInlines));
        // Сет и Гет на текст. Устанавливаем - меняем текстовое свойство элемента HTML текстблока.
        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        #endregion

        #region Public Methods

        private static void RefreshInlines(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Uses the same parser, so a paragraph renders markup exactly as HtmlTextBlock does.
            HtmlTextBlock.RefreshInlines(((HtmlParagraph)d).Inlines, d, e);
        }

        #endregion

        #endregion
    }
}
