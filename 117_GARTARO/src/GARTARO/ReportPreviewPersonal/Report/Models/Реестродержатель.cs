/*
 * Describes a Реестродержатель with three name variants, position, address, the contract's name,
 * number and date as text, and a nested Страхование block that may be null.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Реестродержатель
    {
        public string Наименование { get; set; }
        public string Сокр_наименование { get; set; }
        public string Полное_наименование { get; set; }
        public string Должность { get; set; }
        public string Адрес { get; set; }
        public string Наименование_договора { get; set; }
        public string Номер_договора { get; set; }
        public string Дата_договора { get; set; }
        public Страхование Страхование { get; set; }

    }
}
