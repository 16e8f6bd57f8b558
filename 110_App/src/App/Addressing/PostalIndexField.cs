namespace App.Addressing
{
    using App.Adapters2;
    using App.Forms3;
    using App.Grid;
    using App.Import2;
    using App.Lists;
    using App.Resources;

    /// <summary>
    /// Поле "Индекс"
    /// </summary>
    public class PostalIndexField : ITextDocument
    {
        /// <name>Индекс</name>
        public const string IndexCaption = "Индекс";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'z'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.IndexText(); }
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
        /// Метод, выполняющий запрос на обновление выбранных записей
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The cast throws when the record is not an IDetailOwner.
            IDetailOwner owner = (IDetailOwner)record;

            // A value equal to the empty text is ignored, so an index already set stays.
            if (value != StringTable.EmptyText())
            {
                // Every listed item receives the same Code; an item that is not INameFields throws
                // and stops the loop.
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    ((INameFields)item).Code = value;
                }
            }
        }

        /// <summary>
        /// Создаёт новое поле "Индекс"
        /// </summary>
        public PostalIndexField()
        {
        }

        /// <summary>
        /// Статическое поле "Индекс"
        /// </summary>
        public static ITextDocument Instance = new PostalIndexField();
    }
}
