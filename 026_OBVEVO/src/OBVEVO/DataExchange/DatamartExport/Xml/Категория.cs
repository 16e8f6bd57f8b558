/*
 * Declares plain data holders that nest into a tree: a Категория groups arrays of Объект and two
 * other item types, and each Объект can hold sub-objects for Количество, Стоимость, Списание,
 * Залог, Продажа and three detail blocks. Every member is a private field behind a bare get/set
 * pair, with no validation, defaults or cross-field checks, so whatever the caller assigns is
 * exactly what is emitted. These classes carry no XML attributes. When they are reached from a
 * serialized root, default XmlSerializer rules apply: element names come from public property
 * names, and array items are named after their type.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    /// <summary>
    /// Top-level group in the tree. The three arrays start null and nothing here allocates them, so
    /// a caller that leaves one unset gets no element for it rather than an empty list. Renaming
    /// any property changes the element name in the output document.
    /// </summary>
    public class Категория
    {
        private string группаField;

        private Объект[] объектыField;

        private Задолженность[] дебиторская_задолженностьField;

        private Имущество[] имущество_у_третьих_лицField;

        public string Группа
        {
            get { return this.группаField; }
            set { this.группаField = value; }
        }

        public Объект[] Объекты
        {
            get { return this.объектыField; }
            set { this.объектыField = value; }
        }

        /// <summary>
        /// Under default XmlSerializer rules the array is written as an element named after this
        /// property, wrapping one element per item named after the item type, for example one
        /// Задолженность element per entry.
        /// </summary>
        public Задолженность[] Дебиторская_задолженность
        {
            get { return this.дебиторская_задолженностьField; }
            set { this.дебиторская_задолженностьField = value; }
        }

        public Имущество[] Имущество_у_третьих_лиц
        {
            get { return this.имущество_у_третьих_лицField; }
            set { this.имущество_у_третьих_лицField = value; }
        }
    }

    /// <summary>
    /// One row of the tree. The Guid, the long and the two bools are value types, and there are no
    /// matching ...Specified members, so they are always written even when never assigned.
    /// Reference-typed members such as Залог or Продажа drop out of the output when left null.
    /// </summary>
    public class Объект
    {
        private System.Guid iD_ОбъектаField;

        private string подгруппаField;

        private long номерField;

        private string инвентарный_номерField;

        private string наименованиеField;

        /// <summary>
        /// Kept as a string, so the value passes through exactly as given; nothing checks that it
        /// is numeric or in any range.
        /// </summary>
        private string год_выпускаField;

        private Количество количествоField;

        private Стоимость стоимостьField;

        private Списание списаниеField;

        /// <summary>
        /// Both flags default to false, so a builder that never sets them still writes false rather
        /// than leaving the element out.
        /// </summary>
        private bool в_наличииField;

        private bool на_балансеField;

        private Залог залогField;

        private Продажа продажаField;

        /// <summary>
        /// The three detail blocks are independent of each other and of Подгруппа; nothing here
        /// stops several from being set at once or requires any of them.
        /// </summary>
        private Дополнительная_информация_недвижимость дополнительная_информация_недвижимостьField;

        private Информация_о_транспортном_средстве дополнительная_информация_транспортField;

        private Информация_о_денежных_средствах дополнительная_информация_денежные_средстваField;

        private string доп_информацияField;

        public System.Guid ID_Объекта
        {
            get { return this.iD_ОбъектаField; }
            set { this.iD_ОбъектаField = value; }
        }

        public string Подгруппа
        {
            get { return this.подгруппаField; }
            set { this.подгруппаField = value; }
        }

        public long Номер
        {
            get { return this.номерField; }
            set { this.номерField = value; }
        }

        public string Инвентарный_номер
        {
            get { return this.инвентарный_номерField; }
            set { this.инвентарный_номерField = value; }
        }

        public string Наименование
        {
            get { return this.наименованиеField; }
            set { this.наименованиеField = value; }
        }

        public string Год_выпуска
        {
            get { return this.год_выпускаField; }
            set { this.год_выпускаField = value; }
        }

        public Количество Количество
        {
            get { return this.количествоField; }
            set { this.количествоField = value; }
        }

        public Стоимость Стоимость
        {
            get { return this.стоимостьField; }
            set { this.стоимостьField = value; }
        }

        public Списание Списание
        {
            get { return this.списаниеField; }
            set { this.списаниеField = value; }
        }

        public bool В_наличии
        {
            get { return this.в_наличииField; }
            set { this.в_наличииField = value; }
        }

        public bool На_балансе
        {
            get { return this.на_балансеField; }
            set { this.на_балансеField = value; }
        }

        public Залог Залог
        {
            get { return this.залогField; }
            set { this.залогField = value; }
        }

        public Продажа Продажа
        {
            get { return this.продажаField; }
            set { this.продажаField = value; }
        }

        public Дополнительная_информация_недвижимость Дополнительная_информация_недвижимость
        {
            get { return this.дополнительная_информация_недвижимостьField; }
            set { this.дополнительная_информация_недвижимостьField = value; }
        }

        /// <summary>
        /// The property name differs from its type name Информация_о_транспортном_средстве. The
        /// element is named after the property, so the output shows
        /// Дополнительная_информация_транспорт whatever the type is called.
        /// </summary>
        public Информация_о_транспортном_средстве Дополнительная_информация_транспорт
        {
            get { return this.дополнительная_информация_транспортField; }
            set { this.дополнительная_информация_транспортField = value; }
        }

        public Информация_о_денежных_средствах Дополнительная_информация_денежные_средства
        {
            get { return this.дополнительная_информация_денежные_средстваField; }
            set { this.дополнительная_информация_денежные_средстваField = value; }
        }

        public string Доп_информация
        {
            get { return this.доп_информацияField; }
            set { this.доп_информацияField = value; }
        }
    }

    /// <summary>
    /// Pairs a numeric count with a free-text unit. Единиц is a double, so a fractional value such
    /// as 2.5 passes through, and Мера is not checked against any list.
    /// </summary>
    public class Количество
    {
        private double единицField;

        private string мераField;

        public double Единиц
        {
            get { return this.единицField; }
            set { this.единицField = value; }
        }

        public string Мера
        {
            get { return this.мераField; }
            set { this.мераField = value; }
        }
    }

    /// <summary>
    /// Three independent doubles with no relation enforced between them. Each defaults to 0 and is
    /// written as 0 when unassigned, so a zero in the output does not show that a value was
    /// supplied.
    /// </summary>
    public class Стоимость
    {
        private double первоначальнаяField;

        private double остаточнаяField;

        private double оценочнаяField;

        public double Первоначальная
        {
            get { return this.первоначальнаяField; }
            set { this.первоначальнаяField = value; }
        }

        public double Остаточная
        {
            get { return this.остаточнаяField; }
            set { this.остаточнаяField = value; }
        }

        public double Оценочная
        {
            get { return this.оценочнаяField; }
            set { this.оценочнаяField = value; }
        }
    }

    /// <summary>
    /// Дата_списания is a plain string, so its format is whatever the caller put in. By contrast,
    /// the root's Информация_на_дату goes through a date helper.
    /// </summary>
    public class Списание
    {
        private bool списаноField;

        private string дата_списанияField;

        private string основаниеField;

        public bool Списано
        {
            get { return this.списаноField; }
            set { this.списаноField = value; }
        }

        public string Дата_списания
        {
            get { return this.дата_списанияField; }
            set { this.дата_списанияField = value; }
        }

        public string Основание
        {
            get { return this.основаниеField; }
            set { this.основаниеField = value; }
        }
    }

    /// <summary>
    /// Same shape as Списание except that the bool flag is replaced by a double Сумма_списания. The
    /// types are separate and share no base, so a change to one is not picked up by the other.
    /// </summary>
    public class Списание_Задолженности
    {
        private double сумма_списанияField;

        private string дата_списанияField;

        private string основаниеField;

        public double Сумма_списания
        {
            get { return this.сумма_списанияField; }
            set { this.сумма_списанияField = value; }
        }

        public string Дата_списания
        {
            get { return this.дата_списанияField; }
            set { this.дата_списанияField = value; }
        }

        public string Основание
        {
            get { return this.основаниеField; }
            set { this.основаниеField = value; }
        }
    }

    /// <summary>
    /// The creditor is carried both as a text value and as a Guid, and nothing keeps the two in
    /// step. The Guid is always serialized because it is a value type.
    /// </summary>
    public class Залог
    {
        private bool объект_залогаField;

        private string кредиторField;

        private System.Guid iD_КредитораField;

        public bool Объект_залога
        {
            get { return this.объект_залогаField; }
            set { this.объект_залогаField = value; }
        }

        public string Кредитор
        {
            get { return this.кредиторField; }
            set { this.кредиторField = value; }
        }

        public System.Guid ID_Кредитора
        {
            get { return this.iD_КредитораField; }
            set { this.iD_КредитораField = value; }
        }
    }

    /// <summary>
    /// The price is a double and the contract number and date are free strings. None of them is
    /// checked against Продан, so a price can be exported alongside a false flag.
    /// </summary>
    public class Продажа
    {
        private bool проданField;

        private double ценаField;

        private string номер_договораField;

        private string дата_договораField;

        public bool Продан
        {
            get { return this.проданField; }
            set { this.проданField = value; }
        }

        public double Цена
        {
            get { return this.ценаField; }
            set { this.ценаField = value; }
        }

        public string Номер_договора
        {
            get { return this.номер_договораField; }
            set { this.номер_договораField = value; }
        }

        public string Дата_договора
        {
            get { return this.дата_договораField; }
            set { this.дата_договораField = value; }
        }
    }

    /// <summary>
    /// Mirrors Продажа with the flag renamed. The backing field's trailing underscore has no effect
    /// on output, because only the public property name reaches the XML.
    /// </summary>
    public class Продажа_задолженности
    {
        private bool задолженность_продана_Field;

        private double ценаField;

        private string номер_договораField;

        private string дата_договораField;

        public bool Задолженность_продана
        {
            get { return this.задолженность_продана_Field; }
            set { this.задолженность_продана_Field = value; }
        }

        public double Цена
        {
            get { return this.ценаField; }
            set { this.ценаField = value; }
        }

        public string Номер_договора
        {
            get { return this.номер_договораField; }
            set { this.номер_договораField = value; }
        }

        public string Дата_договора
        {
            get { return this.дата_договораField; }
            set { this.дата_договораField = value; }
        }
    }
}
