using System;
using System.Xml.Serialization;
using System.Xml;

namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    #region Оперативно_рабочая_информация_о_текущих_требованиях
    /// <summary>
    /// Root of the current-claims document; every nested type below is serialized by element name
    /// through the default property mapping.
    /// </summary>
    [Serializable()]
    [XmlRoot("Оперативно_рабочая_информация_о_текущих_требованиях", Namespace = "myNamespace")]
    public class Оперативно_рабочая_информация_о_текущих_требованиях
    {
        /// <summary>
        /// Схема
        /// </summary>
        public string Схема { get; set; }

        /// <summary>
        /// Stored as a date, but exposed as a dd.MM.yyyy string through XMLModelDateHelper.
        /// </summary>
        private DateTime? _date;
        public string Информация_на_дату
        {
            get
            {
                return OBVEVO.DataExchange.Xml.XMLModelDateHelper.GetDateString(_date);
            }
            set
            {
                _date = OBVEVO.DataExchange.Xml.XMLModelDateHelper.SetDate(value);
            }
        }

        /// <summary>
        /// Должник
        /// </summary>
        public Должник Должник { get; set; }

        /// <summary>
        /// Номер судебного дела
        /// </summary>
        public string Номер_судебного_дела { get; set; }

        /// <summary>
        /// Тип процедуры 
        /// </summary>
        public string Тип_процедуры { get; set; }

        /// <summary>
        /// Кредиторы
        /// </summary>
        public Кредитор[] Кредиторы { get; set; }

    }

    /// <summary>
    /// Информация о должнике
    /// </summary>
    public class Должник
    {
        /// <summary>
        /// Наименование должника
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// ОГРН должника
        /// </summary>
        public string ОГРН { get; set; }

        /// <summary>
        /// ИНН должника
        /// </summary>
        public string ИНН { get; set; }
    }

    /// <summary>
    /// Информация о кредиторе
    /// </summary>
    public class Кредитор
    {
        /// <summary>
        /// ID кредитора
        /// </summary>
        public Guid ID_Кредитора { get; set; }

        /// <summary>
        /// Normally only one of Организация and Физическое_лицо is filled. A null one is not
        /// written, because reference properties without IsNullable are skipped.
        /// </summary>
        public Организация Организация { get; set; }
        
        public Физическое_лицо Физическое_лицо { get; set; }
        /// <summary>
        /// Адрес регистрации/проживания кредитора
        /// </summary>
        public string Адрес { get; set; }

        /// <summary>
        /// Почтовый адрес кредитора
        /// </summary>
        public string Адрес_почтовых_уведомлений { get; set; }

        /// <summary>
        /// Контактные телефоны кредитора
        /// </summary>
        public string Контактные_телефоны { get; set; }
        
        /// <summary>
        /// Банковские реквизиты кредитора
        /// </summary>
        public Банковские_реквизиты Банковские_реквизиты { get; set; }

        /// <summary>
        /// Список требований
        /// </summary>
        public Требование[] Требования { get; set; }
    }

    /// <summary>
    /// Информация о организации-кредиторе
    /// </summary>
    public class Организация
    {
        /// <summary>
        /// Наименование организации-кредитора
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Руководитель организации
        /// </summary>
        public string Руководитель { get; set; }

        /// <summary>
        /// ОГРН
        /// </summary>
        public string ОГРН { get; set; }
        
        /// <summary>
        /// ИНН
        /// </summary>
        public string ИНН { get; set; }
    }

    /// <summary>
    /// Информация о кредиторе - физическом лице
    /// </summary>
    public class Физическое_лицо
    {
        /// <summary>
        /// Паспортные данные
        /// </summary>
        public Паспортные_данные Паспортные_данные { get; set; }

        /// <summary>
        /// Имя физического лица
        /// </summary>
        public string Имя { get; set; }

        /// <summary>
        /// Фамилия физического лица
        /// </summary>
        public string Фамилия { get; set; }

        /// <summary>
        /// Отчество физического лица
        /// </summary>
        public string Отчество { get; set; }

        /// <summary>
        /// СНИЛС физического лица
        /// </summary>
        public string СНИЛС { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        public string ИНН { get; set; }
    }

    public class Паспортные_данные
    {
        /// <summary>
        /// Серия
        /// </summary>
        public string Серия { get; set; }

        /// <summary>
        /// Номер
        /// </summary>
        public string Номер { get; set; }

        /// <summary>
        /// Выдан
        /// </summary>
        public string Выдан { get; set; }
    }

    public class Банковские_реквизиты
    {
        /// <summary>
        /// Наименование банка
        /// </summary>
        public string Банк { get; set; }

        /// <summary>
        /// Корреспондентский счет (банковский счет банка в БР)
        /// </summary>
        public string Кор_счет { get; set; }

        /// <summary>
        /// БИК банка
        /// </summary>
        public string БИК { get; set; }

        /// <summary>
        /// Номер счета кредитора в Банке, указанном в графе «Наименование банка»
        /// </summary>
        public string Номер_счета { get; set; }

        /// <summary>
        /// Реквизиты счета кредитора (неструктурированные)
        /// </summary>
        public string Неструктурировано { get; set; }
    }

    /// <summary>
    /// Требование по выгрузке в Хранилище Упр.Процедурами
    /// </summary>
    public class Требование
    {
        /// <summary>
        /// Очередь
        /// </summary>
        public string Очередь { get; set; }

        /// <summary>
        /// Дата возникновения
        /// </summary>
        public string Дата_возникновения { get; set; }

        /// <summary>
        /// Первоначальная сумма требования
        /// </summary>
        public string Размер { get; set; }

        /// <summary>
        /// Текущее назначение платежа
        /// </summary>
        public string Назначение { get; set; }

        /// <summary>
        /// Основания возникновения требования
        /// </summary>
        public string Основание { get; set; }

        /// <summary>
        /// Список погашений по требованию
        /// </summary>
        public Погашение[] Погашения { get; set; }
    }

    /// <summary>
    /// Погашение требования
    /// </summary>
    public class Погашение
    {
        /// <summary>
        /// Дата погашения
        /// </summary>
        public string Дата { get; set; }

        /// <summary>
        /// Остаток суммы требования
        /// </summary>
        public string Остаток { get; set; }

        /// <summary>
        /// Сумма погашения
        /// </summary>
        public string Сумма { get; set; }

        /// <summary>
        /// Реквизиты платежного поручения
        /// </summary>
        public string Реквизиты { get; set; }
    }
    #endregion

    #region Оперативно_рабочая_информация_о_конкурсной_массе
    /// <summary>
    /// Root of the bankruptcy estate document; it shares the dd.MM.yyyy date handling used by the
    /// claims document.
    /// </summary>
    [Serializable()]
    [XmlRoot("Оперативно_рабочая_информация_о_конкурсной_массе", Namespace = "myNamespace")]
    public class Оперативно_рабочая_информация_о_конкурсной_массе
    {
        /// <summary>
        /// Схема данных
        /// </summary>
        public string Схема { get; set; }

        /// <summary>
        /// Информация на дату
        /// </summary>
        private DateTime? _date;
        public string Информация_на_дату
        {
            get
            {
                return OBVEVO.DataExchange.Xml.XMLModelDateHelper.GetDateString(_date);
            }
            set
            {
                _date = OBVEVO.DataExchange.Xml.XMLModelDateHelper.SetDate(value);
            }
        }

        /// <summary>
        /// Категория в конкурсной массе. 
        /// </summary>
        public Категория[] Конкурсная_масса { get; set; }
    }

    /// <summary>
    /// Категория конкурсной массы
    /// </summary>
    public class Категория
    {
        /// <summary>
        /// Группа.
        /// </summary>
        public string Группа { get; set; }

        /// <summary>
        /// Объекты.
        /// </summary>
        public Объект[] Объекты { get; set; }

        /// <summary>
        /// Дебиторская задолженность.
        /// </summary>
        public Задолженность[] Дебиторская_задолженность { get; set; }

        /// <summary>
        /// Имущество у третьих лиц.
        /// </summary>
        public Имущество[] Имущество_у_третьих_лиц { get; set; }
    }
    /// <summary>
    /// Сведения об объекте конкурсной массы
    /// </summary>
    public class Объект
    {
        /// <summary>
        /// Идентификатор объекта в системе АМА
        /// </summary>
        public Guid ID_Объекта { get; set; }

        /// <summary>
        /// Подгруппа.
        /// </summary>
        public string Подгруппа { get; set; }

        /// <summary>
        /// Порядковый номер.
        /// </summary>
        public long Номер { get; set; }

        /// <summary>
        /// Инвентарный номер.
        /// </summary>
        public string Инвентарный_номер { get; set; }

        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Год выпуска.
        /// </summary>
        public string Год_выпуска { get; set; }
        
        /// <summary>
        /// Количество.
        /// </summary>
        public Количество Количество { get; set; }

        /// <summary>
        /// Стоимость.
        /// </summary>
        public Стоимость Стоимость { get; set; }

        /// <summary>
        /// Списание.
        /// </summary>
        public Списание Списание { get; set; }

        /// <summary>
        /// В наличии.
        /// </summary>
        public bool В_наличии { get; set; }

        /// <summary>
        /// На балансе.
        /// </summary>
        public bool На_балансе { get; set; }

        /// <summary>
        /// Залог.
        /// </summary>
        public Залог Залог { get; set; }

        /// <summary>
        /// Продажа.
        /// </summary>
        public Продажа Продажа { get; set; }

        /// <summary>
        /// Дополнительная информация для типа имущества - Недвижимость
        /// </summary>
        public Дополнительная_информация_недвижимость Дополнительная_информация_недвижимость { get; set; }

        /// <summary>
        /// Дополнительная информация для типа имущества - Транспорт
        /// </summary>
        public Информация_о_транспортном_средстве Дополнительная_информация_транспорт { get; set; }

        /// <summary>
        /// Дополнительная информация для типа имущества - Средства
        /// </summary>
        public Информация_о_денежных_средствах Дополнительная_информация_денежные_средства { get; set; }

        /// <summary>
        /// Дополнительная информация для типа имущества - Оборудование или Имущ. комплекс
        /// </summary>
        public string Доп_информация { get; set; }
    }
    /// <summary>
    /// Количество.
    /// </summary>
    public class Количество
    {
        /// <summary>
        /// Value types such as double, bool, long and Guid are always written, so zero, false or an
        /// empty Guid cannot be told apart from a missing value.
        /// </summary>
        public double Единиц { get; set; }

        public string Мера { get; set; }
    }

    /// <summary>
    /// Стоимость.
    /// </summary>
    public class Стоимость
    {
        public double Первоначальная { get; set; }
        public double Остаточная { get; set; }
        public double Оценочная { get; set; }
    }

    /// <summary>
    /// Списание
    /// </summary>
    public class Списание
    {
        /// <summary>
        /// Written off flag; the date and basis below are plain strings that are never reformatted.
        /// </summary>
        public bool Списано { get; set; }

        /// <summary>
        /// Дата списания
        /// </summary>
        public string Дата_списания { get; set; }

        /// <summary>
        /// Причина списания
        /// </summary>
        public string Основание { get; set; }
    }

    /// <summary>
    /// Debt write-off record. It is declared here, but no property shown here is of this type.
    /// </summary>
    public class Списание_Задолженности
    {
        /// <summary>
        /// Сумма списания
        /// </summary>
        public double Сумма_списания { get; set; }
        
        /// <summary>
        /// Дата списания
        /// </summary>
        public string Дата_списания { get; set; }

        /// <summary>
        /// Причина списания
        /// </summary>
        public string Основание { get; set; }
    }
    /// <summary>
    /// Залог
    /// </summary>
    public class Залог
    {
        /// <summary>
        /// Признак залога
        /// </summary>
        public bool Объект_залога { get; set; }

        /// <summary>
        /// Наименование кредитора
        /// </summary>
        public string Кредитор { get; set; }

        /// <summary>
        /// Идентификатор кредитора
        /// </summary>
        public Guid ID_Кредитора { get; set; }
    }

    /// <summary>
    /// Sale of an estate object. Цена is a double, and the contract date is passed through as text.
    /// </summary>
    public class Продажа
    {
        public bool Продан { get; set; }

        public double Цена { get; set; }

        public string Номер_договора { get; set; }

        public string Дата_договора { get; set; }
    }
    /// <summary>
    /// Продажа задолженности
    /// </summary>
    public class Продажа_задолженности
    {
        /// <summary>
        /// Задолженность продана (покинула «внеконкурсный пул»)
        /// </summary>
        public bool Задолженность_продана { get; set; }

        /// <summary>
        /// Цена продажи
        /// </summary>
        public double Цена { get; set; }

        /// <summary>
        /// Номер договора продажи
        /// </summary>
        public string Номер_договора { get; set; }

        /// <summary>
        /// Дата договора продажи
        /// </summary>

        public string Дата_договора { get; set; }
    }

    /// <summary>
    /// C# names differ from the XML names, which are fixed by XmlElement; keep the attribute
    /// strings when renaming.
    /// </summary>
    public class Дополнительная_информация_недвижимость
    {
        /// <summary>
        /// Кадастровый номер объекта
        /// </summary>
        [XmlElement("Кадастровый_номер")]
        public string KadastrNumber { get; set; }


        /// <summary>
        /// Назначение объекта
        /// </summary>
        [XmlElement("Назначение")]
        public string Appointment { get; set; }

        /// <summary>
        /// Площадь
        /// </summary>
        [XmlElement("Площадь")]
        public string SquareObject { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        [XmlElement("Адрес")]
        public string Address { get; set; }

        /// <summary>
        /// Вид права
        /// </summary>
        [XmlElement("Вид_права")]
        public string VidRight { get; set; }

        /// <summary>
        /// Дата регистации
        /// </summary>
        [XmlElement("Дата_гос_регистрации")]
        public string DateGosReg { get; set; }

        /// <summary>
        /// Номер гос. регистрации
        /// </summary>
        [XmlElement("Номер_гос_регистрации")]
        public string NumberGosReg { get; set; }

        /// <summary>
        /// Основания гос. регистрации
        /// </summary>
        [XmlElement("Основание_гос_регистрации")]
        public string FoundationGosReg { get; set; }

        /// <summary>
        /// Дата гос. регистрации прекращения права
        /// </summary>
        [XmlElement("Дата_гос_регистрации_прекращения_права")]
        public string DateTerminationRight { get; set; }

        /// <summary>
        /// Ограничения права на объект
        /// </summary>
        [XmlElement("Ограничения_права")]
        public string RestrictionRight { get; set; }

        
    }

    public class Информация_о_транспортном_средстве
    {
        public string Дата_учета { get; set; }

        public string Цвет { get; set; }

        public string Гамма { get; set; }

        public string Номер_двигателя { get; set; }

        public string Номер_кузова { get; set; }

        public string Номер_шасси { get; set; }

        public string Номер_ПТС { get; set; }

        public string Номер_свидетельства { get; set; }

        public string Мощность { get; set; }

        public string VIN { get; set; }
    }

    public class Информация_о_денежных_средствах
    {
        public string Тип { get; set; }

        public string Банк { get; set; }

        public string Банк_ИНН { get; set; }

        public string Банк_БИК { get; set; }

        public string Счет { get; set; }
    }

    /// <summary>
    /// Дебиторская задолженность
    /// </summary>
    public class Задолженность
    {
        /// <summary>
        /// Идентификатор задолженности
        /// </summary>
        public Guid Идентификатор_Задолженности { get; set; }

        /// <summary>
        /// Порд. Номер по классификации
        /// </summary>
        public long Номер { get; set; }

        /// <summary>
        /// Дебитор
        /// </summary>
        public Дебитор Дебитор { get; set; }

        /// <summary>
        /// Сумма задолженности
        /// </summary>
        public double Сумма_задолженности { get; set; }

        /// <summary>
        /// Сумма задолженности текущая
        /// </summary>
        public double Сумма_задолженности_текущая { get; set; }

        /// <summary>
        /// Дата возникновения задолженности
        /// </summary>
        public string Дата_возникновения { get; set; }

        /// <summary>
        /// Основание
        /// </summary>
        public Основание Основание { get; set; }

        /// <summary>
        /// Оценочная стоимость
        /// </summary>
        public double Оценочная_стоимость { get; set; }

        /// <summary>
        /// Задолженность предъявлена
        /// </summary>
        public bool Предъявлено { get; set; }

        /// <summary>
        /// Задолженность продана
        /// </summary>
        public Продажа_задолженности Продажа { get; set; }

        /// <summary>
        /// Дополнительная информация
        /// </summary>
        public string Доп_информация { get; set; }

        /// <summary>
        /// Сумма выбытия (Дебитор погасил)
        /// </summary>
        public double Погашено_дебитором { get; set; }

        /// <summary>
        /// Сумма выбытия (взыскано по исполнительному листу)
        /// </summary>
        public double Взыскано_по_исполнительному_листу { get; set; }

        /// <summary>
        /// Сумма выбытия (списано)
        /// </summary>
        public double Списано { get; set; }

    }

    /// <summary>
    /// Сведения о дебиторе
    /// </summary>
    public class Дебитор
    {
        /// <summary>
        /// Наименование дебитора
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Адрес и/или контактные данные
        /// </summary>
        public string Адрес { get; set; }

        /// <summary>
        /// ИНН дебитора
        /// </summary>
        public string ИНН { get; set; }

        /// <summary>
        /// ОГРН дебитора
        /// </summary>
        public string ОГРН { get; set; }
    }

    /// <summary>
    /// Основание
    /// </summary>
    public class Основание
    {
        /// <summary>
        /// Вид первичного документа
        /// </summary>
        public string Вид_документа { get; set; }

        /// <summary>
        /// Номер первичного документа 
        /// </summary>
        public string Номер_документа { get; set; }

        /// <summary>
        /// Дата первичного документа
        /// </summary>
        public string Дата_документа { get; set; }
    }

    /// <summary>
    /// Взыскание
    /// </summary>
    public class Взыскание
    {
        /// <summary>
        /// Сумма взыскания
        /// </summary>
        public double Сумма_взыскания { get; set; }

        /// <summary>
        /// Дата взыскания
        /// </summary>
        public string Дата_взыскания { get; set; }
    }
    #endregion
}
