/*
 * Groups the current claims of one queue number with the totals of claims, repayments and
 * remainder, which are held as strings, not numbers.
 */
using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ТекущиеТребованияОчередь
    {
        public List<ТекущееТребование> Список_требований { get; set; }
        public int Номер_очереди{  get; set; }
        public string Сумма_требований { get; set; }
        public string Сумма_погашений { get; set; }
        public string Сумма_остатка { get; set; }
    }
}
