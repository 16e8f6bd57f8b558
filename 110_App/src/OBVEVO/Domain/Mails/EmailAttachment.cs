namespace OBVEVO.Domain.Mails
{
    /// <summary>
    /// Вложения письма
    /// </summary>
    public class EmailAttachment
    {
        /// <summary>
        /// Название файла
        /// </summary>
        public string FileName { get; set; }
        /// <summary>
        /// Бинарные данные файла
        /// </summary>
        public byte[] Content { get; set; }
    }
}
