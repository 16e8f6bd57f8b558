/*
 * An editable WPF ComboBox that searches as the user types. Each typed input opens the dropdown
 * and starts a new search on the attached IAsyncSearcher with the text as it will read after the
 * keystroke. The control also keeps the caret at the end of the template's editable text box on
 * selection changes and on focus.
 */
using GARTARO.Common;
using GARTARO.Common.CS;
using GARTARO.Data.CS.DebtorWorkers.Search;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace GARTARO.Data.CS.DebtorWorkers.Forms.Controls
{
    public class ComboBoxWithSearcher: ComboBox
    {
        public static readonly DependencyProperty SearcherProperty =
            DependencyProperty.Register("Searcher",
                                        typeof(IAsyncSearcher<string>),
                                        typeof(ComboBoxWithSearcher),
                                        new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender, new PropertyChangedCallback(OnSearcherChanged)));

        [Bindable(true)]
        public IAsyncSearcher<string> Searcher
        {
            get { return (IAsyncSearcher<string>)GetValue(SearcherProperty); }
            set { SetValue(SearcherProperty, value); }
        }

        private static void OnSearcherChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {

        }

        /// <summary>
        /// The editable text part is looked up in the template on every access. It is null when
        /// there is no template or the template has no part with that name.
        /// </summary>
        private TextBox _searchBox
        {
            get
            {
                if (this.Template == null)
                    return null;

                return this.Template.FindName("PART_EditableTextBox", this) as TextBox;
            }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);

            if (_searchBox != null)
            {
                // TextBox clamps a caret position beyond the text length, so this large value puts
                // the caret at the end of the text.
                _searchBox.CaretIndex = 99999;
            }
        }

        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            if (_searchBox != null)
            {
                _searchBox.Focus();
                _searchBox.CaretIndex = 99999;

                // The dropdown reopens on focus only when there is text but the searcher currently
                // holds no results.
                if (Searcher != null && Searcher.CurrentResults.Count == 0 && !string.IsNullOrEmpty(_searchBox.Text))
                {
                    this.IsDropDownOpen = true;
                }
            }
        }

        /// <summary>
        /// The empty override keeps the base ComboBox focus handling from running.
        /// </summary>
        protected override void OnGotFocus(RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Text does not yet contain the typed characters at this point, so they are inserted at the
        /// caret in place of any selection: "Ива" plus "н" searches for "Иван". The input is not
        /// marked handled, so it still reaches the text box.
        /// </summary>
        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            TextBox box = _searchBox;
            string searchtext = box != null
                ? box.Text.Remove(box.SelectionStart, box.SelectionLength).Insert(box.SelectionStart, e.Text)
                : this.Text + e.Text;

            this.IsDropDownOpen = true;

            DoSearch(searchtext);
        }

        private void DoSearch(string text)
        {
            // Earlier results are cleared and any running search is cancelled before each new
            // search starts.
            Searcher?.Clear();
            Searcher?.Cancel();

            // Empty text leaves the searcher cleared and starts no search.
            if (Searcher != null && !string.IsNullOrEmpty(text))
            {
                Searcher?.Search(text);
            }
        }
    }
}
