using System.Collections.Generic;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Data for sending a report to creditors by email with the original file.
    /// </summary>
    public class CreditorSentModel
    {
        /// <summary>
        /// Тема письма
        /// </summary>
        public string Subject { get; set; }

        /// <summary>
        /// Основной текст сообщения
        /// </summary>
        public string Message { get; set; }

        /// <summary>
        /// Название документа
        /// </summary>
        public string DocumentName { get; set; }
        
        /// <summary>
        /// Изначальный файл
        /// </summary>
        public byte[] Document { get; set; }

        /// <summary>
        /// Кредиторы, которым отправляется отчет
        /// </summary>
        public List<SentReportCreditor> Creditors { get; set; }

        /// <summary>
        /// Управляющий
        /// </summary>
        public SentManagerShortInfo ManagerInfo { get; set; }

        /// <summary>
        /// Полное имя должника
        /// </summary>
        public string DebtorFullName { get; set; }

        /// <summary>
        /// ИНН должника
        /// </summary>
        public string DebtorINN { get; set; }
    }
}
