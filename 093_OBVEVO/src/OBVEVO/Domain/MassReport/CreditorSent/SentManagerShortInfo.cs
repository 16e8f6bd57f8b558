using System;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Сокращенная информация об управляющем для отчета об отправлениях
    /// </summary>
    public class SentManagerShortInfo : ManagerShortInfo
    {
        #region Properties

        /// <summary>
        /// Email
        /// </summary>
        public String Email { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        public String INN { get; set; }
        #endregion
    }
}
