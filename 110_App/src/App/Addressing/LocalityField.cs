namespace App.Addressing
{
    using App.Adapters2;
    using App.Forms3;
    using App.Grid;
    using App.Import2;
    using App.Lists;
    using App.Resources;

    /// <summary>
    /// Поле "Населенный пункт"
    /// </summary>
    public class LocalityField : ITextDocument
    {
        /// <name>Населенный пункт</name>
        public const string LocalityCaption = "Населенный пункт";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'c'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.LocalityText(); }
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
        /// Создаёт новое поле "Населенный пункт"
        /// </summary>
        public LocalityField()
        {
        }

        /// <summary>
        /// Статическое поле "Населенный пункт"
        /// </summary>
        public static ITextDocument Instance = new LocalityField();

        /// <summary>
        /// Метод, выполняющий запрос на обновление выбранных записей
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The cast throws when the record is not an IDetailOwner.
            IDetailOwner owner = (IDetailOwner)record;

            // A value equal to the empty text is skipped, so existing categories are never cleared
            // here.
            if (value != StringTable.EmptyText())
            {
                // Each option item is cast to INameFields; an item of another type throws partway
                // through, leaving earlier items updated.
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    ((INameFields)item).Category = value;
                }
            }
        }
    }
}
