/*
 * Carries financial-analysis results. Dates and amounts are nullable so a missing value stays
 * null, while the findings, inventory and valuation remain free text.
 */
using Newtonsoft.Json;
using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class СведенияОФинансовомАнализе
    {
        public DateTime? Дата_финансового_анализа { get; set; }
        public string Результаты_финансового_анализа { get; set; }
        public DateTime? Дата_анализа_документов { get; set; }
        public string Результаты_анализа_документов { get; set; }
        public string Инвентаризация_имущества { get; set; }
        public decimal? Балансовая_стоимость_имущества { get; set; }
        public decimal? Рыночная_стоимость_имущества { get; set; }
        public string Оценка_имущества { get; set; }
        public DateTime? Дата_проверки { get; set; }
        public string Результаты_проверки { get; set; }
    }
}
