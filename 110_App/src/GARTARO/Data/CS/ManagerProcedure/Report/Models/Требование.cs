/*
 * Describes one claim by queue number and part of queue, with the creditor name, claimed and
 * repaid amounts as doubles, and both repayment dates as strings.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Требование
    {
        public int Номер_очереди { get; set; }

        public int Часть_очереди { get; set; }

        public string Наименование_кредитора { get; set; }

        public double Сумма_требования { get; set; }

        public double Сумма_погашения { get; set; }

        public string Плановая_дата_погашения { get; set; }

        public string Фактическая_дата_погашения { get; set; }
    }
}
