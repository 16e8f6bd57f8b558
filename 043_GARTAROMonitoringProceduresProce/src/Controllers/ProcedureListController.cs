/*
 * Serves the procedure list of the monitoring form by picking a database-specific DAO from
 * configuration and passing count and list queries to it, while regions, user identity, the
 * edition check and closed-procedure settings go through the injected bridge. The list of work
 * groups the user cannot access is loaded once in the constructor and afterwards only returned.
 * Each DAO failure in the query methods is logged together with the serialized filter and then
 * rethrown unchanged. A failure while loading the work groups aborts construction.
 */
using System;
using System.Collections.Generic;
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.ProcedureList.DAO;
using GARTARO.MonitoringProcedures.ProcedureList.DataModels;
using log4net;
using Newtonsoft.Json;

namespace GARTARO.MonitoringProcedures.ProcedureList.Controllers {
    public class ProcedureListController : IProcedureListController {
        private IProceduresListDAO _dao;
        private IProcedureListBridge _bridge;
        private IEnumerable<int> _projectGroupsWithNoAccess;

        public ProcedureListController(IProcedureListBridge bridge) {
            _bridge = bridge;
            var connectionType = DbConnectionUtils.GetConnectionTypeByConfig();
            // The configured connection type selects the DAO: "MA" and "PG" map to their own
            // implementations, and any other value assigns none, so _dao stays null.
            switch (connectionType) {
                case "MA":
                    _dao = new MAProcedureListDAO();
                    break;
                case "PG":
                    _dao = new PGProcedureListDAO();
                    break;
                default:
                    break;
            }

            // The current user's work-group restrictions are queried only when the bridge reports
            // the enterprise edition; otherwise an empty array means no group is excluded.
            if (_bridge.IsEnterprise()) {
                var userId = _bridge.GetCurrentUserId();
                try {
                    _projectGroupsWithNoAccess = _dao.GetProjectGroupsWithNoAccess(userId);
                }
                catch (Exception ex) {
                    var errorText = new System.Text.StringBuilder();
                    errorText.AppendLine("Произошла ошибка при получении списка рабочих групп, к которым нет доступа у текущего пользователя, на вкладке \"Процедуры\", формы мониторинга процедур.");
                    errorText.AppendFormat("Текст ошибки: \"{0}\"", ex.Message);
                    _log.Error(errorText.ToString());
                    // A bare throw keeps the original stack trace and exception type, so no
                    // controller is constructed after this failure.
                    throw;
                }
            }
            else {
                _projectGroupsWithNoAccess = new int[]{};
            }
        }

        /// <summary>
        /// Получение количества процедур по фильтру query
        /// </summary>
        /// <param name="query">Фильтр</param>
        /// <returns>Количество процедур</returns>
        public int GetCount(ProcedureListQuery query) {
            try {
                return _dao.GetProcedureListCount(query);
            } catch (Exception ex) {
                var errorText = new System.Text.StringBuilder();
                errorText.AppendLine("Произошла ошибка при получении количества процедур, на вкладке \"Процедуры\", формы мониторинга процедур.");
                FillErrorDetails(errorText, ex, query);
                _log.Error(errorText.ToString());

                throw;
            }
        }

        /// <summary>
        /// Получение списка процедур
        /// </summary>
        /// <param name="query">Фильтр</param>
        /// <returns>Список процедур</returns>
        public IEnumerable<DataProcedureInfo> GetProcedures(ProcedureListQuery query) {
            try {
                return _dao.GetProcedureList(query);
            } catch (Exception ex) {
                var errorText = new System.Text.StringBuilder();
                errorText.AppendLine("Произошла ошибка при получении списка процедур, на вкладку \"Процедуры\", формы мониторинга процедур.");
                FillErrorDetails(errorText, ex, query);
                _log.Error(errorText.ToString());

                throw;
            }
        }

        /// <summary>
        /// Builds the tail of a log entry: the query serialized with Json.NET, then the exception
        /// message. The caller owns the builder and writes it to the log.
        /// </summary>
        private void FillErrorDetails(System.Text.StringBuilder errorText, Exception ex, ProcedureListQuery query) {
            var serializeSettings = JsonConvert.SerializeObject(query);
            errorText.AppendFormat("Параметры запроса: {0}, ", serializeSettings).AppendLine();
            errorText.AppendFormat("Текст ошибки: \"{0}\"", ex.Message);
        }

        /// <summary>
        /// Получение словаря регионов
        /// </summary>
        /// <returns>Словарь, где ключ - это код региона, значение - название региона.</returns>
        public Dictionary<int, string> GetRegions() {
            return _bridge.GetRegions();
        }

        /// <summary>
        /// Получение списка идентификаторов рабочих групп к которым нет доступа у текущего пользователя
        /// </summary>
        /// <returns>Список идентификаторов рабочих групп, к которым нет доступа</returns>
        public IEnumerable<int> GetProjectGroupsNoAccess() {
            // Returns the list cached by the constructor, so access changes made after
            // construction are seen only by a newly created controller.
            return _projectGroupsWithNoAccess;
        }

        public void FixSettingsIfClosedProcedure(bool isClosed) {
            // Forwards to the bridge only for closed procedures; false does nothing.
            if (isClosed) _bridge.FixSettingsIfClosedProcedure();
        }

        /// <summary>
        /// Shared by all instances, and logs under this class's type name.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(ProcedureListController));
    }
}
