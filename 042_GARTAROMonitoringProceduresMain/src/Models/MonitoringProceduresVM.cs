using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.Main.Models
{
    /// <summary>
    /// Модель представления формы мониторинга процедур.
    /// </summary>
    class MonitoringProceduresVM
    {
        /// <summary>
        /// Идентификатор арбитражного управляющего, по которому нужно фильтровать данные.
        /// </summary>
        public Guid? filterByManagerId { get; set; }

        /// <summary>
        /// Идентификатор типа процедуры, по которому нужно фильтровать данные.
        /// </summary>
        public Guid? filterByProcedureType { get; set; }

        /// <summary>
        /// Отображать список арбитражных управляющих.
        /// </summary>
        public bool showManagerList { get; set; }

        /// <summary>
        /// Процедуры, отображаемые в модуле.
        /// </summary>
        public string showProcedures { get; set; }

        /// <summary>
        /// Sent to the page as stored and written back unchanged by UpdateSettings.
        /// </summary>
        public string tabsPosition { get; set; }

        /// <summary>
        /// Список всех арбитражных управляющих.
        /// </summary>
        public IEnumerable<ManagerInfo> managers { get; set; }

        /// <summary>
        /// Procedure types offered by the page's filter, in the order the DAO returned them.
        /// </summary>
        public IEnumerable<ProcedureTypeInfo> procedureTypes { get; set; }
    }
}
