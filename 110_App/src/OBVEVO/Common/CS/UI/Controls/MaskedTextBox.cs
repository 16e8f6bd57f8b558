using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.ComponentModel;



namespace OBVEVO.Common.CS.UI.Controls
{
  // ======================================================
  /// <summary>
  /// Класс, описывающий маскированное текстовое поле.
  /// </summary>
  // ======================================================
  [ContentProperty("Text")]
  [Localizability(LocalizationCategory.Text)]
  public class MaskedTextBox : TextBox
  {
    #region Public dependency properties

    /// <summary>
    /// Маска ввода.
    /// </summary>
    public static readonly DependencyProperty MaskProperty =
        DependencyProperty.Register(
                                     "Mask",
                                     typeof(string),
                                     typeof(MaskedTextBox),
                                     new UIPropertyMetadata(MaskPropertyChanged)
                                   );
    /// <summary>
    /// Значение элемента управления.
    /// </summary>
    public static readonly DependencyProperty RawValueProperty =
        DependencyProperty.Register(
                                     "Value",
                                     typeof(string),
                                     typeof(MaskedTextBox),
                                     new PropertyMetadata(
                                       string.Empty,
                                       ValuePropertyChanged)
                                   );
    /// <summary>
    /// Признак того, что в поле не введено ни одного символа.
    /// </summary>
    public static readonly DependencyProperty IsEmptyProperty
      = DependencyProperty.Register(
                                     "ClearValueOnInvalid",
                                     typeof(bool),
                                     typeof(MaskedTextBox),
                                     new PropertyMetadata(true)
                                   );
    /// <summary>
    /// Маскированный провайдер.
    /// </summary>
    public static readonly DependencyProperty ProviderProperty =
        DependencyProperty.Register(
                                     "MaskedTextProvider",
                                     typeof(MaskedTextProvider),
                                     typeof(MaskedTextBox),
                                     new PropertyMetadata(
                                       new MaskedTextProvider("999.999.999"),
                                       MaskedTextProviderPropertyChanged)
                                   );
    #endregion

    #region Public properties

    /// <summary>
    /// Включать ли фиксированные вводимые символы, такие как слеш (/) или дефис (-), в значение.
    /// </summary>
    public bool GetIncludeLiterals()
    {
      return this.GetProvider().IncludeLiterals;
    }
    public void SetIncludeLiterals( bool value )
    {
      this.GetProvider().IncludeLiterals = value;
    }
    /// <summary>
    /// Включать ли символы приглашения в значение.
    /// </summary>
    public bool GetIncludePrompt()
    {
      return this.GetProvider().IncludePrompt;
    }
    public void SetIncludePrompt( bool value )
    {
      this.GetProvider().IncludePrompt = value;
    }
    /// <summary>
    /// Являются ли вводимые символы паролем.
    /// </summary>
    public bool GetIsPassword()
    {
      return this.GetProvider().IsPassword;
    }
    public void SetIsPassword( bool value )
    {
      this.GetProvider().IsPassword = value;
    }
    /// <summary>
    /// Символ, используемый для маскирования вводимых в пароле символов. Если этот символ равен нулю, то 
    /// вводимые данные совпадает с данными, отображаемыми на элементе управления. 
    /// </summary>
    public char GetPasswordChar()
    {
      return this.GetProvider().PasswordChar;
    }
    public void SetPasswordChar( char value )
    {
      this.GetProvider().PasswordChar = value;
    }
    /// <summary>
    /// Символ, используемый для представления отсутствующего варианта ввода.
    /// </summary>
    public char GetPromptChar()
    {
      return this.GetProvider().PromptChar;
    }
    public void SetPromptChar( char value )
    {
      this.GetProvider().PromptChar = value;
    }
    /// <summary>
    /// Сбрасывает ли ввод символа приглашения существующий символ.
    /// </summary>
    public bool GetResetOnPrompt()
    {
      return this.GetProvider().ResetOnPrompt;
    }
    public void SetResetOnPrompt( bool value )
    {
      this.GetProvider().ResetOnPrompt = value;
    }
    /// <summary>
    /// Сбрасывает ли нажатие клавиши пробел существующий символ.
    /// </summary>
    public bool GetResetOnSpace()
    {
      return this.GetProvider().ResetOnSpace;
    }
    public void SetResetOnSpace( bool value )
    {
      this.GetProvider().ResetOnSpace = value;
    }
    /// <summary>
    /// Пропустить ли фиксированные символы, такие как слеш (/) или дефис (-), при вводе данных.
    /// </summary>
    public bool GetSkipLiterals()
    {
      return this.GetProvider().SkipLiterals;
    }
    public void SetSkipLiterals( bool value )
    {
      this.GetProvider().SkipLiterals = value;
    }
    /// <summary>
    /// Значение элемента управления. Может отличаться от значения, отображаемого в элементе управления,
    /// потому что некоторые типы масок содержат литерал или приглашения, или обе этих опции, которые могут быть
    /// скрыты, используя параметры IncludeLiterals и IncludePrompt.
    /// </summary>
    public string GetRawValue()
    {
      return (string)GetValue(RawValueProperty);
    }
    public void SetRawValue( string value )
    {
      this.SetValue(RawValueProperty, value);
    }
    /// <summary>
    /// Не введено ли ни одного символа.
    /// </summary>
    public bool GetIsEmpty()
    {
      return (bool)GetValue(IsEmptyProperty);
    }
    private void SetIsEmpty( bool value )
    {
      this.SetValue(IsEmptyProperty, value);
    }
    /// <summary>
    /// Маска ввода.
    /// </summary>
    public string GetMask()
    {
      return (string)GetValue(MaskProperty);
    }
    public void SetMask( string value )
    {
      this.SetValue(MaskProperty, value);
    }
    /// <summary>
    /// Провайдер маскированного текста.
    /// </summary>
    public MaskedTextProvider GetProvider()
    {
      return (MaskedTextProvider)GetValue(ProviderProperty);
    }
    private void SetProvider( MaskedTextProvider value )
    {
      SetValue(ProviderProperty, value);
    }
    public MaskedTextBox()
    {
      // Each box gets its own provider so text and settings are not shared between instances.
      this.SetProvider(new MaskedTextProvider("999.999.999"));
    }

    #endregion

    #region Protected functions

    /// <summary>
    /// Функция, вызывающаяся автоматически по событию изменения маски.
    /// Создает новый провайдер по маске.
    /// </summary>
    /// <param name="DependecyObject">Ссылка на объект, по изменению маски.</param>
    /// <param name="EventArgs">Параметры события.</param>
    private static void MaskPropertyChanged( DependencyObject DependecyObject, DependencyPropertyChangedEventArgs EventArgs )
    {
      // Runs on every Mask change and replaces the provider, which in turn fires
      // MaskedTextProviderPropertyChanged with the old provider as OldValue.
      MaskedTextBox MaskedTextBox = (MaskedTextBox)DependecyObject;
      MaskedTextBox.SetProvider(
        new MaskedTextProvider(MaskedTextBox.GetMask()));
    }
    private static void ValuePropertyChanged( DependencyObject DependecyObject, DependencyPropertyChangedEventArgs EventArgs )
    {
    }
    /// <summary>
    /// Изменяет параметры провайдера маскированного текстового ввода.
    /// </summary>
    /// <param name="DependecyObject">Ссылка на объект.</param>
    /// <param name="EventArgs">Параметры события.</param>
    private static void MaskedTextProviderPropertyChanged( DependencyObject DependecyObject, DependencyPropertyChangedEventArgs EventArgs )
    {
      // Carries the option flags over from the old provider to the new one and re-applies the
      // current text, so a mask change keeps the settings and as many entered characters as the
      // new mask accepts.
      MaskedTextBox MaskedTextBox = (MaskedTextBox)DependecyObject;
      // OldValue is the previous provider; the registered default instance guarantees one exists
      // on the first change, so the flag copy below can read it.
      MaskedTextProvider MaskedTextProvider = (MaskedTextProvider)EventArgs.OldValue;
      MaskedTextBox.GetProvider().IncludeLiterals = MaskedTextProvider.IncludeLiterals;
      MaskedTextBox.GetProvider().IncludePrompt = MaskedTextProvider.IncludePrompt;
      MaskedTextBox.GetProvider().IsPassword = MaskedTextProvider.IsPassword;
      MaskedTextBox.GetProvider().PasswordChar = MaskedTextProvider.PasswordChar;
      MaskedTextBox.GetProvider().PromptChar = MaskedTextProvider.PromptChar;
      MaskedTextBox.GetProvider().ResetOnPrompt = MaskedTextProvider.ResetOnPrompt;
      MaskedTextBox.GetProvider().ResetOnSpace = MaskedTextProvider.ResetOnSpace;
      MaskedTextBox.GetProvider().SkipLiterals = MaskedTextProvider.SkipLiterals;
      // Set must come after the flags are copied, because IncludePrompt, PromptChar and the reset
      // flags affect how the text is parsed.
      MaskedTextBox.GetProvider().Set(MaskedTextBox.Text);
      MaskedTextBox.Display(MaskedTextBox.SelectionStart);
    }
    /// <summary>
    /// Переопределяет клавиши.
    /// </summary>
    /// <param name="EventArgs">Аргументы события.</param>
    protected override void OnPreviewKeyDown( KeyEventArgs EventArgs )
    {
      // Every edit key is handled here against the provider and then marked Handled, so the
      // TextBox never edits Text on its own and Text stays a rendering of the provider.
      base.OnPreviewKeyDown(EventArgs);
      if( this.IsReadOnly )
        return;
      // Сохраняем позиции курсора и выделения.
      int TextCoordinate = this.SelectionStart;
      int TextSelectionLength = this.SelectionLength;
      // Обработка клавиш.
      switch( EventArgs.Key )
      {
          // Если пользователь нажал клавишу Back,
          // отменяем событие и выполняем RemoveAt на MaskedTextProvider
          // и обновляем Text в текстовом поле.
        case Key.Back:
          // With no selection Backspace first moves one left, then walks further left past
          // literals; at position 0 this gives -1, which RemoveSymbol ignores.
          if( TextSelectionLength == 0 )
            this.RemoveSymbol(this.FindEditableSymbolBack(--TextCoordinate));
          else
            this.Delete(TextCoordinate, TextSelectionLength);
          EventArgs.Handled = true;
          break;
          // Если пользователь нажал клавишу Delete,
          // отменяем событие и выполняем RemoveAt на MaskedTextProvider
          // и обновляем Text в текстовом поле.
        case Key.Delete:
          if( TextSelectionLength == 0 )
            this.RemoveSymbol(this.FindEditableSymbol(TextCoordinate));
          else
            this.Delete(TextCoordinate, TextSelectionLength);
          EventArgs.Handled = true;
          break;
          // Если пользователь нажал Ctrl-X,
          // копируем выделение в буфер и удаляем его.
        case Key.X:
          // Without Ctrl or a selection the X key is still swallowed here; the typed character
          // reaches OnPreviewTextInput instead.
          if( ( Keyboard.Modifiers & ModifierKeys.Control ) == ModifierKeys.Control &&
              TextSelectionLength > 0 )
          {
            Clipboard.SetText(SelectedText);
            this.Delete(TextCoordinate, TextSelectionLength);
          }
          EventArgs.Handled = true;
          break;
        // Если пользователь нажал Ctrl-V,
          // отменяем событие, вставляем текст из буфера
          // и обновляем Text в текстовом поле.
        case Key.V:
          if( ( Keyboard.Modifiers & ModifierKeys.Control ) == ModifierKeys.Control )
          {
            if( TextSelectionLength > 0 )
              this.Delete(TextCoordinate, TextSelectionLength);
            this.ExecuteInputText(Clipboard.GetText(), TextCoordinate);
          }
          EventArgs.Handled = true;
          break;
        // Если пользователь нажал клавишу Space,
          // отменяем событие, вставляем пробел
          // и обновляем Text в текстовом поле.
        case Key.Space:
          // A selection is cleared only when the key is acceptable at the caret; otherwise a space
          // is inserted at the caret and the selection stays.
          if( TextSelectionLength > 0 && this.CanPassInput(EventArgs.Key, TextCoordinate) )
          {
            this.Delete(TextCoordinate, TextSelectionLength);
          }
          else
            this.ExecuteInputText(" ", TextCoordinate);
          EventArgs.Handled = true;
          break;
        // нажал любую другую клавишу.
        default:
          // Deletes the selection before the character arrives through OnPreviewTextInput, which
          // gives replace-selection behaviour only for characters the mask accepts.
          if( TextSelectionLength > 0 && this.CanPassInput(EventArgs.Key, TextCoordinate) )
          {
            this.Delete(TextCoordinate, TextSelectionLength);
          }
          break;
      }
    }
    /// <summary>
    /// Переопределение ввода текста.
    /// </summary>
    /// <param name="EventArgs">Аргументы события.</param>
    protected override void OnPreviewTextInput( TextCompositionEventArgs EventArgs )
    {
      // Always marked handled so that the base TextBox never inserts raw text; input goes through
      // the provider alone.
      EventArgs.Handled = true;
      if( !this.IsReadOnly )
      {
        int TextIndex = this.SelectionStart;
        TextIndex = this.ExecuteInputText(EventArgs.Text, TextIndex);
        base.OnPreviewTextInput(EventArgs);
      }
    }
    /// <summary>
    /// Переопределение события изменения текста.
    /// </summary>
    /// <param name="EventArgs"></param>
    protected override void OnTextChanged( TextChangedEventArgs EventArgs )
    {
      // Only text set from outside differs from the provider's display string; this avoids a loop
      // because Display assigns Text again.
      if( this.GetProvider().ToDisplayString() != this.Text )
      {
        this.GetProvider().Set(this.Text);
        this.Display(this.SelectionStart);
      }
      // LastAssignedPosition is -1 when no editable position holds a character, and that is the
      // rule for IsEmpty.
      this.SetIsEmpty(this.GetProvider().LastAssignedPosition == -1);
      base.OnTextChanged(EventArgs);
    }
    /// <summary>
    /// Переопределения получения фокуса.
    /// </summary>
    /// <param name="EventArgs">Аргументы события получения фокуса.</param>
    protected override void OnGotFocus( RoutedEventArgs EventArgs )
    {
      // Puts the caret just after the last entered character; with an empty field -1 + 1 gives 0.
      CaretIndex = this.GetProvider().LastAssignedPosition + 1;
      base.OnGotFocus(EventArgs);
    }
    /// <summary>
    /// Переопределения события смены выделения.
    /// </summary>
    /// <param name="EventArgs">Аргументы события.</param>
    protected override void OnSelectionChanged( RoutedEventArgs EventArgs )
    {
      // While nothing is entered the caret is pinned to the start, so typing always begins at the
      // first position.
      if( GetIsEmpty() )
      {
        if( CaretIndex != 0 )
        {
          CaretIndex = 0;
          EventArgs.Handled = true;
        }
      }
      base.OnSelectionChanged(EventArgs);

    }
    #endregion

    #region Private functions

    /// <summary>
    /// Найти редактируемый символ.
    /// </summary>
    /// <param name="Position">Текущая позиция.</param>
    /// <returns>Индекс символа.</returns>
    private int FindEditableSymbol( int Position )
    {
      int Result = this.GetProvider().FindEditPositionFrom(Position, true);
      // If no editable position lies at or after Position, Position itself is returned and the
      // insert or remove there simply fails.
      return Result == -1 ? Position : Result;
    }
    /// <summary>
    /// Найти обратный редактируемый символ.
    /// </summary>
    /// <param name="Position">Текущая позиция.</param>
    /// <returns>Индекс символа.</returns>
    private int FindEditableSymbolBack( int Position )
    {
      // Stops at -1 when only literals lie to the left, and callers treat that as nothing to
      // remove.
      while( Position >= 0 && !this.GetProvider().IsEditPosition(Position) )
        --Position;
      return Position;
    }
    /// <summary>
    /// Определиться, можно ли передать введенные данные.
    /// </summary>
    /// <param name="Key">Введеный ключ.</param>
    /// <param name="TextIndex">Текущая позиция символа.</param>
    /// <returns>Возмжность обработки ввода.</returns>
    private bool CanPassInput( Key Key, int TextIndex )
    {
      int VirtualKey = KeyInterop.VirtualKeyFromKey(Key);
      char KeyChar = (char)VirtualKey;
      // Numeric keypad virtual keys 96..105 map to '0'..'9'; other keys are used as their raw
      // virtual key code, which matches the character only for digits and letters.
      if( VirtualKey >= 96 && VirtualKey <= 105 )
        KeyChar = (char)( '0' + ( VirtualKey - 96 ) );
      MaskedTextResultHint TextHint;
      return GetProvider().VerifyChar(KeyChar, TextIndex, out TextHint);
    }
    /// <summary>
    /// Отображение текста в текстовом поле.
    /// </summary>
    /// <param name="Position">Текущая позиция.</param>
    private void Display( int Position )
    {
      // When not focused the provider flags decide whether prompts and literals appear; when
      // focused the full display string with prompts is shown for editing.
      if( !IsFocused )
        Text = GetProvider().ToString(GetProvider().IncludePrompt, GetProvider().IncludeLiterals);
      else
        Text = GetProvider().ToDisplayString();
      // RawValue holds text only when the mask is complete and no validation errors exist on this
      // element or its logical children; otherwise it is empty.
      if( this.GetProvider().MaskCompleted && this.IsValid() )
        this.SetRawValue(GetProvider().ToString(GetProvider().IncludePrompt, GetProvider().IncludeLiterals));
      else
        this.SetRawValue(string.Empty);
      SelectionStart = Position;
    }
    /// <summary>
    /// Удаление символов с текстового поля.
    /// </summary>
    /// <param name="Position">Начальная позиция.</param>
    /// <param name="Length">Количество удаляемых символов.</param>
    private void Delete( int Position, int Length )
    {
      // RemoveAt takes an inclusive end, so a selection of Length 3 from 4 removes positions 4..6.
      if( GetProvider().RemoveAt(Position, Position + Length - 1) )
        Display(Position);
    }
    /// <summary>
    /// Удаление символа с текстового поля.
    /// </summary>
    /// <param name="Position">Позиция удаляемого символа.</param>
    private void RemoveSymbol( int Position )
    {
      if( Position >= 0 && Position < GetProvider().Length && GetProvider().RemoveAt(Position) )
        Display(Position);
    }
    /// <summary>
    /// Вставка текста.
    /// </summary>
    /// <param name="Text">Текст.</param>
    /// <param name="StartPosition">Позиция вставки.</param>
    /// <returns>Новая позиция курсора.</returns>
    private int ExecuteInputText( string Text, int StartPosition )
    {
      // At or past the end of the text nothing is inserted and only the caret is redrawn.
      if( StartPosition < this.Text.Length )
      {
        //Символы для попытки вставки.
        var InputSymbols = Text;
        for( int index = 0; index < InputSymbols.Length; ++index )
        {
          var CurrentCharacter = InputSymbols[index];
          //Ищем следующий редактируемый символ
          StartPosition = FindEditableSymbol(StartPosition);
          //Если удается его найти то записать и перейти на новую позицию.
          if( ( Keyboard.IsKeyToggled(Key.Insert) && GetProvider().Replace(CurrentCharacter, StartPosition) ) ||
              GetProvider().InsertAt(CurrentCharacter, StartPosition) )
            ++StartPosition;
          //Ищем следующий редактируемый символ
          StartPosition = this.FindEditableSymbol(StartPosition);
        }
      }
      Display(StartPosition);
      return StartPosition;
    }
    /// <summary>
    /// Нет ли ошибок валидации у элемента и его дочерних элементов.
    /// </summary>
    /// <returns>Все ли верно.</returns>
    public bool IsValid()
    {
      return IsChildrenValid(this);
    }
    /// <summary>
    /// Проверка корректности ввода.
    /// </summary>
    /// <param name="Element">Объект.</param>
    /// <returns>Все ли верно.</returns>
    private bool IsChildrenValid( DependencyObject Element )
    {
      return !Validation.GetHasError(Element) && LogicalTreeHelper.GetChildren(Element).OfType<DependencyObject>().All(IsChildrenValid);
    }
    #endregion
  }
}
