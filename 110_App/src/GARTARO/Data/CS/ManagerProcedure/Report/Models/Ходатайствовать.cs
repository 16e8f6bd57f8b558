/*
 * Holds two text answers: the procedure introduction and the source covering expenses.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Ходатайствовать
    {
        public string Введение_процедуры { get; set; }
        public string Источник_покрытия_расходов { get; set; }
    }
}
