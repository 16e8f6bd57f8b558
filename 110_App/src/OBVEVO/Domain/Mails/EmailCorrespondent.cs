namespace OBVEVO.Domain.Mails
{
    /// <summary>
    /// Информация о корресподенте письма
    /// </summary>
    public class EmailCorrespondent
    {
        /// <summary>
        /// Адрес электронной почты
        /// </summary>
        public string Email { get; set; }
        /// <summary>
        /// Имя корреспондента
        /// </summary>
        public string Name { get; set; }
    }
}
