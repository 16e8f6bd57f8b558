using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Mails
{
    /// <summary>
    /// Корреспонденция электронной почты
    /// </summary>
    public class EmailLetterModel
    {
        /// <summary>
        /// Номер договора, по которому сформирована корреспонденция
        /// </summary>
        public string ContractNumber { get; set; }
        /// <summary>
        /// Информация об арбитражном управляющем
        /// </summary>
        public EmailPersonInfo Manager { get; set; }
        /// <summary>
        /// Информация о должнике
        /// </summary>
        public EmailPersonInfo Debtor { get; set; }
        /// <summary>
        /// Тип отправленной информации 
        /// </summary>
        public string Type { get; set; }
        /// <summary>
        /// Отправитель
        /// </summary>
        public EmailCorrespondent From { get; set; }
        /// <summary>
        /// Получатель
        /// </summary>
        public EmailCorrespondent To { get; set; }
        /// <summary>
        /// Тема письма
        /// </summary>
        public string Subject { get; set; }
        /// <summary>
        /// Текст письма: html (форматированный)
        /// </summary>
        public string BodyHtml { get; set; }
        /// <summary>
        /// Текст письма: текст (неформатированный)
        /// </summary>
        public string BodyText { get; set; }
        /// <summary>
        /// Вложения письма
        /// </summary>
        public List<EmailAttachment> Attachments { get; set; }
    }
}
