/*
 * Describes sold objects for the report: a list of per-object sale rows plus overall sale and
 * paid-sale totals as text that nothing here derives from the list.
 */
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class СведенияОПродажеИмущества
    {
        public List<СведенияОПродажеОбъектаКМ> Проданные_объекты_КМ { get; set; }
        public string Итоговая_сумма_продажи { get; set; }
        public string Итоговая_сумма_оплаченной_продажи { get; set; }
    }

    public class СведенияОПродажеОбъектаКМ
    {
        public string Наименование { get; set; }
        /// <summary>
        /// A nullable decimal, unlike the string totals, so a row may carry no amount.
        /// </summary>
        public decimal? Сумма { get; set; }
        public string РеквизитыДоговора { get; set; }
        public string ДатаПродажи { get; set; }
        public string НаименованиеГруппы { get; set; }
        /// <summary>
        /// This nested block may be null when nothing was set for the object.
        /// </summary>
        public СведенияОбОставлении СведенияОбОставлении { get; set; }
        public string СпособРеализации { get; set; }
        public bool Оплачено { get; set; }
    }
}
