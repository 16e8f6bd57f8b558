using System;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Данные заполняемыее в текст рассылки
    /// </summary>
    public class CreditorMessageModel
    {
        /// <summary>
        /// Краткое наименование процедуры
        /// </summary>
        public String ProcedureShortName { get; set; }

        /// <summary>
        /// ФИО должника
        /// </summary>
        public String FullDebtorName { get; set; }

        /// <summary>
        /// Номер дела о банкротстве
        /// </summary>
        public String VerdictNumber { get; set; }

        /// <summary>
        /// ФИО управляющего
        /// </summary>
        public String FullManagerName { get; set; }

        /// <summary>
        /// Телефон управляющего
        /// </summary>
        public String ManagerPhoneNumber { get; set; }

        /// <summary>
        /// Email управляющего
        /// </summary>
        public String ManagerEmail { get; set; }

        /// <summary>
        /// Признак, что должник - женщина
        /// </summary>
        public Boolean IsDebtorWomen { get; set; }
    }
}
