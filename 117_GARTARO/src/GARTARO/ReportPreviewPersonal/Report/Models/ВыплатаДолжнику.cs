/*
 * Keeps Дата and Размер as plain strings, so no date or number parsing happens here and each value
 * keeps whatever format the producer wrote; both start as null.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ВыплатаДолжнику
    {

        private string датаField;

        private string размерField;

        public string Дата
        {
            get
            {
                return this.датаField;
            }
            set
            {
                this.датаField = value;
            }
        }

        public string Размер
        {
            get
            {
                return this.размерField;
            }
            set
            {
                this.размерField = value;
            }
        }
    }
}
