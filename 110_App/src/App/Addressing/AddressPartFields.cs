namespace App.Addressing
{
    using App.Adapters2;
    using App.Forms3;
    using App.Import2;
    using App.Items;
    using App.Lists;
    using App.Resources;

    /// <summary>
    /// Поле "Номер дома"
    /// </summary>
    public class HouseNumberField : ITextDocument
    {
        /// <name>Номер дома</name>
        public const string HouseNumberCaption = "Номер дома";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'h'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.HouseNumberText(); }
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
            // The cast throws when the record is not an IDetailOwner, before the value is even
            // checked.
            IDetailOwner owner = (IDetailOwner)record;
            // The empty text leaves all items unchanged.
            if (value != StringTable.EmptyText())
            {
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    AddressBuilder builder = item as AddressBuilder;
                    // Items that are not AddressBuilder are skipped rather than failing, unlike
                    // the territorial fields.
                    if (builder != null)
                    {
                        builder.Line1 = value;
                    }
                }
            }
        }

        /// <summary>
        /// Создаёт новое поле "Номер дома"
        /// </summary>
        public HouseNumberField()
        {
        }

        /// <summary>
        /// Статическое поле "Номер дома"
        /// </summary>
        public static ITextDocument Instance = new HouseNumberField();
    }

    /// <summary>
    /// Поле "Номер квартиры"
    /// </summary>
    public class ApartmentField : ITextDocument
    {
        /// <name>Номер квартиры</name>
        public const string ApartmentCaption = "Номер квартиры";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'k'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.ApartmentText(); }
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
            // The empty text leaves all items unchanged.
            if (value != StringTable.EmptyText())
            {
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    AddressBuilder builder = item as AddressBuilder;
                    // Non-AddressBuilder items are skipped.
                    if (builder != null)
                    {
                        builder.Line2 = value;
                    }
                }
            }
        }

        /// <summary>
        /// Создаёт новое поле "Номер квартиры"
        /// </summary>
        public ApartmentField()
        {
        }

        /// <summary>
        /// Статическое поле "Номер квартиры"
        /// </summary>
        public static ITextDocument Instance = new ApartmentField();
    }

    /// <summary>
    /// Поле "Корпус"
    /// </summary>
    public class BuildingField : ITextDocument
    {
        /// <name>Корпус</name>
        public const string BuildingCaption = "Корпус";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'b'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.BuildingText(); }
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
            // The empty text leaves all items unchanged.
            if (value != StringTable.EmptyText())
            {
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    AddressBuilder builder = item as AddressBuilder;
                    // Non-AddressBuilder items are skipped.
                    if (builder != null)
                    {
                        builder.Line3 = value;
                    }
                }
            }
        }

        /// <summary>
        /// Создаёт новое поле "Корпус"
        /// </summary>
        public BuildingField()
        {
        }

        /// <summary>
        /// Статическое поле "Корпус"
        /// </summary>
        public static ITextDocument Instance = new BuildingField();
    }

    /// <summary>
    /// Поле "Улица"
    /// </summary>
    public class StreetField : ITextDocument
    {
        /// <name>Улица</name>
        public const string StreetCaption = "Улица";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'r'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.StreetText(); }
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
            // The empty text leaves all items unchanged.
            if (value != StringTable.EmptyText())
            {
                foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                {
                    AddressBuilder builder = item as AddressBuilder;
                    // Non-AddressBuilder items are skipped.
                    if (builder != null)
                    {
                        builder.Line4 = value;
                    }
                }
            }
        }

        /// <summary>
        /// Создаёт новое поле "Улица"
        /// </summary>
        public StreetField()
        {
        }

        /// <summary>
        /// Статическое поле "Улица"
        /// </summary>
        public static ITextDocument Instance = new StreetField();
    }
}
