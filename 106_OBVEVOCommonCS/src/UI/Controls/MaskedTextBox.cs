/*
 * A TextBox whose editing all goes through a MaskedTextProvider. Key and text-input previews are
 * intercepted, and deletes, cuts, pastes and typed characters are applied to the provider instead
 * of the text. RefreshText then writes the provider's output back into Text, updates ValidatedText
 * and restores the caret. Changing Mask replaces the provider, and OnProviderChanged carries the
 * old provider's settings and the current text over to it. IsEmpty tracks whether any mask slot is
 * filled, and it steers where the caret goes.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;

namespace OBVEVO.Common.CS.UI.Controls
{
    [ContentProperty("Text")]
    [Localizability(LocalizationCategory.Text)]
    public class MaskedTextBox : TextBox
    {
        /// <summary>
        /// This property and the seven after it forward to the current Provider. Because a Mask
        /// change replaces the provider, these settings survive only through the copy made in
        /// OnProviderChanged.
        /// </summary>
        public bool IncludeLiterals
        {
            get { return this.Provider.IncludeLiterals; }
            set { this.Provider.IncludeLiterals = value; }
        }

        public bool IncludePrompt
        {
            get { return this.Provider.IncludePrompt; }
            set { this.Provider.IncludePrompt = value; }
        }

        public bool IsPassword
        {
            get { return this.Provider.IsPassword; }
            set { this.Provider.IsPassword = value; }
        }

        public char PasswordChar
        {
            get { return this.Provider.PasswordChar; }
            set { this.Provider.PasswordChar = value; }
        }

        public char PromptChar
        {
            get { return this.Provider.PromptChar; }
            set { this.Provider.PromptChar = value; }
        }
        public bool ResetOnPrompt
        {
            get { return this.Provider.ResetOnPrompt; }
            set { this.Provider.ResetOnPrompt = value; }
        }
        public bool ResetOnSpace
        {
            get { return this.Provider.ResetOnSpace; }
            set { this.Provider.ResetOnSpace = value; }
        }
        public bool SkipLiterals
        {
            get { return this.Provider.SkipLiterals; }
            set { this.Provider.SkipLiterals = value; }
        }

        /// <summary>
        /// ValidatedText holds Text only while the mask is complete and the validation check
        /// passes. Otherwise it holds an empty string; it is set in RefreshText.
        /// </summary>
        public string ValidatedText
        {
            get { return (string)GetValue(ValidatedTextProperty); }
            set { SetValue(ValidatedTextProperty, value); }
        }

        /// <summary>
        /// Set in OnTextChanged: IsEmpty is true while the provider has no assigned position, that
        /// is, while LastAssignedPosition is -1.
        /// </summary>
        public bool IsEmpty
        {
            get { return (bool)GetValue(IsEmptyProperty); }
            private set { SetValue(IsEmptyProperty, value); }
        }

        public string Mask
        {
            get { return (string)GetValue(MaskProperty); }
            set { SetValue(MaskProperty, value); }
        }

        public System.ComponentModel.MaskedTextProvider Provider
        {
            get { return (System.ComponentModel.MaskedTextProvider)GetValue(ProviderProperty); }
            private set { SetValue(ProviderProperty, value); }
        }

        public MaskedTextBox()
        {
            // Each box gets its own provider so text and settings are not shared between instances.
            this.Provider = new System.ComponentModel.MaskedTextProvider("00/00/0000");
        }


        /// <summary>
        /// Setting Mask builds a new provider, which in turn fires OnProviderChanged.
        /// </summary>
        public static readonly DependencyProperty MaskProperty =
            DependencyProperty.Register("Mask", typeof(string), typeof(MaskedTextBox),
            new UIPropertyMetadata(OnMaskPropertyChanged));

        public static readonly DependencyProperty ValidatedTextProperty =
            DependencyProperty.Register(nameof(ValidatedText), typeof(string), typeof(MaskedTextBox), new PropertyMetadata(string.Empty, OnValidatedTextChanged));

        public static readonly DependencyProperty IsEmptyProperty =
            DependencyProperty.Register("IsEmpty", typeof(bool), typeof(MaskedTextBox), new PropertyMetadata(true));

        /// <summary>
        /// In MaskedTextProvider syntax, "00/00/0000" means eight required digits with two
        /// date-separator literals between them.
        /// </summary>
        public static readonly DependencyProperty ProviderProperty =
            DependencyProperty.Register("Provider", typeof(MaskedTextProvider), typeof(MaskedTextBox),
            new PropertyMetadata(new System.ComponentModel.MaskedTextProvider("00/00/0000"), OnProviderChanged));
        private static void OnValidatedTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            
        }
        private static void OnMaskPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var maskBox = (MaskedTextBox)d;
            // The new provider starts empty with default settings. OnProviderChanged then fills
            // both in from the old provider.
            maskBox.Provider = new System.ComponentModel.MaskedTextProvider(maskBox.Mask);
        }
        private static void OnProviderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var maskBox = (MaskedTextBox)d;
            var oldProvider = (System.ComponentModel.MaskedTextProvider)e.OldValue;
            // Copy all relevant parameters from the old provider where possible
            maskBox.Provider.IncludeLiterals = oldProvider.IncludeLiterals;
            maskBox.Provider.IncludePrompt = oldProvider.IncludePrompt;
            maskBox.Provider.IsPassword = oldProvider.IsPassword;
            maskBox.Provider.PasswordChar = oldProvider.PasswordChar;
            maskBox.Provider.PromptChar = oldProvider.PromptChar;
            maskBox.Provider.ResetOnPrompt = oldProvider.ResetOnPrompt;
            maskBox.Provider.ResetOnSpace = oldProvider.ResetOnSpace;
            maskBox.Provider.SkipLiterals = oldProvider.SkipLiterals;
            // Re-applies the current text to the new mask, dropping characters that no longer fit,
            // then redraws with the caret where it was.
            maskBox.Provider.Set(maskBox.Text);
            maskBox.RefreshText(maskBox.SelectionStart);
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);
            // Read-only boxes skip all the custom handling, so their keys go on to normal TextBox
            // behavior such as caret movement.
            if (this.IsReadOnly)
                return;
            var selStart = this.SelectionStart;
            var selLength = this.SelectionLength;
            switch (e.Key)
            {
                case Key.Back:
                    // With no selection, Backspace steps left past any literals to the nearest
                    // edit position. On "12/3" with the caret at 3, position 2 is the '/', so the
                    // digit at 1 is removed. Before the first slot, -1 comes back and RemoveChar
                    // ignores it.
                    if (selLength == 0)
                    {
                        // Remove a single character
                        RemoveChar(GetEditPositionTo(--selStart));
                    }
                    else
                    {
                        // Remove a range
                        RemoveRange(selStart, selLength);
                    }
                    e.Handled = true;
                    break;
                case Key.Delete:
                    // Delete removes the first edit position at or after the caret, skipping
                    // literals such as '/'.
                    if (selLength == 0)
                    {
                        // Remove a single character
                        RemoveChar(GetEditPositionFrom(selStart));
                    }
                    else
                    {
                        // Remove a range
                        RemoveRange(selStart, selLength);
                    }
                    e.Handled = true;
                    break;
                case Key.X:
                    // Ctrl+X copies the selection to the clipboard before removing it from the
                    // provider.
                    if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control && selLength != 0)
                    {
                        // Cut
                        System.Windows.Clipboard.SetText(this.SelectedText);
                        RemoveRange(selStart, selLength);
                    }
                    e.Handled = true;
                    break;
                case Key.V:
                    if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
                    {
                        // Ctrl+V first clears the selection, then feeds the clipboard text
                        // character by character through UpdateText. Characters the mask rejects
                        // are skipped.
                        if (selLength > 0)
                            RemoveRange(selStart, selLength);
                        // Paste
                        UpdateText(System.Windows.Clipboard.GetText(), selStart);
                    }
                    e.Handled = true;
                    break;
                case Key.Space:
                    // With a selection and a space that the mask accepts, only the range is
                    // removed. Otherwise a single space goes through UpdateText, where the
                    // provider accepts or rejects it.
                    if (selLength != 0 && IsValidKey(e.Key, selStart))
                    {
                        // Remove a range
                        RemoveRange(selStart, selLength);
                    }
                    else
                    {
                        // Update text
                        UpdateText(" ", selStart);
                    }
                    e.Handled = true;
                    break;
                default: // Normal key press
                    // This case is left unhandled so the key still produces text input. If the key
                    // fits the mask, the selection is cleared first, so OnPreviewTextInput writes
                    // into emptied slots.
                    if (selLength != 0 && IsValidKey(e.Key, selStart))
                    {
                        // Remove a range
                        RemoveRange(selStart, selLength);
                    }
                    break;
            }
        }

        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            // We mark the Handled property to true and send all input to the UpdateText method
            e.Handled = true;
            // Because Handled was set above, the base TextBox never inserts typed text itself.
            // Input to a read-only box is dropped.
            if (!this.IsReadOnly)
            {
                var selStart = this.SelectionStart;
                selStart = UpdateText(e.Text, selStart);
                base.OnPreviewTextInput(e);
            }
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            // Text set from outside, by a binding or by code, is pushed into the provider and
            // redrawn. When RefreshText sets Text again, it equals the display string, which ends
            // the recursion.
            if (Provider.ToDisplayString() != Text)
            {
                Provider.Set(Text);
                RefreshText(SelectionStart);
            }

            IsEmpty = Provider.LastAssignedPosition == -1;
            base.OnTextChanged(e);
        }

        protected override void OnGotFocus(RoutedEventArgs e)
        {
            // Puts the caret just after the last filled slot. For an empty box this is -1 + 1 = 0.
            this.CaretIndex = Provider.LastAssignedPosition + 1;
            base.OnGotFocus(e);
        }

        protected override void OnSelectionChanged(RoutedEventArgs e)
        {
            // Make sure caret is always at the right spot, never after a literal unless the textbox only contains literals
            if (IsEmpty && this.CaretIndex != 0)
            {
                this.CaretIndex = 0;
                e.Handled = true;
            }
            base.OnSelectionChanged(e);
        }

        private int GetEditPositionFrom(int startPosition)
        {
            // Searches rightward for an editable slot. If there is none, -1 is returned and the
            // start position is kept unchanged.
            int position = Provider.FindEditPositionFrom(startPosition, true);
            if (position != -1)
                startPosition = position;
            return startPosition;
        }

        private int GetEditPositionTo(int endPosition)
        {
            // Walks left to the nearest editable slot. If there is none, the loop ends at -1,
            // which the callers must reject.
            for (; endPosition >= 0; endPosition--)
            {
                if (Provider.IsEditPosition(endPosition))
                {
                    break;
                }
            }
            return endPosition;
        }

        private bool IsValidKey(System.Windows.Input.Key key, int position)
        {
            // Translate Key to char
            var virtualKey = KeyInterop.VirtualKeyFromKey(key);
            // The virtual-key code is used directly as the character; letter and top-row digit
            // codes match their ASCII values. Numpad codes 96–105 are moved onto '0'–'9', so 99
            // becomes 48 + 3, which is '3'.
            var character = (char)virtualKey;
            if (virtualKey >= 96 && virtualKey <= 105) // Check for numpad keys
                character = (char)(48 + (virtualKey - 96));
            System.ComponentModel.MaskedTextResultHint hint; // Forget about the hint, we only need if the char could be inserted
            return Provider.VerifyChar(character, position, out hint);
        }

        private void RefreshText(int position)
        {
            // While focused, prompts and literals are shown. Unfocused, the text follows the
            // IncludePrompt and IncludeLiterals settings.
            if (IsFocused)
                Text = Provider.ToDisplayString();
            else
                Text = Provider.ToString(Provider.IncludePrompt, Provider.IncludeLiterals);

            if (Provider.MaskCompleted && IsValid())
            {
                ValidatedText = Text;
            }
            else
            {
                ValidatedText = string.Empty;
            }
            // The caret is restored last, because assigning Text resets the selection.
            this.SelectionStart = position;
        }

        private void RemoveRange(int position, int selectionLength)
        {
            // RemoveAt takes an inclusive end, so a selection of length 3 at position 1 removes
            // positions 1 through 3.
            if (Provider.RemoveAt(position, position + selectionLength - 1))
                RefreshText(position);
        }
        private void RemoveChar(int position)
        {
            // The bounds check absorbs the -1 that GetEditPositionTo returns when no editable slot
            // lies to the left.
            if (position >= 0 && position < Provider.Length && Provider.RemoveAt(position))
                RefreshText(position);
        }

        private int UpdateText(string text, int position)
        {
            // Text is inserted only when the caret is inside the text. At the end there is nothing
            // to do but redraw.
            if (position < Text.Length)
            {
                foreach (char c in text)
                {
                    // Get next editable slot
                    position = GetEditPositionFrom(position);
                    // Try insert or replace mode
                    if (Keyboard.IsKeyToggled(Key.Insert) && Provider.Replace(c, position) // Replace
                        || Provider.InsertAt(c, position)) // Insert
                        position++;
                    // Get next editable slot
                    position = GetEditPositionFrom(position);
                }
            }
            RefreshText(position);
            return position;
        }
        public bool IsValid()
        {
            return IsValid(this);
        }
        /// <summary>
        /// Walks the logical tree recursively: the box counts as valid only if it and every
        /// DependencyObject below it report no validation error.
        /// </summary>
        private bool IsValid(DependencyObject obj)
        {
            // The dependency object is valid if it has no errors, and all
            // of its children (that are dependency objects) are error-free.
            return !Validation.GetHasError(obj) &&
            LogicalTreeHelper.GetChildren(obj)
            .OfType<DependencyObject>()
            .All(IsValid);
        }
    }
}
