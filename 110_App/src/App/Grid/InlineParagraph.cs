using System;
using System.Windows;
using System.Windows.Documents;
using App.Resources;

namespace App.Grid
{
    /// <summary>
    /// Extends the Paragraph class to implement syntax highlighting on the 
    /// Text Property, similar in behaviour to the InlineTextBlock
    /// </summary>
    public class InlineParagraph : Paragraph
    {
        /// <summary>
        /// Registered under the same property name as InlineTextBlock but with its own owner type,
        /// so the two registrations do not collide.
        /// </summary>
        public static readonly DependencyProperty MarkupProperty = DependencyProperty.Register(StringTable.Lz(), typeof(string), typeof(InlineParagraph), new PropertyMetadata(new PropertyChangedCallback(OnMarkupTextChanged)));

        public string MarkupText
        {
            get { return (String)GetValue(MarkupProperty); }
            set { SetValue(MarkupProperty, value); }
        }

        private static void OnMarkupTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Reuses InlineTextBlock's parser on the paragraph's inlines; as there, the cast
            // assumes the owner is an InlineParagraph.
            InlineTextBlock.ApplyMarkup((d as InlineParagraph).Inlines, d, e);
        }
    }
}
