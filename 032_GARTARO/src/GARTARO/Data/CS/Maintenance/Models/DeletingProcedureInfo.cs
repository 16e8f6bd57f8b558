namespace GARTARO.Data.CS.Maintenance.Models
{
    /// <summary>
    /// Класс, используемый для хранения информации о процедурах, запланированных к удалению
    /// </summary>
    public class DeletingProcedureInfo
    {
        //--------------------------------------------------------------------------------------------

        /// <summary>
        /// Флаг, указывающий, включена ли данная процедура в список процедур, которые необходимо удалить.
        /// </summary>
        public bool Selected { get; set; }

        /// <summary>
        /// Тип АУ/ФУ.
        /// </summary>
        public string ProcedureType { get; set; }

        /// <summary>
        /// Полное наименование АУ/ФУ.
        /// </summary>
        public string ProcedureName { get; set; }

        /// <summary>
        /// Идентификатор АУ/ФУ.
        /// </summary>
        public System.Guid ManProcId { get; set; }

        /// <summary>
        /// Дата начала дела о банкротстве.
        /// </summary>
        public string ProcedureStart { get; set; }

        /// <summary>
        /// Дата закрытия дела АМР.
        /// </summary>
        public string ProcedureAmaClose { get; set; }

        /// <summary>
        /// Дата перехода на учет АМР.
        /// </summary>
        public string ProcedureLastSwitchDate { get; set; }

    }
}
