/*
 * Turns a WPF text box into masked date entry: typed characters overwrite placeholder slots of a
 * mask string from StringTable.aOy(), dot separators are skipped or used to jump between fields,
 * and deleted characters are refilled with placeholders. PreviewTextInput performs all typing
 * itself, while TextChanged only repairs text that has become shorter than the mask. Selection
 * handlers keep a boolean resource in the control's dictionary in step with whether a selection
 * change added items.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment
{
	/// <summary>
	/// Interaction logic for MassRepaymentControl.xaml
	/// </summary>
	public partial class MassRepaymentControl : UserControl
    {
        private const string DateMask = "__.__.____";

        public MassRepaymentControl()
        {
            this.InitializeComponent();
            // WPF formats bound values as en-US unless Language is set, so taking the current
            // culture's tag makes dates and numbers in bindings follow the user's regional
            // settings.
            Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag);
        }

        private void DatePicker_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
            TextBox textBox = e.OriginalSource as TextBox;

            // Read before any rewrite because assigning Text moves the caret; the same index is
            // restored afterwards.
            int caretIndex = textBox.CaretIndex;

            // проверка ввода текста (с клавиаутры)
            if (textBox.Text.Length < App.Resources.StringTable.aOy().Length)
            {
                // Stops the routed TextChanged event here; this branch runs only when the text is
                // shorter than the mask, as after characters are deleted.
                e.Handled = true;

                List<char> chars = textBox.Text.ToList();

                // проверка ввода (малое кол-во символов)
                if (chars.Count() < App.Resources.StringTable.aOy().Length)
                {
                    char[] mask = App.Resources.StringTable.aOy().ToArray();
                    // skip is how many characters are missing; if the box held a full-length value
                    // and one character was deleted at caret 1, skip is 1, so mask slot 1 is
                    // passed over and keeps its placeholder while later characters land back in
                    // their own slots.
                    int skip = mask.Length - chars.Count();

                    // sourceIndex walks the typed text and maskIndex walks the mask. The slots from
                    // the caret on, as many as were deleted, are skipped so the deleted characters'
                    // slots keep their placeholders.
                    for (int sourceIndex = 0, maskIndex = 0; sourceIndex < chars.Count() && maskIndex < mask.Length; maskIndex++)
                    {
                        // пропуск текущего символа (позиции)
                        if (maskIndex == caretIndex)
                        {
                            maskIndex += skip;
                        }

                        if (maskIndex >= mask.Length)
                        {
                            break;
                        }

                        // позиция добавляемого символа
                        if (mask[maskIndex] == '.' && chars[sourceIndex] != '.')
                        {
                            // A separator slot in the mask meets a non-separator character, so the
                            // mask steps over the separator and the character goes into the
                            // following slot.
                            maskIndex += 1;
                        }

                        if (maskIndex >= mask.Length)
                        {
                            break;
                        }

                        // добавление отсутвующего символа в значение вводимого поля
                        if (mask[maskIndex] != '.' && chars[sourceIndex] == '.')
                        {
                            // The reverse case: the text has a separator where the mask expects a
                            // digit, so that separator is dropped from the source.
                            sourceIndex += 1;
                        }

                        // проверка добавляемого символа на цифру
                        if (sourceIndex < chars.Count() && char.IsDigit(chars[sourceIndex]))
                        {
                            // Only digits are copied; any other character leaves the mask's
                            // placeholder in its slot.
                            mask[maskIndex] = chars[sourceIndex];
                        }

                        sourceIndex += 1;
                    }

                    // формат даты проверяемого поля
                    chars = mask.ToList();
                }

                string text = new string(chars.ToArray());

                // сброс значения (при отсутсвии)
                if (text == App.Resources.StringTable.aOy())
                {
                    // If no digit survived the rebuild, the text equals the bare mask and the box
                    // is emptied instead of showing only placeholders.
                    textBox.Text = string.Empty;
                }
                else
                {
                    // The rebuilt text has the mask's length, so the TextChanged raised by this
                    // assignment fails the length check and changes nothing.
                    textBox.Text = text;
                }

                // сброс позиции каретки (вводимого поля)
                textBox.CaretIndex = caretIndex;
            }
        }

        /// <summary>
        /// Handles all typing itself: the event is marked handled first, so the TextBox never
        /// inserts e.Text on its own and letters are dropped outright. Other characters overwrite
        /// slots rather than insert, so the text keeps the mask's length.
        /// </summary>
        private void DatePicker_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // остановка ввода разрешена
            e.Handled = true;

            if (e.Text.Any(char.IsLetter)) { return; }

            TextBox textBox = e.OriginalSource as TextBox;

            // остановка ввода запрещена
            if (textBox.CaretIndex < App.Resources.StringTable.aOy().Length)
            {
                // Typing into an empty box starts from the full mask, so every slot exists before
                // characters are written.
                if (string.IsNullOrEmpty(textBox.Text))
                {
                    textBox.Text = App.Resources.StringTable.aOy();
                }

                char[] chars = textBox.Text.ToArray<char>();

                // замена вводимого значения в позиции каретки (формат)
                if (chars.Length < App.Resources.StringTable.aOy().Length)
                {
                    // A shorter text keeps its characters in front and takes its remaining slots
                    // from the mask, giving chars the mask's length.
                    char[] mask = App.Resources.StringTable.aOy().ToArray();

                    for (int index = 0; index < chars.Length; index++)
                    {
                        mask[index] = chars[index];
                    }

                    chars = mask;
                }

                // добавление вводимого значения
                string input = e.Text;

                for (int inputIndex = 0; inputIndex < input.Length; inputIndex++)
                {
                    char symbol = input[inputIndex];

                    // с учетом деления на форматы
                    if (symbol == '.')
                    {
                        // A typed dot jumps to the next separator only while the caret is at
                        // position 5 or earlier; later it is ignored.
                        if (textBox.CaretIndex <= 5)
                        {
                            while (chars[textBox.CaretIndex] != '.')
                            {
                                textBox.CaretIndex += 1;
                            }
                            
                            // частичный сброс значения в позиции каретки (формат)
                            for (int position = 0; position <= textBox.CaretIndex; position += 3)
                            {
                                // Each two-character field from the start up to the caret,
                                // stepping by 3 over field plus separator, is padded to two
                                // digits: a placeholder first becomes '0' and a lone digit shifts
                                // right, so "5_" and "_5" become "05" and "__" becomes "00".
                                if (chars[position] != '.')
                                {
                                    char first = chars[position];
                                    char second = chars[position + 1];

                                    if (first == '_') { first = '0'; }

                                    if (second == '_' && first != '_')
                                    {
                                        second = first;
                                        first = '0';
                                    }

                                    chars[position] = first;
                                    chars[position + 1] = second;
                                }
                            }

                            // Moves the caret past the separator it stopped on, into the next
                            // field.
                            textBox.CaretIndex += 1;
                        }
                    }
                    else
                    {
                        // переход вводимого значения к следующим значениям
                        while (chars[textBox.CaretIndex] == '.')
                        {
                            textBox.CaretIndex += 1;
                        }

                        // Overwrites rather than inserts; the loop above skipped any separator
                        // under the caret, so a character never lands on a separator slot.
                        chars[textBox.CaretIndex] = symbol;

                        textBox.CaretIndex += 1;
                    }
                }

                // сброс позиции каретки (вводимого поля)
                int caretIndex = textBox.CaretIndex;
                // The caret is saved and restored around this assignment because replacing Text
                // resets it.
                textBox.Text = new string(chars);
                textBox.CaretIndex = caretIndex;
            }
        }

        /// <summary>
        /// Sets the resource under StringTable.ceL() to true when this change added any item and
        /// false otherwise, so a change that only removes items gives false even if others stay
        /// selected; replacing the dictionary entry updates DynamicResource references to that key.
        /// </summary>
        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (e.AddedItems.Count > 0)
            {
                Resources[App.Resources.StringTable.ceL()] = true;
            }
            else
            {
                Resources[App.Resources.StringTable.ceL()] = false;
            }
        }

        private void OnSelectionCleared(object sender, RoutedEventArgs e)
        {
            // Clearing resets the same flag to false whatever was selected before.
            Resources[App.Resources.StringTable.ceL()] = false;
        }

        private void OnListSelectionChanged(object sender, SelectionChangedEventArgs e)
        {

        }
    }
}
