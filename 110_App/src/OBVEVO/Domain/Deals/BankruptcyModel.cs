/*
 * Defines the data tree for a bankruptcy analysis, with BankrupsyModel as the root. The root holds
 * single objects for the АУ, СРО, court, conclusion, case, debtor and analysed period, a list of
 * unit periods with decimal ratios, a list of deals and two key/value flag objects. Each deal
 * nests a counterparty with its analysis, a contract, attached documents and a list of executions,
 * and each execution may carry a block of extra fields. Every type is a plain property holder with
 * no logic: dates and most amounts are strings, while the ratios and total debt are decimals.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.Deals
{
    /// <summary>
    /// None of the object or list properties has an initializer, so each stays null until filled
    /// and consumers must check it before use.
    /// </summary>
    public class BankrupsyModel
    {
        public bool highlightReplacement { get; set; }    //Признак разметки предложений о замене АУ
        public АУ АУ { get; set; }
        public СРО СРО { get; set; } 
        public Суд Суд { get; set; }
        public CоставлениеЗаключения CоставлениеЗаключения { get; set; }   
        public ДелоОБанкротстве ДелоОБанкротстве { get; set; }   
        public Должник Должник { get; set; }
        public ПериодИсследования ПериодИсследования { get; set; }     //Анализируемый период // часто значения пустые
        /// <summary>
        /// Free text rather than an enum, so nothing here checks that it matches the spacing of the
        /// ЕдиничныйПериод entries.
        /// </summary>
        public string РазмерЕдиничногоПериода { get; set; }  //Длина единичного анализируемого периода(месяц, квартал)
        /// <summary>
        /// Entries keep the order they were added in; nothing here sorts them by ОтчетнаяДата or
        /// removes duplicates.
        /// </summary>
        public List<ЕдиничныйПериод> ЕдиничныйПериод { get; set; }                                   
        public List<Сделки> Сделки { get; set; }
        public ПризнакиПред ПризнакиПред { get; set; }
        public ПризнакиФикт ПризнакиФикт { get; set; }
        /// <summary>
        /// Decimal that defaults to 0 when never set, so an unfilled value cannot be told apart
        /// from a real zero.
        /// </summary>
        public decimal Задолженность { get; set; }
    }

    public class АУ
    {
        public string Имя { get; set; }
        public string НомерОпределения { get; set; }
        public string ДатаУтверждения { get; set; }
    }

    public class СРО
    {
        public string Наименование { get; set; }
        public string Адрес { get; set; }
    }

    public class Суд
    {
        public string Наименование { get; set; }
        public string Адрес { get; set; }
    }

    public class CоставлениеЗаключения
    {
        public string Место { get; set; }
        public string Дата { get; set; }
    }

    public class ДелоОБанкротстве
    {
        public string ДатаВынесРешения { get; set; }
        public string Номер { get; set; }
    }

    public class Должник
    {
        public string Наименование { get; set; }
        public string Адрес { get; set; }
        public string ИНН { get; set; }
        public string ОКПО { get; set; }
    }

    public class ПериодИсследования
    {
        public string Начало { get; set; }
        public string Конец { get; set; }
    }


    /// <summary>
    /// The four ratios are decimals that default to 0, while the reporting date is text, so any
    /// date parsing or ordering is left to the consumer.
    /// </summary>
    public class ЕдиничныйПериод
    {
        /// <summary>
        /// Отчетная дата - Дата сдачи отчетности
        /// </summary>
        public string ОтчетнаяДата { get; set; }
        /// <summary>
        /// Краткосрочные активы без учета краткосрочных финансовых вложений (без учета долгосрочной дебиторки)
        /// </summary>
        public decimal КАБЛ { get; set; }
        /// <summary>
        /// Краткосрочные Оборотные активы
        /// </summary>
        public decimal КТЛ { get; set; }
        /// <summary>
        /// просроченная дебиторка, долгосрочная+просроч + другая дебиторка просроч (без учета долгосрочной дебиторки)
        /// </summary>
        public decimal ПОД { get; set; }
        /// <summary>
        /// Средняя просроченная дебиторка (без учета долгосрочной дебиторки)
        /// </summary>
        public decimal СПТО { get; set; }
    }

    /// <summary>
    /// Подозрительная and Приходящие default to false, and Исполнение stays null until a list is
    /// assigned.
    /// </summary>
    public class Сделки
    {
        public Контрагент Контрагент { get; set; }
        public Договор Договор { get; set; }
        public string КраткийКоммент { get; set; }          // Содержит строку "первичная каша" от третьих лиц
        public List<ПрилагаемыеДокументы> ПрилагаемыеДокументы { get; set; }   // Содержит путь и имя файла prilogen_#.#.pdf
        public bool Подозрительная { get; set; }
        public string ПодробныйАнализ { get; set; }
        public List<Исполнение> Исполнение { get; set; }
        /// <summary>
        /// This flag belongs to the deal, while each Исполнение entry carries its own Приходящие,
        /// and nothing here keeps the two in agreement.
        /// </summary>
        public bool Приходящие { get; set; }
    }

    public class Контрагент
    {
        public string Наименование { get; set; }
        public string Адрес { get; set; }
        public string Инн { get; set; }
        public string ОГРН { get; set; }
        public bool Поставщик { get; set; }
        public bool Потребитель { get; set; }
        public bool ЯвляетсяБанком { get; set; }
        /// <summary>
        /// Анализ is a separate object that stays null until assigned, so its boolean flags cannot
        /// be read without a null check.
        /// </summary>
        public АнализКонтрагента Анализ { get; set; }
    }

    public class АнализКонтрагента
    {
        public string ОКВЭД { get; set; }
        public string РасшифровкаОКВЭД { get; set; }
        public bool Аффилированный { get; set; }
        public bool Недобросовестный { get; set; }
        public string АналитическоеРезюме { get; set; }
    }

    public class Договор
    {
        public string Номер { get; set; }
        public string Название { get; set; }
        public string Дата { get; set; }
        /// <summary>
        /// The contract sum is a string, unlike the decimal Задолженность, so any arithmetic on it
        /// needs parsing by the caller.
        /// </summary>
        public string Сумма { get; set; }
        public string Предмет { get; set; }
    }

    public class Исполнение
    {
        public string Дата { get; set; }
        public string Сумма { get; set; }
        public string Тип { get; set; }
        public bool Приходящие { get; set; }
        public string Назначение { get; set; }
        public string Номер { get; set; }
        /// <summary>
        /// Optional block whose fields are all strings; nothing here requires any of them to be
        /// set.
        /// </summary>
        public Дополнительные_поля Дополнительные_поля { get; set; }
        public string Получено { get; set; }    // Сумма полученая должником директно в результате исполнения
        public string Передано { get; set; }     // Сумма исполнена по договору, но идет под поручительство
    }

    public class Дополнительные_поля
    {
        public string Платежный_документ_название { get; set; }
        public string Платежный_документ_номер { get; set; }
        public string Вид_имущества { get; set; }
        public string Наименование { get; set; }
        public string Площадь { get; set; }
        public string Адрес { get; set; }
        public string Кадастровый_номер { get; set; }

        public string Год_выпуска { get; set; }
        public string VIN { get; set; }
        public string Эмитент { get; set; }

        public string Количество { get; set; }
        public string Краткое_наименование { get; set; }
    }

    public class ПрилагаемыеДокументы
    {
        public string ОписаниеДокумента { get; set; }
        public string ПутьДоДокумента { get; set; }
    }
    //<summary>
    //Свойство "Наличие признаков фиктивности и преднамеренности банкротства"
    //</summary>
    public class ПризнакиПред
    {
        /// <summary>
        /// ПризнакиПред and ПризнакиФикт have the same int key and string val shape but are
        /// separate types, so a value of one cannot be assigned to the other.
        /// </summary>
        public int key { get; set; }
        /// <summary>
        /// Источник значения свойства: ae.src = NEN.ED130
        /// </summary>
        public string val { get; set; }
    }
    /// <summary>
    /// Свойство "Наличие признаков фиктивности и преднамеренности банкротства"
    /// </summary>
    public class ПризнакиФикт
    { 
        /// <summary>
        /// The key defaults to 0 and val to null when the object is created without data.
        /// </summary>
        public int key { get; set; }
        public string val { get; set; }
    }

}
