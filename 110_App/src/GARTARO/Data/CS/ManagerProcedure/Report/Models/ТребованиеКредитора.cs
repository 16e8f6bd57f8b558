/*
 * Describes one creditor claim row in which every figure, including the repaid percentage, is a
 * string; only the creditor flag is boolean.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ТребованиеКредитора
    {
        public string Процент_погашения { get; set; }
        public string Погашено { get; set; }
        public string Наименование { get; set; }
        public string Сумма { get; set; }
        public bool Признак_кредитора { get; set; }
        public string Дата_погашения { get; set; }
        public string Номер { get; set; }
    }
}
