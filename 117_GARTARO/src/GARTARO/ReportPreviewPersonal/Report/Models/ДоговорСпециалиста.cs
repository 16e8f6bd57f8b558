/*
 * Describes one specialist contract as plain data: text fields, a nested term made of a start
 * string and a ЗавершениеДоговора end, and an array of ДопСоглашение. Nothing is computed or
 * checked, so dates are free text and any part left unset stays null, the array included. Every
 * public property reads and writes a private auto-property named with a leading underscore.
 * Serializers that skip non-public members, as Json.NET does by default, therefore see each value
 * once, under its public name.
 */
using Newtonsoft.Json;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// ДОГОВОРЫ СПЕЦИАЛИСТОВ
    /// </summary>
    public class ДоговорСпециалиста
    {
        /// <summary>
        /// Договор с [специалистом]
        /// </summary>
        public string Наименование { get => _Наименование; set => _Наименование = value; } private string _Наименование { get; set; }

        /// <summary>
        /// Номер договора
        /// </summary>
        public string Номер { get => _Номер; set => _Номер = value; } private string _Номер { get; set; }

        /// <summary>
        /// Дата_договора
        /// </summary>
        public string Дата { get => _Дата; set => _Дата = value; } private string _Дата { get; set; }

        /// <summary>
        /// Сведения_о_договоре
        /// </summary>
        public string Сведения_о_договоре { get => _Сведения_о_договоре; set => _Сведения_о_договоре = value; } private string _Сведения_о_договоре { get; set; }

        /// <summary>
        /// Срок_по_договору
        /// </summary>
        public СрокиПоДоговру Срок { get => _Срок; set => _Срок = value; } private СрокиПоДоговру _Срок { get; set; }

        /// <summary>
        /// Доп_соглашения
        /// </summary>
        public ДопСоглашение[] Доп_соглашения { get => _Доп_соглашения; set => _Доп_соглашения = value; } private ДопСоглашение[] _Доп_соглашения { get; set; }

        /// <summary>
        /// Расторжение_договора
        /// </summary>
        public string Расторжение_договора { get => _Расторжение_договора; set => _Расторжение_договора = value; } private string _Расторжение_договора { get; set; }

    }

    /// <summary>
    /// Term of a contract: the start is a bare string, while the end is an object so it can hold a
    /// date, an event, or both.
    /// </summary>
    public class СрокиПоДоговру
    {
        /// <summary>
        /// Начало
        /// </summary>
        public string Начало { get => _Начало; set => _Начало = value; } private string _Начало { get; set; }

        /// <summary>
        /// Конец
        /// </summary>
        public ЗавершениеДоговора Конец { get => _Конец; set => _Конец = value; } private ЗавершениеДоговора _Конец { get; set; }

    }

    /// <summary>
    /// End of a contract term. Дата and Событие are independent strings, so both, one or neither
    /// may be filled, and the reader must handle each case.
    /// </summary>
    public class ЗавершениеДоговора
    {
        /// <summary>
        /// Дата_окончания_договора
        /// </summary>
        public string Дата { get => _Дата; set => _Дата = value; } private string _Дата { get; set; }

        /// <summary>
        /// Событие
        /// </summary>
        public string Событие { get => _Событие; set => _Событие = value; } private string _Событие { get; set; }
    }

    /// <summary>
    /// One supplementary agreement. Оплата is text, so any amount it holds has to be parsed by
    /// whoever uses it.
    /// </summary>
    public class ДопСоглашение
    {

        /// <summary>
        /// Наименование
        /// </summary>
        public string Наименование { get => _Наименование; set => _Наименование = value; } private string _Наименование { get; set; }

        /// <summary>
        /// Оплата
        /// </summary>
        public string Оплата { get => _Оплата; set => _Оплата = value; } private string _Оплата { get; set; }

    }
}
