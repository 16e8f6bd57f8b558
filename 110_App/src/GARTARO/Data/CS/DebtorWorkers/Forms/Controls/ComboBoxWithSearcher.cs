/*
 * An editable WPF combo box that opens its drop-down and refreshes a bound IDataSet<string> with
 * the search text as each character is typed. On selection changes and keyboard focus it moves the
 * text box caret toward the end. On focus it also opens the drop-down when text is present but the
 * data set holds no items.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Forms.Controls
{
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;

    using App.Data5;
    using App.Resources;

    public class ComboBoxWithSearcher : ComboBox
    {
        /// <summary>
        /// Looked up in the template on every access. It is null until a template with that named
        /// part is applied, which is why each caller checks for null.
        /// </summary>
        private TextBox TextBox
        {
            get
            {
                return (Template?.FindName(StringTable.TextBoxPartName(), this) as TextBox);
            }
        }

        /// <summary>
        /// A change of the bound data set runs OnValuesChanged and marks the control for re-render.
        /// </summary>
        public static readonly DependencyProperty SearchValueProperty = DependencyProperty.Register(StringTable.SearchValuePropertyName(), typeof(IDataSet<string>), typeof(ComboBoxWithSearcher), new FrameworkPropertyMetadata(
            null,
            FrameworkPropertyMetadataOptions.AffectsRender,
            OnValuesChanged));

        [Bindable(true)]
        public IDataSet<string> SearchValue
        {
            get { return ((IDataSet<string>)GetValue(SearchValueProperty)); }
            set { SetValue(SearchValueProperty, value); }
        }


        private static void OnValuesChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {

        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            if (TextBox != null)
            {
                // 99999 is used as a caret index past ordinary text lengths, to place the caret
                // after the text.
                TextBox.CaretIndex = 99999;
            }
        }

        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            if (TextBox != null)
            {
                TextBox.Focus();
                TextBox.CaretIndex = 99999;
                // SearchValue is checked for null here, since no data set may be bound.
                if (SearchValue != null && SearchValue.GetDataItems().Count == 0 && !string.IsNullOrEmpty(TextBox.Text))
                {
                    IsDropDownOpen = true;
                }
            }
        }

        /// <summary>
        /// The base handler is not called, so the ComboBox's own focus handling is skipped.
        /// </summary>
        protected override void OnGotFocus(RoutedEventArgs e)
        {
        }

        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            // Text does not yet include the typed character during preview input, so it is
            // inserted at the caret in place of any selection to search on the value the user is
            // about to see.
            var box = TextBox;
            // For example, with text "abc", caret at 1 and "b" selected, typing "x" searches for
            // "axc". Without the template text box, the typed character is appended to Text.
            var searchKey = box != null
                ? box.Text.Remove(box.SelectionStart, box.SelectionLength).Insert(box.SelectionStart, e.Text)
                : Text + e.Text;
            IsDropDownOpen = true;
            // The event is not marked handled, so the character still reaches the text box.
            GetItems(searchKey);
        }

        /// <summary>
        /// The data set is always loaded and then cleared. A search item is set only for a
        /// non-empty key, so an empty key leaves the set cleared.
        /// </summary>
        private void GetItems(string searchKey)
        {
            SearchValue?.LoadDataSet();
            SearchValue?.ClearDataSet();
            if (SearchValue != null && !string.IsNullOrEmpty(searchKey))
            {
                SearchValue?.SetDataItem(searchKey);
            }
        }
    }
}
