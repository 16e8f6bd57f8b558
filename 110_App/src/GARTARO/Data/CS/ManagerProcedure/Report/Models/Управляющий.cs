/*
 * Manager details, made up of name parts, ИНН, mailing address, the СРО record, and main and
 * additional insurance of the same Страхование type. It also holds an insurance summary string and
 * the place of drafting.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Управляющий
    {
        public string Фамилия { get; set; }
        public string Имя { get; set; }
        public string Отчество { get; set; }
        public string ИНН { get; set; }
        public string Адрес_корреспонденции { get; set; }
        public СРО СРО { get; set; }
        public Страхование Страхование { get; set; }
        public Страхование Доп_страхование { get; set; }
        public string Страховки { get; set; }
        public string Место_составления { get; set; }
    }
}
