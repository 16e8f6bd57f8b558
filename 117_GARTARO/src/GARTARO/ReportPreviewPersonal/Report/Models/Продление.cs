/*
 * Three dates kept as strings, so their order and format are unchecked here.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Продление
    {
        public string Дата_судебного_акта { get; set; }

        public string Дата_резолютивной_части { get; set; }

        public string Дата_продления { get; set; }
    }
}
