using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Maintenance
{
    /// <summary>
    /// Класс содержит аргументы котнкретной операции оптимизации
    /// </summary>
    public class MaintenanceSettings
    {
        //------------------------------------------------------------------

        /// <summary>
        /// Необходимость запуска операции Уплотнения
        /// </summary>
        public bool DoCompact { get; set; }

        /// <summary>
        /// Флаг того, что необходимо выполнить закрытие некоторых процедур
        /// </summary>
        public bool IsCloseProcedure { get { return CloseProcedures != null && CloseProcedures.Any(); } }
        /// <summary>
        /// Флаг того, что необходимо выполнить удаление некоторых процедур
        /// </summary>
        public bool IsDeleteProcedure { get { return DeletingProcedures != null && DeletingProcedures.Any(); } }

        /// <summary>
        /// Список id процедур для закрытия
        /// </summary>
        public IEnumerable<System.Guid> CloseProcedures { get; set; }

        /// <summary>
        /// Список id процедур для удаления
        /// </summary>
        public IEnumerable<System.Guid> DeletingProcedures { get; set; }

        /// <summary>
        /// Родительская форма
        /// </summary>
        public IWin32Window ParentForm { get; set; }
    }
}
