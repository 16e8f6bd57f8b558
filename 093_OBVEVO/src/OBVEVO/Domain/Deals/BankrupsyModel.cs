/*
 * Holds one plain data graph with BankrupsyModel as its root. The root references single instances
 * of АУ, СРО, Суд, CоставлениеЗаключения, ДелоОБанкротстве, Должник, ПериодИсследования,
 * ПризнакиПред and ПризнакиФикт, and lists of ЕдиничныйПериод and Сделки. Each Сделки points to a
 * Контрагент, whose Анализ points to an АнализКонтрагента, so links run only downward from the
 * root. Every member is a private field behind a get/set property with no checks, computed values
 * or behaviour, so whatever fills the model decides its contents and no call order is required.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Deals
{
    /// <summary>
    /// Reference-type members, including both lists, start as null, so a freshly constructed
    /// instance has no nested objects and readers must check for null before walking into АУ,
    /// Должник, Сделки and the rest.
    /// </summary>
    public class BankrupsyModel
    {
        /// <summary>
        /// Explicitly set to false, the value bool gets by default anyway, so dropping the
        /// initialiser changes nothing.
        /// </summary>
        private bool _highlightReplacement = false;

        private АУ _АУ;
        private СРО _СРО;
        private Суд _Суд;
        private CоставлениеЗаключения _CоставлениеЗаключения;
        private ДелоОБанкротстве _ДелоОБанкротстве;
        private Должник _Должник;
        private ПериодИсследования _ПериодИсследования;
        /// <summary>
        /// Kept as free text rather than a number or enum, so no unit or allowed value is enforced
        /// here.
        /// </summary>
        private String _РазмерЕдиничногоПериода;
        private List<ЕдиничныйПериод> _ЕдиничныйПериод;
        private List<Сделки> _Сделки;
        private ПризнакиПред _ПризнакиПред;
        private ПризнакиФикт _ПризнакиФикт;
        /// <summary>
        /// A decimal defaults to 0 when never set, so an unset amount cannot be told apart from a
        /// real zero.
        /// </summary>
        private decimal _Задолженность;

        public Boolean highlightReplacement 
        { get => _highlightReplacement; set => _highlightReplacement = value; }

        /// <summary>
        /// Each property shares its name with its type, which C# permits; the same pattern repeats
        /// for the nested members below.
        /// </summary>
        public АУ АУ { get => _АУ; set => _АУ = value; }
        public СРО СРО { get => _СРО; set => _СРО = value; }
        public Суд Суд { get => _Суд; set => _Суд = value; }
        public CоставлениеЗаключения CоставлениеЗаключения { get => _CоставлениеЗаключения; set => _CоставлениеЗаключения = value; }
        public ДелоОБанкротстве ДелоОБанкротстве { get => _ДелоОБанкротстве; set => _ДелоОБанкротстве = value; }
        public Должник Должник { get => _Должник; set => _Должник = value; }
        public ПериодИсследования ПериодИсследования { get => _ПериодИсследования; set => _ПериодИсследования = value; }
        public string РазмерЕдиничногоПериода { get => _РазмерЕдиничногоПериода; set => _РазмерЕдиничногоПериода = value; }
        /// <summary>
        /// The getter returns the stored list itself, not a copy, so adding to or removing from the
        /// result changes this model; the setter swaps the whole reference and accepts null.
        /// </summary>
        public List<ЕдиничныйПериод> ЕдиничныйПериод { get => _ЕдиничныйПериод; set => _ЕдиничныйПериод = value; }
        public List<Сделки> Сделки { get => _Сделки; set => _Сделки = value; }
        public ПризнакиПред ПризнакиПред { get => _ПризнакиПред; set => _ПризнакиПред = value; }
        public ПризнакиФикт ПризнакиФикт { get => _ПризнакиФикт; set => _ПризнакиФикт = value; }
        public Decimal Задолженность { get => _Задолженность; set => _Задолженность = value; }
    }

    //Наименование АУ
    public class АУ
    {
        private String _Имя;
        private String _НомерОпределения;
        /// <summary>
        /// Plain string like every text member here; nothing parses or checks its format.
        /// </summary>
        private String _ДатаУтверждения;
        public string Имя { get => _Имя; set => _Имя = value; }
        public string НомерОпределения { get => _НомерОпределения; set => _НомерОпределения = value; }
        public string ДатаУтверждения { get => _ДатаУтверждения; set => _ДатаУтверждения = value; }
    }

    //СРО
    public class СРО
    {
        private string _Наименование;
        private string _Адрес;
        public string Наименование { get => _Наименование; set => _Наименование = value; }
        public string Адрес { get => _Адрес; set => _Адрес = value; }
    }

    //Суд
    public class Суд
    {
        /// <summary>
        /// Суд has the same shape as СРО, two strings, but the two are separate types, so one
        /// cannot be assigned where the other is expected.
        /// </summary>
        private string _Наименование;
        private string _Адрес;
        public string Наименование { get => _Наименование; set => _Наименование = value; }
        public string Адрес { get => _Адрес; set => _Адрес = value; }
    }

    //СоставлениеЗаключения
    public class CоставлениеЗаключения
    {
        private string _Место;
        private string _Дата;
        public string Место { get => _Место; set => _Место = value; }
        public string Дата { get => _Дата; set => _Дата = value; }
    }

    //ДелоОБанкротстве
    public class ДелоОБанкротстве
    {
        private string _ДатаВынесРешения;
        private string _Номер;
        public string ДатаВынесРешения { get => _ДатаВынесРешения; set => _ДатаВынесРешения = value; }
        public string Номер { get => _Номер; set => _Номер = value; }
    }

    //Должник
    public class Должник
    {
        private string _Наименование;
        private string _Адрес;
        /// <summary>
        /// Kept as strings, so no length or character check is applied.
        /// </summary>
        private string _ИНН;
        private string _ОКПО;
        public string Наименование { get => _Наименование; set => _Наименование = value; }
        public string Адрес { get => _Адрес; set => _Адрес = value; }
        public string ИНН { get => _ИНН; set => _ИНН = value; }
        public string ОКПО { get => _ОКПО; set => _ОКПО = value; }
    }

    //ПериодИсследования
    public class ПериодИсследования
    {
        /// <summary>
        /// Both ends are unparsed strings, so nothing here ensures Начало comes before Конец.
        /// </summary>
        private string _Начало;
        private string _Конец;
        public string Начало { get => _Начало; set => _Начало = value; }
        public string Конец { get => _Конец; set => _Конец = value; }
    }

    //ЕдиничныйПериод
    public class ЕдиничныйПериод
    {
        private string _ОтчетнаяДата;
        /// <summary>
        /// The four figures are decimal, so arithmetic on them is exact base-10, and each is 0 when
        /// a period is created without them.
        /// </summary>
        private Decimal _КАБЛ;
        private Decimal _КТЛ;
        private Decimal _ПОД;
        private Decimal _СПТО;
        public string ОтчетнаяДата { get => _ОтчетнаяДата; set => _ОтчетнаяДата = value; }
        public decimal КАБЛ { get => _КАБЛ; set => _КАБЛ = value; }
        public decimal КТЛ { get => _КТЛ; set => _КТЛ = value; }
        public decimal ПОД { get => _ПОД; set => _ПОД = value; }
        public decimal СПТО { get => _СПТО; set => _СПТО = value; }
    }

    //Сделки
    public class Сделки
    {
        /// <summary>
        /// Контрагент and Договор start null, and both bool flags default to false, so a new deal
        /// reads as neither Подозрительная nor Приходящие until set.
        /// </summary>
        private Контрагент _Контрагент;
        private Договор _Договор;
        private string _КраткийКоммент;
        /// <summary>
        /// Both lists start null, not empty, so code that appends must create them first.
        /// </summary>
        private List<ПрилагаемыеДокументы> _ПрилагаемыеДокументы;
        private Boolean _Подозрительная;
        private String _ПодробныйАнализ;
        private List<Исполнение> _Исполнение;
        private Boolean _Приходящие;

        public Контрагент Контрагент { get => _Контрагент; set => _Контрагент = value; }
        public Договор Договор { get => _Договор; set => _Договор = value; }
        public string КраткийКоммент { get => _КраткийКоммент; set => _КраткийКоммент = value; }
        public List<ПрилагаемыеДокументы> ПрилагаемыеДокументы { get => _ПрилагаемыеДокументы; set => _ПрилагаемыеДокументы = value; }
        public Boolean Подозрительная { get => _Подозрительная; set => _Подозрительная = value; }
        public String ПодробныйАнализ { get => _ПодробныйАнализ; set => _ПодробныйАнализ = value; }
        public List<Исполнение> Исполнение { get => _Исполнение; set => _Исполнение = value; }
        public Boolean Приходящие { get => _Приходящие; set => _Приходящие = value; }
    }

    //Контрагент
    public class Контрагент
    {
        private string _Наименование;
        private string _Адрес;
        private string _Инн;
        private string _ОГРН;
        /// <summary>
        /// Поставщик, Потребитель and ЯвляетсяБанком are independent flags with no check between
        /// them, so any combination can be stored, including all true or all false.
        /// </summary>
        private Boolean _Поставщик;
        private Boolean _Потребитель;
        private Boolean _ЯвляетсяБанком;
        /// <summary>
        /// Because the analysis lives inside the counterparty object, two Сделки that share one
        /// Контрагент instance also share its Анализ.
        /// </summary>
        private АнализКонтрагента _Анализ;
        public string Наименование { get => _Наименование; set => _Наименование = value; }
        public string Адрес { get => _Адрес; set => _Адрес = value; }
        public string Инн { get => _Инн; set => _Инн = value; }
        public string ОГРН { get => _ОГРН; set => _ОГРН = value; }
        public Boolean Поставщик { get => _Поставщик; set => _Поставщик = value; }
        public Boolean Потребитель { get => _Потребитель; set => _Потребитель = value; }
        public Boolean ЯвляетсяБанком { get => _ЯвляетсяБанком; set => _ЯвляетсяБанком = value; }
        public АнализКонтрагента Анализ { get => _Анализ; set => _Анализ = value; }
    }

    //Анализ контрагента
    public class АнализКонтрагента
    {
        private String _ОКВЭД;
        private String _РасшифровкаОКВЭД;
        /// <summary>
        /// Both flags default to false, so an unfilled analysis looks like one with neither flag
        /// set.
        /// </summary>
        private Boolean _Аффилированный;
        private Boolean _Недобросовестный;
        private String _АналитическоеРезюме;
        public string ОКВЭД { get => _ОКВЭД; set => _ОКВЭД = value; }
        public string РасшифровкаОКВЭД { get => _РасшифровкаОКВЭД; set => _РасшифровкаОКВЭД = value; }
        public Boolean Аффилированный { get => _Аффилированный; set => _Аффилированный = value; }
        public Boolean Недобросовестный { get => _Недобросовестный; set => _Недобросовестный = value; }
        public string АналитическоеРезюме { get => _АналитическоеРезюме; set => _АналитическоеРезюме = value; }
    }
}
