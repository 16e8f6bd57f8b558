#region Using directives

using System.Collections.Generic;
using GARTARO.MonitoringProcedures.Main.DataModels;
using GARTARO.MonitoringProcedures.Seed;

#endregion

namespace GARTARO.MonitoringProcedures.Main
{
    /// <summary>
    /// Application logic behind the bridge. It exposes the tabs, the settings, and reference lists
    /// read through the DAO.
    /// </summary>
    public interface IMonitoringProceduresController
    {
        /// <summary>
        /// Вкладки программы.
        /// </summary>
        IEnumerable<ITabInfo> Tabs { get; }

        /// <summary>
        /// Настройки.
        /// </summary>
        MonitoringProceduresSettings Settings { get; set; }

        /// <summary>
        /// Получить список арбитражных управляющих.
        /// </summary>
        /// <returns></returns>
        IEnumerable<DataManagerInfo> GetManagers();

        /// <summary>
        /// Получить список типов процедур.
        /// </summary>
        /// <returns></returns>
        IEnumerable<DataProcedureTypeInfo> GetProcedureTypes();

        /// <summary>
        /// Открытие документа "Перечень процедур по арбитражному управляющему".
        /// </summary>
        void OpenManagerProcedureListDoc();

        /// <summary>
        /// Открытие документа "Перечень должников".
        /// </summary>
        void OpenDebtorListDoc();

        /// <summary>
        /// Обновление позиции вкладок.
        /// </summary>
        /// <param name="tabsPosition"></param>
        void UpdateTabsPosition(string tabsPosition);
    }
}
