namespace App.Addressing
{
    using App.Forms3;
    using App.Import2;
    using App.Resources;

    /// <summary>
    /// Поле, записывающее значение в ссылку записи
    /// </summary>
    public class RawAddressField : ITextDocument
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'e'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.RawAddressText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Метод, выполняющий запрос на обновление записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The empty text is ignored, so an existing reference is never cleared by this field.
            if (value != StringTable.EmptyText())
            {
                (record as IReportable2).SetReference(value);
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        public RawAddressField()
        {
        }

        /// <summary>
        /// Статическое поле
        /// </summary>
        public static ITextDocument Instance = new RawAddressField();
    }

    /// <summary>
    /// Поле, дописывающее значение к имени записи
    /// </summary>
    public class FormattedAddressField : ITextDocument
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'n'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.FormattedAddressText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Метод, выполняющий запрос на обновление записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // When Name3 is the empty text the value becomes the whole name; otherwise it is
            // joined to the trimmed current name with PrefixedValueFormat, so repeated imports
            // keep extending the name.
            if (value != StringTable.EmptyText())
            {
                // The hard cast here throws for a record that is not IReportable2, unlike the "as"
                // cast in RawAddressField.
                IReportable2 reportable = (IReportable2)record;
                ((INameHolder)reportable).Name4(reportable.Name3() == StringTable.EmptyText() ? value : string.Format(StringTable.PrefixedValueFormat(), reportable.Name3().Trim(), value));
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        public FormattedAddressField()
        {
        }

        /// <summary>
        /// Статическое поле
        /// </summary>
        public static ITextDocument Instance = new FormattedAddressField();
    }
}
