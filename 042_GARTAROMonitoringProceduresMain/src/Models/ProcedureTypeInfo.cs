using System;

namespace GARTARO.MonitoringProcedures.Main.Models
{
    /// <summary>
    /// Сведения о типе процедуры.
    /// </summary>
    class ProcedureTypeInfo
    {
        /// <summary>
        /// ИД типа процедуры
        /// </summary>
        public Guid? procedureId { get; set; }

        /// <summary>
        /// Краткое наименование типа процедуры.
        /// </summary>
        public string name { get; set; }

    }
}
