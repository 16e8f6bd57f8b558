/*
 * Event handlers for a worker-details form. They mask phone and date text boxes while the user
 * types or pastes, clear the search filters, and switch the length limits and validation rules of
 * the code and number boxes based on a combo box selection. Phone input passes through
 * NumberPreviewTextInput, TextChanged and BuildPhoneNumber, and PhoneNumber_CopyPaste adds the +7
 * prefix. Date input is rebuilt into the DefaultDate mask by OnDateTextInput for typing and by
 * OnDateTextChanged for deletions.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using GARTARO.Data.CS.DebtorWorkers.Forms.Controls;
using GARTARO.Data.CS.DebtorWorkers.Validation;

namespace GARTARO.Data.CS.DebtorWorkers.WorkerProps;

/// <summary>
/// Control с данными о работнике.
/// </summary>
public partial class WorkerPropsControl
{
    /// <summary>
    /// Дефолтное наполнение телефона.
    /// </summary>
    private const string DefaultPhone = "___-___-___ __";

    /// <summary>
    /// Дефолтная дата, как в СОВР.
    /// </summary>
    private const string DefaultDate = "__.__.____";

    /// <summary>
    /// Конструктор класса.
    /// </summary>
    public WorkerPropsControl()
    {
        this.InitializeComponent();
    }

    /// <summary>
    /// Позволяет вводить только цифры.
    /// </summary>
    /// <param name="sender">Вьюшка.</param>
    /// <param name="e">Данные события.</param>
    private void NumberPreviewTextInput(
        object sender,
        TextCompositionEventArgs e)
    {
        // Input is blocked by default and allowed only when every character is a digit; empty text
        // passes because All is true for an empty sequence.
        e.Handled = true;
        if (e.Text.All(char.IsDigit))
        {
            e.Handled = false;
        }
    }

    private void TextChanged(
        object sender,
        TextChangedEventArgs e)
    {
        // The phone text is rebuilt from its digits alone, so mask characters and separators typed
        // or pasted by the user are dropped before formatting.
        var numbers = new string(
            (sender as TextBox).Text
            .Where(char.IsDigit).ToArray());

        var numb = numbers;
        BuildPhoneNumber(numbers, ref numb);

        // The caret goes after the real digits, not after the mask padding. For example, "1234567"
        // formats to "123-456-7", so the caret lands at 9 and the text becomes "123-456-7__ __".
        var length = numb.Length;
        numb += new string(DefaultPhone.Skip(numb.Length).ToArray());

        // Text that is all mask and no digits is cleared, so an empty field stays empty instead of
        // showing the bare mask.
        if (numb == DefaultPhone)
        {
            numb = string.Empty;
        }

        (sender as TextBox).Text = numb;
        (sender as TextBox).CaretIndex = length;
    }

    /// <summary>
    /// Билдит номер телефона.
    /// </summary>
    /// <param name="numbers">Исходное состояние телефона.</param>
    /// <param name="numb">Билднутый телефон.</param>
    private void BuildPhoneNumber(string numbers, ref string numb)
    {
        // Each check overwrites the one before, so only the longest group layout applies. With 3
        // or fewer digits, numb keeps the raw digits. Digits past the eleventh are dropped by the
        // final Take(2), so "12345678901" becomes "123-456-789 01".
        if (numbers.Length > 3)
        {
            numb =
            $"{new string(numbers.Take(3).ToArray())}-{new string(numbers.Skip(3).Take(3).ToArray())}";
        }

        if (numbers.Length > 6)
        {
            numb =
            $"{new string(numbers.Take(3).ToArray())}-{new string(numbers.Skip(3).Take(3).ToArray())}-{new string(numbers.Skip(6).Take(3).ToArray())}";
        }

        if (numbers.Length > 9)
        {
            numb =
            $"{new string(numbers.Take(3).ToArray())}-{new string(numbers.Skip(3).Take(3).ToArray())}-{new string(numbers.Skip(6).Take(3).ToArray())} {new string(numbers.Skip(9).Take(2).ToArray())}";
        }
    }

    /// <summary>
    /// Позволяет копировать номер из СОВР без начального +7.
    /// </summary>
    /// <param name="sender">Вьюшка.</param>
    /// <param name="e">Данные события.</param>
    private void PhoneNumber_CopyPaste(
        object sender,
        TextChangedEventArgs e)
    {
        var phoneNumber =
            (sender as TextBox).Text;

        // Empty, mask-only or already "+7"-prefixed text is skipped, which also stops the reset
        // below from looping through this handler.
        if (phoneNumber.StartsWith("_") ||
            phoneNumber.StartsWith(DefaultPhone) ||
            phoneNumber.StartsWith("+7") ||
            string.IsNullOrEmpty(phoneNumber))
        {
            return;
        }

        // A leading "+" or "8" is swapped for "+7", so "89161234567" becomes "+79161234567". Any
        // other text gets "+7" put in front.
        if (phoneNumber.StartsWith("+") ||
            phoneNumber.StartsWith("8"))
        {
            (sender as TextBox).Text =
                string.Format("+7{0}", phoneNumber.Substring(1));
        }
        else
        {
            (sender as TextBox).Text =
                string.Format("+7{0}", phoneNumber);
        }

        (sender as TextBox).CaretIndex =
            (sender as TextBox).Text.Length;
    }

    private void ClearFilters(
        object sender,
        RoutedEventArgs e)
    {
        // Selected item, selected index and text are each reset, so the combo box shows neither a
        // choice nor typed filter text.
        workerSearchBox.SetValue(
            Selector.SelectedItemProperty,
            null);

        workerSearchBox.SetValue(
            Selector.SelectedIndexProperty,
            -1);

        workerSearchBox.SetValue(
            ComboBox.TextProperty,
            string.Empty);

        searchTextBox.Text = string.Empty;
        lastNameBox.Text = string.Empty;
    }

    /// <summary>
    /// Вводит дату.
    /// </summary>
    /// <param name="sender">Объект TextBox.</param>
    /// <param name="e">Данные события.</param>
    private void OnDateTextChanged(
        object sender,
        TextChangedEventArgs e)
    {
        var tb = e.OriginalSource as TextBox;
        var caret = tb.CaretIndex;

        if (tb == null)
        {
            return;
        }

        // Text that already fills the whole mask, or is longer, is left as it is; only deletions
        // that shorten the text are handled here.
        if (tb.Text.Length >= DefaultDate.Length)
        {
            return;
        }

        e.Handled = true;

        var value = tb.Text.ToList();

        if (value.Count < DefaultDate.Length)
        {
            var defaultValue =
                DefaultDate.ToArray();
            var pos = 0;
            var caretIncrement = 0;

            // The shortened text is copied back into a fresh mask. The mask position at the caret
            // is skipped, so the deleted character becomes an underscore instead of shifting the
            // rest left. For example, backspacing the "2" in "12.05.2020" leaves "1.05.2020" with
            // the caret at 1, which rebuilds to "1_.05.2020".
            while (pos < value.Count)
            {
                if (caretIncrement == caret)
                {
                    caretIncrement++;
                }

                if (defaultValue[caretIncrement] == '.' &&
                    value[pos] != '.')
                {
                    caretIncrement++;
                }

                if (defaultValue[caretIncrement] != '.' &&
                    value[pos] == '.')
                {
                    pos++;
                }

                if (char.IsDigit(value[pos]))
                {
                    defaultValue[caretIncrement] = value[pos];
                }

                pos++;
                caretIncrement++;
            }

            value = defaultValue.ToList();
        }

        var nullableCheck =
            new string(value.ToArray());
        // A date cleared down to the bare mask becomes empty text, matching the phone handling.
        if (nullableCheck == "__.__.____")
        {
            tb.Text = string.Empty;
        }
        else
        {
            tb.Text = nullableCheck;
        }

        // The caret taken before the rebuild is restored, because setting Text moves it.
        tb.CaretIndex = caret;
    }

    /// <summary>
    /// Вводит дату.
    /// </summary>
    /// <param name="sender">Объект TextBox.</param>
    /// <param name="e">Данные события.</param>
    private void OnDateTextInput(
        object sender,
        TextCompositionEventArgs e)
    {
        // All typed input is suppressed and written into the mask by hand, so the box works in
        // overwrite mode at fixed positions.
        e.Handled = true;
        if (e.Text.Any(c => char.IsLetter(c)))
        {
            return;
        }

        var tb = e.OriginalSource as TextBox;

        if (tb == null ||
            tb.CaretIndex >= DefaultDate.Length)
        {
            return;
        }

        // An empty box is seeded with the mask, and shorter text is padded with the mask's tail,
        // so every index up to DefaultDate.Length exists below.
        if (string.IsNullOrEmpty(tb.Text))
        {
            tb.Text = DefaultDate;
        }

        var value = tb.Text.ToArray();
        if (value.Length < DefaultDate.Length)
        {
            var defaultValue =
                DefaultDate.ToArray();
            for (var i = 0; i < value.Length; ++i)
            {
                defaultValue[i] = value[i];
            }

            value = defaultValue;
        }

        var input = e.Text;
        for (var i = 0; i < input.Length; ++i)
        {
            var letter = input[i];
            if (letter == '.')
            {
                // A dot typed in the year part (caret past 5) is ignored.
                if (tb.CaretIndex > 5)
                {
                    continue;
                }

                while (value[tb.CaretIndex] != '.')
                {
                    ++tb.CaretIndex;
                }

                // Day and month groups up to the caret are zero-padded. A single digit "5_"
                // becomes "05", and an untouched "__" becomes "00".
                for (var j = 0; j <= tb.CaretIndex; j += 3)
                {
                    if (value[j] != '.')
                    {
                        var first = value[j];
                        var second = value[j + 1];
                        if (first == '_')
                        {
                            first = '0';
                        }

                        if (second == '_' && first != '_')
                        {
                            second = first;
                            first = '0';
                        }

                        value[j] = first;
                        value[j + 1] = second;
                    }
                }

                ++tb.CaretIndex;
                continue;
            }

            // A typed digit jumps over separator dots so it lands in a digit slot.
            while (value[tb.CaretIndex] == '.')
            {
                ++tb.CaretIndex;
            }

            value[tb.CaretIndex] = letter;
            ++tb.CaretIndex;
        }

        // The caret is saved first because assigning Text resets it.
        var caret = tb.CaretIndex;
        tb.Text = new string(value);
        tb.CaretIndex = caret;
    }

    /// <summary>
    /// Проверка систем и корректировка введенных данных, ExComboBox events.
    /// </summary>
    /// <param name="sender">Objects.</param>
    /// <param name="e">Events.</param>
    private void Select(object sender, SelectionChangedEventArgs e)
    {
        if (sender != null)
        {
            this.Select(sender as ComboBox);
        }
    }

    /// <summary>
    /// Выбирает, какая система серво пользуется. + переназначает лимиты для символов.
    /// </summary>
    /// <param name="sender">Вьюшка.</param>
    private void Select(ComboBox sender)
    {
        var pass = codeBox.Text;
        var idNum = numberBox.Text;

        // Only for this one selected value are the length rules turned on and the boxes capped at
        // 4 and 6 characters, with longer existing text cut down. Any other value, or no
        // selection, turns the rules off and widens the caps to 10 and 20 without trimming.
        if (sender.SelectedValue!= null && sender.SelectedValue.Equals(
                Guid.Parse("a31919af-5e1d-4928-8342-c44f48677375")))
        {
            this.codeLengthRule.IsEnabled = true;
            this.codeBox.MaxLength = 4;
            if (pass.Length > 4)
            {
                pass = pass.Substring(0, 4);
            }

            this.numberLengthRule.IsEnabled = true;
            this.numberBox.MaxLength = 6;
            if (idNum.Length > 6)
            {
                idNum = idNum.Substring(0, 6);
            }
        }
        else
        {
            this.codeLengthRule.IsEnabled = false;
            this.codeBox.MaxLength = 10;

            this.numberLengthRule.IsEnabled = false;
            this.numberBox.MaxLength = 20;
        }

        // The trimmed values are written back because MaxLength limits only new user input, not
        // text that is already in the box.
        this.codeBox.Text = pass;
        this.numberBox.Text = idNum;
    }

    private void OnComboBoxLoaded(
        object sender,
        RoutedEventArgs e)
    {
        if (sender != null)
        {
            // The same limits are applied on load, so the boxes match the initial selection before
            // any change event fires.
            this.Select(sender as ComboBox);
        }
    }

    private void ChangeComboBoxState(
        object sender,
        RoutedEventArgs e)
    {
        this.ClearFilters(
            sender,
            e);
        // After the filters are cleared, the default item is also deselected.
        this.defaultItem.IsSelected = false;
    }
}
