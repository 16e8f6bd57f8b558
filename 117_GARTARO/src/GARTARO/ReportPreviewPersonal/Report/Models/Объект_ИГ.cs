/*
 * Data holder whose Объект_исключен flag and Основание_исключения text are set independently, so
 * nothing here keeps the two consistent.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Объект_ИГ
    {
        public string Наименование_объекта { get; set; }

        public СведенияОСтоимостиИГ Сведения_о_стоимости { get; set; }
        public string Залогодержатель { get; set; }

        public string Основание_исключения { get; set; }

        public bool Объект_исключен { get; set; }
    }
}
