using System.Text;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель ФИО
    /// </summary>
    public class Fio
    {
        /// <summary>
        /// Фамилия
        /// </summary>
        public string LastName { get; set; }
        
        /// <summary>
        /// Имя
        /// </summary>
        public string FirstName { get; set; }
        
        /// <summary>
        /// Отчество
        /// </summary>
        public string MiddleName { get; set; }
        
        /// <summary>
        /// Сокращенные Фамилия, Имя, Отчество
        /// </summary>
        public string Shortname => GetShortName();

        /// <summary>
        /// Получить сокращенное ФИО
        /// </summary>
        /// <returns></returns>
        public string GetShortName()
        {
            // Example: "Ivanov", "Petr", "Sergeevich" gives "Ivanov P. S."; empty parts are
            // skipped.
            var str = new StringBuilder();
            
            if (!string.IsNullOrEmpty(LastName))
                str.AppendFormat($"{LastName.Trim()}");
            
            // A first name of only spaces is skipped, since Trim would leave nothing for
            // Substring.
            if (!string.IsNullOrWhiteSpace(FirstName))
                str.Append($" {FirstName.Trim().Substring(0, 1)}.");
            
            if (!string.IsNullOrWhiteSpace(MiddleName))
                str.Append($" {MiddleName.Trim().Substring(0, 1)}.");

            return str.ToString();
        }
    }
}
