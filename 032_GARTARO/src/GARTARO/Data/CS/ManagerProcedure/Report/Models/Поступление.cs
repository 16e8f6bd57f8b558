/*
 * Describes one receipt by its source, date and sum, each stored as a string exactly as assigned.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class Поступление
    {
        private string source;
        private string date;
        /// <summary>
        /// Sum is a string, so a total over an array of these has to parse each value first.
        /// </summary>
        private string sum;
        public string Источник
        {
            get => source;
            set => source = value;
        }
        public string Дата
        {
            get => date;
            set => date = value;
        }
        public string Сумма
        {
            get => sum;
            set => sum = value;
        }
    }
}
