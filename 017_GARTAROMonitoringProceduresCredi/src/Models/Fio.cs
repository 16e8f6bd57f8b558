/*
 * Name parts plus a derived short form built from the last name and the initials.
 */
using System.Text;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class Fio
    {
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
        public string Shortname => GetShortName();

        /// <summary>
        /// Trims each part and takes its first letter: LastName "Doe", FirstName "Jane" and
        /// MiddleName "Ann" give "Doe J. A.". With no LastName, the result starts with a space, as
        /// in " J.".
        /// </summary>
        public string GetShortName()
        {
            StringBuilder sb = new StringBuilder();
            if (!string.IsNullOrEmpty(LastName))
                sb.AppendFormat($"{LastName.Trim()}");
            if (!string.IsNullOrWhiteSpace(FirstName))
                sb.Append($" {FirstName.Trim().Substring(0, 1)}.");
            if (!string.IsNullOrWhiteSpace(MiddleName))
                sb.Append($" {MiddleName.Trim().Substring(0, 1)}.");
            return sb.ToString();
        }
    }
}
