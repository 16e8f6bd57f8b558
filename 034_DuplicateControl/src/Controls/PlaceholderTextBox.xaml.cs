/*
 * A user control exposing two bindable string properties, a placeholder and a text, each backed by
 * a dependency property whose registered name is read from string resources.
 */
using System.Windows;
using System.Windows.Controls;

namespace DuplicateControl.Controls
{
    public partial class PlaceholderTextBox : UserControl
    {
        /// <summary>
        /// The placeholder defaults to null, so nothing is shown until a value is bound or set.
        /// </summary>
        public static readonly DependencyProperty PlaceholderProperty =
                                        DependencyProperty.Register(Localization.StringResources.GetString67(), typeof(string), typeof(PlaceholderTextBox),
                                        new PropertyMetadata(null));

        /// <summary>
        /// Text starts from a resource-supplied default rather than null.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
                                        DependencyProperty.Register(Localization.StringResources.GetString68(), typeof(string), typeof(PlaceholderTextBox),
                                        new PropertyMetadata(Localization.StringResources.GetString69()));

        public PlaceholderTextBox()
        {
            InitializeComponent();
        }

        public string Placeholder
        {
            get => (string)GetValue(PlaceholderProperty);
            set => SetValue(PlaceholderProperty, value);
        }

        public string Text
        {
            get => (string)GetValue(TextProperty);
            set => SetValue(TextProperty, value);
        }
    }
}
