/*
 * Carries one complaint as flat strings for the report: applicant, content, article, review
 * details, outcome document number, decision, re-review details and dates are all held as text.
 * Жалоба nests the reviewing body in a РассмотревшаяОрганизация object. Here the review is instead
 * a single string plus separate date, number and decision fields. Each public property wraps a
 * private underscore auto-property.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;


namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Жалоба
    /// </summary>
    public class ЖалобаМодель
    {
        /// <summary>
        /// СведенияОЗаявителе
        /// </summary>
        public string СведенияОЗаявителе { get => _СведенияОЗаявителе; set => _СведенияОЗаявителе = value; } private string _СведенияОЗаявителе { get; set; }

        /// <summary>
        /// Содержание
        /// </summary>
        public string СодержаниеЖалобы { get => _СодержаниеЖалобы; set => _СодержаниеЖалобы = value; } private string _СодержаниеЖалобы { get; set; }

        /// <summary>
        /// Квалификация
        /// </summary>
        public string Статья { get => _Статья; set => _Статья = value; } private string _Статья { get; set; }

        /// <summary>
        /// Рассмотрение
        /// </summary>
        public string СведенияОРассмотрении { get => _СведенияОРассмотрении; set => _СведенияОРассмотрении = value; } private string _СведенияОРассмотрении { get; set; }
        /// <summary>
        /// Kept as text, so no date format is enforced, and an unset value is null.
        /// </summary>
        public string ДатаРассмотрения { get => _ДатаРассмотрения; set => _ДатаРассмотрения = value; }  private string _ДатаРассмотрения { get; set; }

        public string НомерДокументаПоИтогам { get => _НомерДокументаПоИтогам; set => _НомерДокументаПоИтогам = value; } private string _НомерДокументаПоИтогам { get; set; }

        /// <summary>
        /// Free text with no fixed set of values.
        /// </summary>
        public string ПриятоеРешение { get => _ПриятоеРешение; set => _ПриятоеРешение = value; }  private string _ПриятоеРешение { get; set; }

        /// <summary>
        /// Separate from СведенияОРассмотрении, so a first review and a later re-review are stored
        /// side by side.
        /// </summary>
        public string СведенияОПересмотре { get => _СведенияОПересмотре; set => _СведенияОПересмотре = value; }  private string _СведенияОПересмотре { get; set; }

        /// <summary>
        /// Дата_поступления_жалобы
        /// </summary>

        public string ДатаПоступленияЖалобы { get => _ДатаПоступленияЖалобы; set => _ДатаПоступленияЖалобы = value; } private string _ДатаПоступленияЖалобы { get; set; }
    }
}
