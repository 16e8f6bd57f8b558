/*
 * Holds one pair of strings, Формулировка and Решение, with no checks or link between them. Both
 * are null until set and are stored exactly as given.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Вопрос_собрания
    {

        private string формулировкаField;

        private string решениеField;
       
        public string Формулировка
        {
            get
            {
                return this.формулировкаField;
            }
            set
            {
                this.формулировкаField = value;
            }
        }

        public string Решение
        {
            get
            {
                return this.решениеField;
            }
            set
            {
                this.решениеField = value;
            }
        }
    }
}
