namespace OBVEVO.Domain.Mails
{
    /// <summary>
    /// Информация о физическом лице
    /// </summary>
    public class EmailPersonInfo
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
        /// ИНН
        /// </summary>
        public string INN { get; set; }
    }
}
