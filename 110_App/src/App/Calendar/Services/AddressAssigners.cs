namespace App.Calendar.Services
{
    using App.Adapters2;
    using App.Addressing;
    using App.Binding;
    using App.Import2;
    using App.Resources;

    /// <summary>
    /// Поле адреса, записывающее значение в улицу записи
    /// </summary>
    public class TownAssigner : AddressFieldBase
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public override char Encoding
        {
            get { return 't'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public override string Text
        {
            get { return StringTable.TownText(); }
            set { }
        }

        /// <summary>
        /// Записывает значение в запись с полями адреса
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="item">Запись, в которой идёт модификация</param>
        public override void Apply(string value, IFieldItem item)
        {
            // The empty text is ignored; the item must also be an IAddressBook or the cast throws.
            if (value != StringTable.EmptyText())
            {
                ((IAddressBook)item).Street = value;
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        public TownAssigner()
        {
        }

        /// <summary>
        /// Статическое поле
        /// </summary>
        public static ITextDocument Instance = new TownAssigner();
    }

    /// <summary>
    /// Поле адреса, записывающее значение в город записи
    /// </summary>
    public class DistrictAssigner : AddressFieldBase
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public override char Encoding
        {
            get { return 's'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public override string Text
        {
            get { return StringTable.DistrictText(); }
            set { }
        }

        /// <summary>
        /// Записывает значение в запись с полями адреса
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="item">Запись, в которой идёт модификация</param>
        public override void Apply(string value, IFieldItem item)
        {
            // The empty text is ignored, so an existing City value stays.
            if (value != StringTable.EmptyText())
            {
                item.City = value;
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        public DistrictAssigner()
        {
        }

        /// <summary>
        /// Статическое поле
        /// </summary>
        public static ITextDocument Instance = new DistrictAssigner();
    }

    /// <summary>
    /// Поле адреса, записывающее значение в почтовый индекс записи
    /// </summary>
    public class StreetAssigner : AddressFieldBase
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public override char Encoding
        {
            get { return 'N'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public override string Text
        {
            get { return StringTable.GetString23521(); }
            set { }
        }

        /// <summary>
        /// Записывает значение в запись с полями адреса
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="item">Запись, в которой идёт модификация</param>
        public override void Apply(string value, IFieldItem item)
        {
            // The empty text is ignored, so an existing Postcode stays.
            if (value != StringTable.EmptyText())
            {
                item.Postcode = value;
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        public StreetAssigner()
        {
        }

        /// <summary>
        /// Статическое поле
        /// </summary>
        public static ITextDocument Instance = new StreetAssigner();
    }
}
