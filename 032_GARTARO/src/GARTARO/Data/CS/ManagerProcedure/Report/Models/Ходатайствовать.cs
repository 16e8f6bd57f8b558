/*
 * Holds two text values of a petition section, for the procedure introduction and the source
 * covering expenses; both are null until set and neither is validated.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Ходатайствовать
    {
        private string _введение_процедуры;
        private string _источник_покрытия_расходов;

        public string Введение_процедуры
        {
            get { return _введение_процедуры; }
            set { _введение_процедуры = value; }
        }

        public string Источник_покрытия_расходов
        {
            get { return _источник_покрытия_расходов; }
            set { _источник_покрытия_расходов = value; }
        }
    }
}
