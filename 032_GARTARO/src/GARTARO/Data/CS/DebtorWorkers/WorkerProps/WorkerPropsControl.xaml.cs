/*
 * Code-behind for a WPF control that edits a worker's details. Its handlers filter keyboard input,
 * group up to eleven digits into MASK, force a +7 phone prefix, and keep date text aligned with
 * DATE_MASK while the user types or deletes. Other handlers clear the bank fields together and
 * switch the series and number length limits by the type chosen in a combo box. Handlers that
 * rewrite Text set CaretIndex afterwards, because assigning Text moves the caret.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GARTARO.Data.CS.DebtorWorkers.Forms.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.WorkerProps
{
    /// <summary>
    /// Interaction logic for WorkerPropsControl.xaml
    /// </summary>
    public partial class WorkerPropsControl : UserControl
    {
        //шаблон СНИЛС
        const string MASK = "___-___-___ __";
        /// <summary>
        /// Ten characters, with dots at indexes 2 and 5; the date handlers below rely on these
        /// positions when they skip or step to a dot.
        /// </summary>
        const string DATE_MASK = "__.__.____";

        public WorkerPropsControl()
        {
            InitializeComponent();
        }

        #region Методы работы с текстовыми полями
        /// <summary>
        /// The event is marked handled first and released only when every typed character is a
        /// digit, so any text containing a non-digit is refused.
        /// </summary>
        private void TextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            e.Handled = true;
            if (e.Text.All(t => Char.IsDigit(t)))
            {
                e.Handled = false;
            }
        }

        /// <summary>
        /// Rebuilds the text from its digits alone, so separators are dropped and re-inserted by
        /// SnilsFormat, then pads it with the rest of MASK and puts the caret after the last digit.
        /// Example: digits 1234567 give "123-456-7" (length 9), which is padded from MASK index 9
        /// to "123-456-7__ __" with the caret at 9. A field with no digits would equal the bare
        /// mask, so it is emptied instead.
        /// </summary>
        private void MaskedTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            string numbers = new String(((sender as TextBox).Text).Where(t => Char.IsDigit(t)).ToArray());
            string Num = numbers;
            //САНИЛС маска
            //___-___-___ __
            SnilsFormat(numbers, ref Num); int prevPosition = Num.Length;

            Num += new String(MASK.Skip(Num.Length).ToArray());
            if (Num == MASK)
                Num = "";

            (sender as TextBox).Text = Num;
            (sender as TextBox).CaretIndex = prevPosition;
        }

        /// <summary>
        /// Each threshold overwrites numbers with a fuller grouping, so only the last one that
        /// applies counts. At three digits or fewer the caller's value stays as it is, and digits
        /// past the eleventh are dropped by the final Take(2).
        /// </summary>
        private void SnilsFormat(string nums, ref string numbers)
        {
            if (nums.Length > 3)
            {
                numbers = $"{new String(nums.Take(3).ToArray())}-{new String(nums.Skip(3).Take(3).ToArray())}";
            }

            if (nums.Length > 6)
            {
                numbers = $"{new String(nums.Take(3).ToArray())}-{new String(nums.Skip(3).Take(3).ToArray())}-{new String(nums.Skip(6).Take(3).ToArray())}";
            }

            if (nums.Length > 9)
            {
                numbers = $"{new String(nums.Take(3).ToArray())}-{new String(nums.Skip(3).Take(3).ToArray())}-{new String(nums.Skip(6).Take(3).ToArray())} {new String(nums.Skip(9).Take(2).ToArray())}";
            }
        }

        /// <summary>
        /// A leading 7 or 8 is replaced by +7 ("8912" becomes "+7912"), and any other first
        /// character gets +7 put in front of it. Text that already starts with + is left alone,
        /// which also ends the TextChanged raised again by the assignment below.
        /// </summary>
        private void CelPhone_TextChanged(object sender, TextChangedEventArgs e)
        {
            var text = (sender as TextBox).Text;
            if (text.StartsWith("+") || text.StartsWith("+7") || string.IsNullOrEmpty(text))
                return;

            if (text.StartsWith("7") || text.StartsWith("8"))
                (sender as TextBox).Text = $"+7{text.Substring(1)}";
            else
                (sender as TextBox).Text = $"+7{text}";

            (sender as TextBox).CaretIndex = (sender as TextBox).Text.Length;
        }

        /// <summary>
        /// Resets the bank combo box through its selected item, index and text together, because an
        /// editable combo keeps typed text apart from its selection. It then clears the two fields
        /// that go with the bank.
        /// </summary>
        private void ClearBankName_Click(object sender, RoutedEventArgs e)
        {
            this.BankName.SetValue(ComboBox.SelectedItemProperty, null);
            this.BankName.SetValue(ComboBox.SelectedIndexProperty, -1);
            this.BankName.SetValue(ComboBox.TextProperty, string.Empty);
            this.CorrespondentAccount.Text = string.Empty;
            this.BIK.Text = String.Empty;
        }

        /// <summary>
        /// When a deletion leaves the text shorter than DATE_MASK, copies it back into a full mask,
        /// leaving the removed slots as '_' and the caret where it was. Example: deleting the 5
        /// from "12.05.2024" leaves "12.0.2024" with the caret at 4 and skip 1; the loop jumps from
        /// slot 4 to slot 5 and gives "12.0_.2024".
        /// </summary>
        private void DatePicker_TextChanged(object sender, TextChangedEventArgs e)
        {
            TextBox tb = e.OriginalSource as TextBox;
            int prevPosition = tb.CaretIndex;
            if (tb == null)
                return;

            if (tb.Text.Length < DATE_MASK.Length)
            {
                e.Handled = true;

                var str = tb.Text.ToList();
                if (str.Count() < DATE_MASK.Length)
                {
                    char[] mask = DATE_MASK.ToArray();
                    int istr = 0;
                    int imask = 0;
                    int skip = DATE_MASK.Length - str.Count();

                    while (istr < str.Count() && imask < mask.Length)
                    {

                        // The mask slots from the caret on, as many as were deleted, are left as
                        // "_".
                        if (imask == prevPosition) imask += skip;
                        if (imask >= mask.Length) break;
                        // Keeps the dots aligned: a mask dot with no dot in the text is stepped
                        // over, and a text dot that falls on a digit slot is dropped.
                        if (mask[imask] == '.' && str[istr] != '.') imask++;
                        if (imask >= mask.Length) break;
                        if (mask[imask] != '.' && str[istr] == '.') istr++;

                        if (istr < str.Count() && Char.IsDigit(str[istr]))
                            mask[imask] = str[istr];
                        istr++;
                        imask++;
                    }
                    str = mask.ToList();
                }

                string res = new string(str.ToArray());


                if (res == DATE_MASK)
                    tb.Text = string.Empty;
                else
                    tb.Text = res;
                tb.CaretIndex = prevPosition;
            }
        }

        /// <summary>
        /// Typed characters overwrite mask slots at the caret instead of being inserted; letters,
        /// and input at or past the end of the mask, are ignored. A '.' pads the groups before it
        /// with a leading zero: with "5_.__.____" and the caret at 1, the caret moves to the dot at
        /// 2, the day becomes "05" and the caret ends at 3.
        /// </summary>
        private void DatePicker_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            e.Handled = true;
            if (e.Text.Any(t=>Char.IsLetter(t)))
                return;
            TextBox tb = e.OriginalSource as TextBox;
            if (tb == null)
                return;
            if (tb.CaretIndex >= DATE_MASK.Length)
                return;

            //При первом вводе выставить строку маски
            if (string.IsNullOrEmpty(tb.Text))
                tb.Text = DATE_MASK;


            // Pads short text to the full mask length so that indexing by CaretIndex below stays
            // within the array.
            char[] str = (tb.Text).ToArray();
            if (str.Length < DATE_MASK.Length)
            {
                var mask = DATE_MASK.ToArray();
                for (int i = 0; i < str.Length; i++)
                    mask[i] = str[i];
                str = mask;
            }


            foreach (var text in e.Text)
            {
                #region комментарий
                /*пропускаем '.'
             если попытка ввести '.' перед ним меньше 5 символов, воспринимаем как 0(.01)
             если попытка ввести '.' после 5, 6 и 7 символов воспринимаем как ничего (.0)
             если каретка не на точке и в ячейке не '.' , то меняем позицию до появления точки
             если каретка не на точке, то меняем значение а не вставляем его.

             Отдельно точка обработана так как встречаются обратные случаи 3 и 6 символов перед точкой*/
                #endregion
                if (text == '.' && tb.CaretIndex > 5)
                    continue;

                if (text == '.' && tb.CaretIndex <= 5)
                    while ((str)[tb.CaretIndex] != '.')
                        tb.CaretIndex++;

                if (text == '.')
                {
                    //если идет запись не в день, то привести к 0
                    for (int c = 0; c <= tb.CaretIndex; c += 3)
                    {
                        if ((str)[c] != '.')
                        {
                            char st1 = (str)[c],
                                st2 = (str)[c + 1];
                            if (st1 == '_') st1 = '0';
                            if (st2 == '_' && st1 != '_')
                            {
                                st2 = st1;
                                st1 = '0';
                            }
                            (str)[c] = st1;
                            (str)[c + 1] = st2;
                        }
                    }
                    tb.CaretIndex++;
                    continue;
                }

                // The caret steps past dot slots, so typing at index 2 writes to index 3.
                while ((str)[tb.CaretIndex] == '.')
                    tb.CaretIndex++;

                (str)[tb.CaretIndex] = text;
                tb.CaretIndex++;
            }

            int prevPosition = tb.CaretIndex;
            tb.Text = new string(str);
            tb.CaretIndex = prevPosition;
        }
        #endregion

        /// <summary>
        /// For the one type id compared here, limits the series to 4 characters and the number to
        /// 6, cuts existing text to fit, and enables SeriesLength and NumberLength. Any other
        /// selection, or none, allows 10 and 20 characters and disables both without trimming.
        /// </summary>
        private void ChangeRules(ComboBox cBox)
        {
            string series = SeriesBox.Text;
            string number = NumberBox.Text;
         

            if (cBox.SelectedValue != null && cBox.SelectedValue.Equals(Guid.Parse("0000012C-0000-0000-0000-000000000000"))) // тип ДУЛ - ПАСПОРТ
            {
                SeriesLength.Enabled = true;
                SeriesBox.MaxLength = 4;
                if (series.Length > 4)
                    series = series.Substring(0, 4);

                NumberLength.Enabled = true;
                NumberBox.MaxLength = 6;
                if (number.Length > 6)
                    number = number.Substring(0, 6);
            }
            else
            {
                SeriesLength.Enabled = false;
                SeriesBox.MaxLength = 10;
                NumberLength.Enabled = false;
                NumberBox.MaxLength = 20;
            }
            //чтобы обновить текст после измененеия IsEnable - иной эфект не добился
            SeriesBox.Text = series;
            NumberBox.Text = number;
        }

        private void TypeName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (sender != null)
                ChangeRules(sender as ComboBox);
        }

        /// <summary>
        /// Applies the same rules on load, so a type already bound before any selection change also
        /// gets its limits.
        /// </summary>
        private void ComboBox_Loaded(object sender, RoutedEventArgs e)
        {
            if (sender != null)
                ChangeRules(sender as ComboBox);
        }

        /// <summary>
        /// Clears the bank fields when this entry is chosen, then deselects it so that it acts as a
        /// clear action instead of remaining the selection.
        /// </summary>
        private void SupportNotActive_Selected(object sender, RoutedEventArgs e)
        {
            ClearBankName_Click(sender, e);    //чистка
            SupportNotActive.IsSelected = false;//было задано значение
        }
    }
}
