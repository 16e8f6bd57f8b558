using OBVEVO.Domain.MassReport.PacketReport;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Отчет о отправленных уведомлениях
    /// </summary>
    public class CreditorSentModel
    {
        #region Properties

        /// <summary>
        /// Тема
        /// </summary>
        public String Subject { get; set; }


        /// <summary>
        /// Сообщение
        /// </summary>
        public String Message { get; set; }


        /// <summary>
        /// Имя документа
        /// </summary>
        public String DocumentName { get; set; }

        /// <summary>
        /// Документ
        /// </summary>
        public Byte[] Document { get; set; }

        /// <summary>
        /// Список получателей
        /// </summary>
        public List<SentReportCreditor> Creditors { get; set; }

        /// <summary>
        /// Информация о юере
        /// </summary>
        public SentManagerShortInfo ManagerInfo { get; set; }

        /// <summary>
        /// Имя должника
        /// </summary>
        public String DebtorFullName { get; set; }

        /// <summary>
        /// ИНН должника
        /// </summary>
        public String DebtorINN { get; set; }

        #endregion
    }
}
