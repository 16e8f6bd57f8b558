namespace GARTARO.Data.CS.Maintenance
{
    /// <summary>
    /// Класс, используемый для хранения информации об операциях над базой данных при её оптимизации
    /// </summary>
    public class MaintenanceInfo
    {
        //--------------------------------------------------------------------------------------------

        /// <summary>
        /// Флаг, указывающий, является ли база данных базой MS Access
        /// </summary>
        public bool IsMSAccess { get; set; }

        /// <summary>
        /// Флаг, указывающий, будут ли закрыты завершенные процедуры
        /// </summary>
        public bool CloseProcedures { get; set; }

        /// <summary>
        /// Флаг, указывающий, будут ли удалены не работаемые процедуры
        /// </summary>
        public bool DeleteProcedures { get; set; }

        /// <summary>
        /// Флаг, указывающий, отображать ли диалог позже
        /// </summary>
        public bool RemindLater { get; set; }

        /// <summary>
        /// Дата последнего расчета "отображать диалог позже"
        /// </summary>
        [Newtonsoft.Json.JsonConverter(typeof(JsonConvertorAddition.DateConverter))]
        public System.DateTime RemindDate { get; set; }

        /// <summary>
        /// Дата последней оптимизации
        /// </summary>
        public System.Nullable<System.DateTime> LastOptimizationTime { get; set; }

        /// <summary>
        /// Общее количество доступных для закрытия процедур.
        /// Не имеет отношения к отображаемой информации.
        /// </summary>
        public int ClosingProceduresCount { get; set; }

        /// <summary>
        /// Количество доступных для закрытия процедур
        /// </summary>
        public int ClosingProceduresSelectedCount { get; set; }

        /// <summary>
        /// Название единственной доступной для закрытия процедуры.
        /// </summary>
        public string SingleClosingProcedureName { get; set; }

        /// <summary>
        /// Общее количество доступных для удаления процедур
        /// Не имеет отношения к отображаемой информации.
        /// </summary>
        public int DeletingProceduresCount { get; set; }

        /// <summary>
        /// Количество доступных для удаления процедур
        /// </summary>
        public int DeletingProceduresSelectedCount { get; set; }

        /// <summary>
        /// Дата следующей оптимизации
        /// </summary>
        [Newtonsoft.Json.JsonConverter(typeof(JsonConvertorAddition.DateConverter))]
        public System.DateTime NextMaintenanceDate { get; set; }

        /// <summary>
        /// Флаг того, что в лицензии указано, что можно иметь доступ только к одному дебитору.
        /// </summary>
        public bool IsLicenseOneDebtor { get; set; }

        /// <summary>
        /// Конструктор класса
        /// </summary>
        public MaintenanceInfo()
        {
            CloseProcedures = true;
            RemindLater = false;
            RemindDate = System.DateTime.Now.Date;
            LastOptimizationTime = null;
        }
    }
}
