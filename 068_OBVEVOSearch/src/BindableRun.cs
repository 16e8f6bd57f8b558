/*
 * Gives a WPF Run a BoundText dependency property whose change callback copies each new value into
 * Text, so binding BoundText updates the displayed text.
 */
using System.Windows;
using System.Windows.Documents;

namespace OBVEVO.Search
{
    public class BindableRun : Run
    {
        public string BoundText
        {
            get { return (string)GetValue(BoundTextProperty); }
            set { SetValue(BoundTextProperty, value); }
        }

        public static readonly DependencyProperty BoundTextProperty = DependencyProperty.Register("BoundText", typeof(string), typeof(BindableRun), new PropertyMetadata(OnBoundTextChanged));

        /// <summary>
        /// Runs only when BoundText changes, and Text set directly afterwards is not copied back
        /// into BoundText.
        /// </summary>
        private static void OnBoundTextChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs args)
        {
            ((Run)dependencyObject).Text = (string)args.NewValue;
        }
    }
}
