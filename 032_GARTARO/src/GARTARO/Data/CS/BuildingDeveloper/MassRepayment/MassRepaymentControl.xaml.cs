/*
 * Keeps the mass repayment form's date text boxes in a fixed pattern of two digits, dot, two
 * digits, dot, four digits, and tracks whether a building is selected. PreviewTextInput suppresses
 * normal typing and writes each accepted character into the pattern itself. TextChanged rebuilds
 * the pattern when the text gets shorter, as after a deletion. Both handlers read the TextBox from
 * the event's OriginalSource.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Markup;


namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment
{
    /// <summary>
    /// Логика взаимодействия для MassRepaymentControl.xaml
    /// </summary>
    public partial class MassRepaymentControl : UserControl
    {
        #region const 

        /// <summary>
        /// Underscores are free digit slots; dots sit at positions 2 and 5.
        /// </summary>
        private const string DATE_MASK = "__.__.____";

        #endregion

        #region Constructors

        /// <summary>
        /// MassRepaymentControl
        /// </summary>
        public MassRepaymentControl()
        {
            InitializeComponent();

            // WPF formats bindings as en-US by default; this makes them follow the user's current
            // culture instead.
            Language = XmlLanguage.GetLanguage(
                System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag);
        }

        #endregion

        #region events

        /// <summary>
        /// Добавление фильтра для поля с датой
        /// </summary>
        private void DatePicker_TextChanged(object sender, TextChangedEventArgs e)
        {
            TextBox textBox = e.OriginalSource as TextBox;
            var idx = textBox.CaretIndex;
            // Only shorter text is repaired, so a rebuilt full-length text passes through
            // untouched when the assignment below raises TextChanged again.
            if (textBox.Text.Length < DATE_MASK.Length)
            {
                e.Handled = true;
                var chars = textBox.Text.ToList();
                if (chars.Count() < DATE_MASK.Length)
                {
                    var mask = DATE_MASK.ToArray();
                    int i = 0;
                    int j = 0;
                    int skip = DATE_MASK.Length - chars.Count();
                    while (i < chars.Count() && j < mask.Length)
                    {
                        // The slots from the caret on, as many as were deleted, are skipped, so the
                        // deleted positions become underscores again. Example: deleting the 5 from
                        // "15.03.2024" with caret at 1 gives "1_.03.2024".
                        if (j == idx)
                        { j += skip; }
                        // The skip or the separator step can move j past the last slot, so the
                        // loop stops before indexing the pattern.
                        if (j >= mask.Length)
                        { break; }
                        if (mask[j] == '.' && chars[i] != '.')
                        { j++; }
                        if (j >= mask.Length)
                        { break; }
                        // A dot where the pattern expects a digit is dropped by advancing i, which
                        // is why i is bounds-checked again below.
                        if (mask[j] != '.' && chars[i] == '.')
                        { i++; }
                        if (i < chars.Count() && Char.IsDigit(chars[i]))
                        {
                            mask[j] = chars[i];
                        }
                        i++;
                        j++;
                    }
                    chars = mask.ToList();
                }

                string updTextBoxString = new String(chars.ToArray());

                // A pattern with no digits left, as after clearing the whole field, becomes an
                // empty string rather than bare underscores.
                if (updTextBoxString == DATE_MASK)
                {
                    textBox.Text = String.Empty;
                }
                else
                {
                    textBox.Text = updTextBoxString;
                }
                textBox.CaretIndex = idx;
            }
        }

        /// <summary>
        /// Сделать маску для даты
        /// </summary>
        private void DatePicker_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // Handling every input suppresses the TextBox's own insertion because the text is
            // rewritten below; letters, and input with the caret at the end, are dropped.
            e.Handled = true;
            if (e.Text.Any(t => Char.IsLetter(t)))
                return;
            
            TextBox textBox = e.OriginalSource as TextBox;
            if (textBox.CaretIndex >= DATE_MASK.Length)
                return;

            if (String.IsNullOrEmpty(textBox.Text))
            {
                textBox.Text = DATE_MASK;
            }

            char[] letters = textBox.Text.ToArray();

            if (letters.Length < DATE_MASK.Length)
            {
                var newLetters = DATE_MASK.ToArray();
                for (int i = 0; i < letters.Length; i++)
                {
                    newLetters[i] = letters[i];
                }
                letters = newLetters;
            }
            
            var t = e.Text;
            for (int i = 0; i < t.Length; i++)
            {
                var letter = t[i];
                // A dot typed in the first two groups jumps to the next separator and zero-pads
                // the groups before it; a dot typed in the year part matches neither branch and is
                // ignored.
                if (letter == '.' && textBox.CaretIndex <= 5)
                {
                    while (letters[textBox.CaretIndex] != '.')
                    {
                        textBox.CaretIndex++;
                    }

                    // Example: with "5_.__.____", the caret at 1 and a dot typed, the caret moves
                    // to 2, the first group becomes "05" and the caret ends at 3; an empty group
                    // becomes "00".
                    for (int j = 0; j <= textBox.CaretIndex; j = j + 3)
                    {
                        if (letters[j] != '.')
                        { 
                            var day1 = letters[j];
                            var day2 = letters[j+1];
                            if (day1 == '_')
                            {
                                day1 = '0';
                            }
                            if (day2 == '_' && day1 != '_')
                            {
                                day2 = day1;
                                day1 = '0';
                            }
                            letters[j] = day1; 
                            letters[j + 1] = day2;
                        }
                    }

                    textBox.CaretIndex++;

                    continue;
                }

                // Other characters skip over separators and overwrite the slot at the caret rather
                // than being inserted.
                if (letter != '.')
                {
                    // Seek next number char
                    while (letters[textBox.CaretIndex] == '.')
                    {
                        textBox.CaretIndex++;
                    }

                    letters[textBox.CaretIndex] = letter;
                    textBox.CaretIndex++;
                }
            }

            // Assigning Text resets the caret, so its position is saved and restored.
            var caretIndex = textBox.CaretIndex;
            textBox.Text = new String(letters);
            textBox.CaretIndex = caretIndex;
        }

        private void Buildings_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (e.AddedItems.Count > 0)
			{
                // ChoosedObject is true when this change added an item and false otherwise.
                this.Resources["ChoosedObject"] = true;
            }
            else
			{
                this.Resources["ChoosedObject"] = false;
            }
        }

        private void Buildings_Loaded(object sender, RoutedEventArgs e)
        {
            this.Resources["ChoosedObject"] = false;
        }

        private void RegistryDatePicker_SelectedDateChanged(object sender, SelectionChangedEventArgs e)
        {
        }
        #endregion
    }
}
