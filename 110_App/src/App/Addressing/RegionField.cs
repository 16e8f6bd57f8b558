namespace App.Addressing
{
    using App.Adapters2;
    using App.Forms3;
    using App.Import2;
    using App.Lists;
    using App.Resources;
    using Contracts.Mapping;

    /// <summary>
    /// Поле "Регион"
    /// </summary>
    public class RegionField : ITextDocument
    {
        /// <name>Регион</name>
        public const string RegionCaption = "Регион";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'p'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.RegionText(); }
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
        /// Создаёт новое поле "Регион"
        /// </summary>
        public RegionField()
        {
        }

        /// <summary>
        /// Статическое поле "Регион"
        /// </summary>
        public static RegionField Instance = new RegionField();

        /// <summary>
        /// Метод, выполняющий запрос на обновление выбранных записей
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The cast throws InvalidCastException when the record is not an IDetailOwner, so this
            // field works only on records with detail items.
            IDetailOwner owner = (IDetailOwner)record;

            // A value equal to the empty text leaves every selected item unchanged rather than
            // clearing it.
            if (value != StringTable.EmptyText())
            {
                // Only the items chosen by OptionsForm.BuildOptionList receive the region; others
                // keep their content.
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    ((IContentLink)item).Content = value;
                }
            }
        }
    }
}
