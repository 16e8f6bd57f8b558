namespace GARTARO.Data.CS.Maintenance
{
    /// <summary>
    /// Класс, используемый для хранения информации о процедурах, запланированных к закрытию
    /// </summary>
    public class ClosingProcedureInfo
    {
        //--------------------------------------------------------------------------------------------

        /// <summary>
        /// Флаг, указывающий, включена ли данная процедура в список процедур, которые необходимо закрыть.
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
        /// Дата изменения в процедуре, по которой она выбрана на закрытие.
        /// </summary>
        public string ProcedureLastChangeDate { get; set; }

        /// <summary>
        /// Идентификатор АУ/ФУ.
        /// </summary>
        public System.Guid ManProcId { get; set; }

    }
}
