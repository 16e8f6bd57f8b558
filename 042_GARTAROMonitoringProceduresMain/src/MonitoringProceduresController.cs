/*
 * Holds the state shared by the form, the script object and the tabs: the tab list, the mutable
 * settings, the host bridge, and a DAO chosen from the configured connection type. The constructor
 * fills the settings from the bridge. Data and document calls pass through to the DAO or the
 * bridge, which log any failure and rethrow it so the calling task faults.
 */
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.Main.DAO;
using GARTARO.MonitoringProcedures.Main.DataModels;
using GARTARO.MonitoringProcedures.Seed;
using log4net;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.Main
{
    public class MonitoringProceduresController : IMonitoringProceduresController
    {
        private static ILog _log = LogManager.GetLogger(typeof(MonitoringProceduresController));

        private IMonitoringProceduresBridge _bridge;
        public IEnumerable<ITabInfo> Tabs { get; private set; }
        public MonitoringProceduresSettings Settings { get; set; }
        IMonitoringProceduresDAO _dao;

        public MonitoringProceduresController(IMonitoringProceduresBridge bridge, IEnumerable<ITabInfo> tabs)
        {
            _bridge = bridge;
            Tabs = tabs;
            // An unsupported connection type makes GetDAO throw, and then the controller cannot be
            // built.
            _dao = GetDAO();

            Settings = new MonitoringProceduresSettings();
            // The bridge's edition string is parsed ignoring case; an unknown name makes
            // Enum.Parse throw from the constructor.
            Settings.GartaroEdition = (GartaroEditions)Enum.Parse(typeof(GartaroEditions), _bridge.GetGartaroEdition(), true);
            Settings.TabsPosition = _bridge.GetTabsPosition();
            Settings.LoadProceduresByClosed = ProceduresCloseTypes.All;

            // Outside Enterprise the manager filter is fixed to the current user's manager; under
            // Enterprise it stays null so all managers are shown.
            if (Settings.GartaroEdition != GartaroEditions.Enterprise)
                Settings.FilterByManagerId = _bridge.GetUserManager();
        }

        /// <summary>
        /// Uses throw; to rethrow, which keeps the original stack trace, so the failure reaches the
        /// caller's task unchanged.
        /// </summary>
        public IEnumerable<DataManagerInfo> GetManagers()
        {
            try
            {
                return _dao.GetManagers();
            }
            catch (Exception ex)
            {
                _log.Error("Мониторинг процедур - Произошла ошибка при загрузке списка арбитражных управляющих.", ex);
                throw;
            }
        }

        public IEnumerable<DataProcedureTypeInfo> GetProcedureTypes()
        {
            try
            {
                return _dao.GetProcedureTypes();
            }
            catch (Exception ex)
            {
                _log.Error("Мониторинг процедур - Произошла ошибка при загрузке списка типов процедур.", ex);
                throw;
            }
        }

        /// <summary>
        /// Same log-and-rethrow pattern, applied to the bridge's document call.
        /// </summary>
        public void OpenManagerProcedureListDoc()
        {
            try
            {
                _bridge.OpenManagerProcedureListDoc();
            }
            catch (Exception ex)
            {
                _log.Error("Мониторинг процедур - Произошла ошибка при попытке сформировать список процедур в excel.", ex);
                throw;
            }
        }

        public void OpenDebtorListDoc()
        {
            try
            {
                _bridge.OpenDebtorListDoc();
            }
            catch (Exception ex)
            {
                _log.Error("Мониторинг процедур - Произошла ошибка при попытке сформировать список предприятий в DOC.", ex);
                throw;
            }
        }

        /// <summary>
        /// Picks the DAO by the configured code: "MA" and "PG" each map to their own class, and any
        /// other value throws NotSupportedException.
        /// </summary>
        private IMonitoringProceduresDAO GetDAO()
        {
            var connectionType = DbConnectionUtils.GetConnectionTypeByConfig();

            switch (connectionType)
            {
                case "MA":
                    return new MAMonitoringProceduresDAO();
                case "PG":
                    return new PGMonitoringProceduresDAO();
                default:
                    throw new NotSupportedException("Данный тип подключения не поддерживается.");
            }
        }

        /// <summary>
        /// Only persists the value through the bridge; the caller sets Settings.TabsPosition
        /// separately.
        /// </summary>
        public void UpdateTabsPosition(string tabsPosition)
        {
            _bridge.SaveTabsPosition(tabsPosition);
        }
    }
}
