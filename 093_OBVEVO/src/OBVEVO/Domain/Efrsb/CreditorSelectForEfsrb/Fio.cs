/*
 * Holds a surname, first name and patronymic and formats them as either an abbreviated name with
 * initials or a full name. ShortName and FullName are recomputed from the current fields on every
 * read, so they track later changes. ContactInfo hides both properties with its own versions.
 */
using System.Text;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Информация о Фамилии, Имени и Отчестве
    /// </summary>
    public class Fio
    {
        /// <summary>
        /// Фамилия
        /// </summary>
        private string _lastName;

        /// <summary>
        /// Имя
        /// </summary>
        private string _firstName;

        /// <summary>
        /// Отчество
        /// </summary>
        private string _midleName;

        /// <summary>
        /// Фамилия
        /// </summary>
        public string LastName
        {
            get => _lastName; 
            set => _lastName = value;
        }

        /// <summary>
        /// Имя
        /// </summary>
        public string FirstName
        {
            get => _firstName; 
            set => _firstName = value;
        }

        /// <summary>
        /// Отчество
        /// </summary>
        public string MiddleName
        {
            get => _midleName; 
            set => _midleName = value;
        }

        /// <summary>
        /// Сокращённоее ФИО
        /// </summary>
        public string ShortName => GetShortName();

        /// <summary>
        /// ФИО
        /// </summary>
        public string FullName => GetFullName();

        /// <summary>
        /// Получить сокращенное ФИО
        /// </summary>
        /// <returns></returns>
        public string GetShortName()
        {
            // Example: LastName " Smith ", FirstName "john", MiddleName "Paul" gives "Smith j.
            // P."; only the first character of each given name is taken, with its case unchanged.
            StringBuilder result = new StringBuilder();

            // If LastName is empty, the result begins with a space, for example " J. P.".
            if (!string.IsNullOrEmpty(LastName))
                result.AppendFormat("{0}", LastName.Trim());

            // IsNullOrWhiteSpace matters here: a whitespace-only name would trim to empty, and
            // Substring(0, 1) would then throw.
            if (!string.IsNullOrWhiteSpace(FirstName))
                result.Append(" " + FirstName.Trim().Substring(0, 1) + ".");

            if (!string.IsNullOrWhiteSpace(MiddleName))
                result.Append(" " + MiddleName.Trim().Substring(0, 1) + ".");
            
            return result.ToString();
        }

        /// <summary>
        /// Получить полное ФИО
        /// </summary>
        /// <returns></returns>
        public string GetFullName()
        {
            // Same order as GetShortName but with whole trimmed names; these checks use
            // IsNullOrEmpty, so a whitespace-only first name adds a lone space.
            StringBuilder result = new StringBuilder();

            if (!string.IsNullOrEmpty(LastName))
                result.AppendFormat("{0}", LastName.Trim());

            if (!string.IsNullOrEmpty(FirstName))
                result.Append(" " + FirstName.Trim());

            if (!string.IsNullOrEmpty(MiddleName))
                result.Append(" " + MiddleName.Trim());
            
            return result.ToString();
        }
    }
}
