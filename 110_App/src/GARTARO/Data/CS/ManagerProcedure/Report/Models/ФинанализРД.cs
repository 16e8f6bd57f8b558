/*
 * Financial-analysis summary in which, unlike СведенияОФинансовомАнализе, the balance and market
 * property values are strings, with structured results held in РезультатыФинанализа.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ФинанализРД
    {
        public string Анализ_деятельности { get; set; }
        public string Анализ_документов { get; set; }
        public string Инвентаризация_имущества { get; set; }
        public string Балансовая_стоимость_имущества { get; set; }
        public string Рыночная_стоимость_имущества { get; set; }
        public string Выявление_преднамеренного_фиктивного_банкротства { get; set; }
        public РезультатыФинанализа Результаты { get; set; }        
    }
}
