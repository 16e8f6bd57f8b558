namespace App.Addressing
{
    using App.Import2;
    using App.Lists;
    using App.Resources;

    /// <summary>
    /// Поле "Юридический адрес"
    /// </summary>
    public class LegalAddressField : ITextDocument, INamedItem
    {
        /// <name>Юридический адрес</name>
        public const string LegalAddressCaption = "Юридический адрес";

        /// <summary>
        /// Подсказка поля
        /// </summary>
        public string GetErrorCount
        {
            get { return StringTable.LegalAddressHint(); }
        }

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'L'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.LegalAddressText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressKindTitle(); }
        }

        /// <summary>
        /// Отмечает вид адреса как выбранный
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The Contains check keeps SelectedTokens free of duplicates however many records are
            // imported.
            if (!OptionsForm.SelectedTokens.Contains(StringTable.LegalAddressText()))
            {
                OptionsForm.SelectedTokens.Add(StringTable.LegalAddressText());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Юридический адрес"
        /// </summary>
        public LegalAddressField()
        {
        }

        /// <summary>
        /// Статическое поле "Юридический адрес"
        /// </summary>
        public static LegalAddressField Instance = new LegalAddressField();
    }

    /// <summary>
    /// Поле "Фактический адрес"
    /// </summary>
    public class ActualAddressField : ITextDocument, INamedItem
    {
        /// <name>Фактический адрес</name>
        public const string ActualAddressCaption = "Фактический адрес";

        /// <summary>
        /// Подсказка поля
        /// </summary>
        public string GetErrorCount
        {
            get { return StringTable.ActualAddressHint(); }
        }

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'F'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.ActualAddressText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressKindTitle(); }
        }

        /// <summary>
        /// Отмечает вид адреса как выбранный
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The Contains check keeps SelectedTokens free of duplicates.
            if (!OptionsForm.SelectedTokens.Contains(StringTable.ActualAddressText()))
            {
                OptionsForm.SelectedTokens.Add(StringTable.ActualAddressText());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Фактический адрес"
        /// </summary>
        public ActualAddressField()
        {
        }

        /// <summary>
        /// Статическое поле "Фактический адрес"
        /// </summary>
        public static ActualAddressField Instance = new ActualAddressField();
    }

    /// <summary>
    /// Поле "Почтовый адрес"
    /// </summary>
    public class MailingAddressField : ITextDocument, INamedItem
    {
        /// <name>Почтовый адрес</name>
        public const string MailingAddressCaption = "Почтовый адрес";

        /// <summary>
        /// Подсказка поля
        /// </summary>
        public string GetErrorCount
        {
            get { return StringTable.MailingAddressHint(); }
        }

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'R'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.MailingAddressText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressKindTitle(); }
        }

        /// <summary>
        /// Отмечает вид адреса как выбранный
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The Contains check keeps SelectedTokens free of duplicates.
            if (!OptionsForm.SelectedTokens.Contains(StringTable.MailingAddressText()))
            {
                OptionsForm.SelectedTokens.Add(StringTable.MailingAddressText());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Почтовый адрес"
        /// </summary>
        public MailingAddressField()
        {
        }

        /// <summary>
        /// Статическое поле "Почтовый адрес"
        /// </summary>
        public static MailingAddressField Instance = new MailingAddressField();
    }
}
