/*
 * Records an organization, a date and a decision as three strings. Each is stored and returned
 * unchanged, with no parsing or validation.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class РассмотревшаяОрганизация
    {
        private string organization;
        private string date;
        private string decision;
        public string Организация
        {
        get => organization;
        set => organization = value;
    }
        public string Дата
    {
        get => date;
        set => date = value;
    }
        public string Решение
        {
        get => decision;
        set => decision = value;
    }
}
}
