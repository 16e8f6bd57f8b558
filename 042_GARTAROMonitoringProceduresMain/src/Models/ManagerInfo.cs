using System;

namespace GARTARO.MonitoringProcedures.Main.Models
{
    /// <summary>
    /// Сведения об арбитражном управляющем.
    /// </summary>
    class ManagerInfo
    {
        /// <summary>
        /// Идентификатор управляющего.
        /// </summary>
        public Guid? managerId { get; set; }

        /// <summary>
        /// Фамилия Имя Отчество.
        /// </summary>
        public string name { get; set; }
    }
}
