using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.Data.CS.Maintenance.BO
{
    /// <summary>
    /// Класс бизнес-логики обслуживания базы данных
    /// </summary>
    public class MaintenanceBO
    {
        #region Поля и свойства

        /// <summary>
        /// Подключение к базе данных
        /// </summary>
        private IDbConnection cnn;

        /// <summary>
        /// BO работы с датой последнего обслуживания
        /// </summary>
        private BuildingData.OptimizationDateStore dateInfoBO;

        /// <summary>
        /// Repository behind GetProceduresForClose and GetProceduresIdsForClose.
        /// </summary>
        private App.DataExchange.ClosingProcedureRepository closingProceduresCrudBO;

        /// <summary>
        /// Performs the actual closing for CloseProcedure.
        /// </summary>
        private App.Procedures.ProcedureCloser closeProcedureBO;

        /// <summary>
        /// DeleteProcedure goes through this field's OptimizeProcedureData.
        /// </summary>
        private BankStatementImport.DatabaseOptimizer deleteProcedureBO;

        /// <summary>
        /// Repository behind GetProceduresForDelete and GetProceduresIdsForDelete.
        /// </summary>
        private App.Reporting.Meetings.DeletingProcedureRepository deleteProceduresBO;

        #endregion

        #region Конструкторы

        /// <summary>
        /// Инициализирует новый экземпляр класса
        /// </summary>
        /// <param name="conn">Подключение к базе данных</param>
        public MaintenanceBO(IDbConnection conn)
        {
            // Подключение
            this.cnn = conn;

            // BO даты системы
            this.dateInfoBO = new BuildingData.OptimizationDateStore(this.cnn);

            // Every helper receives the same connection object this class holds.
            this.closingProceduresCrudBO = new App.DataExchange.ClosingProcedureRepository(this.cnn);

            this.closeProcedureBO = new App.Procedures.ProcedureCloser(this.cnn);

            this.deleteProcedureBO = new BankStatementImport.DatabaseOptimizer(this.cnn);

            this.deleteProceduresBO = new App.Reporting.Meetings.DeletingProcedureRepository(this.cnn);
        }

        #endregion Конструкторы

        #region Методы

        /// <summary>
        /// Получить информацию о базе
        /// </summary>
        /// <returns>Информация о базе данных</returns>
        internal MaintenanceInfo GetMaintenanceInfo(System.Guid? managerId)
        {
            // Only the optimization date is read from the database; the next maintenance date
            // comes from application settings, and counts, name and flags start at zero, null and
            // false.
            return new MaintenanceInfo
            {
                IsMSAccess = Common.IsOleDbConnection(this.cnn),
                LastOptimizationTime = this.dateInfoBO.GetOptimizationDate(),
                NextMaintenanceDate = OBVEVO.Common.Settings.Instance.NextMaintenanceRunDate,
                ClosingProceduresCount = 0,
                DeletingProceduresCount = 0,
                SingleClosingProcedureName = null,
                CloseProcedures = false,
                DeleteProcedures = false
            };
        }

        /// <summary>
        /// Обновить дату последней оптимизации
        /// </summary>
        /// <param name="newOptimizationTime">Дата последней оптимизации</param>
        internal void SaveLastOptimizationDate(System.DateTime newOptimizationTime)
        {
            // Delegates to the transactional save, so failures arrive as DAOException.
            this.dateInfoBO.SaveOptimizationDate(newOptimizationTime);
        }

        /// <summary>
        /// Рассчитать дату следующего обслуживания. 
        /// Вычисление даты следующего обслуживания необходимо для гарантированного запуска в месяц.
        /// В остальное время дата следующего обслуживания не меняется, в случае если уже была выполнена процедура .
        /// </summary>
        public void RecalculateNextMaintenanceDate()
        {
            // Если дата следующего обслуживания раньше текущей, то идём дальше
            if (OBVEVO.Common.Settings.Instance.NextMaintenanceRunDate <= DateTime.Now.Date)
            {
                // Получаем дату последней оптимизации
                var lastOptimizationDate = this.dateInfoBO.GetOptimizationDate();

                // Если оптимизация имела место быть
                if (lastOptimizationDate != null)
                {
                    // Если дата последней оптимизации была в течении последнего месяца
                    if (lastOptimizationDate > DateTime.Now.AddMonths(-1).Date)
                    {
                        // Устанавливаем последующую дату обслуживания
                        OBVEVO.Common.Settings.Instance.NextMaintenanceRunDate =
                            lastOptimizationDate.Value.AddMonths(1);
                    }
                }
            }
        }

        /// <summary>
        /// Проверяет, является ли база данных репликой.
        /// </summary>
        /// <returns>True, если база является репликой, в противном случае - False.</returns>
        public bool IsReplicaBase()
        {
            // A missing or closed connection reports false before any setting or schema is
            // consulted.
            if (this.cnn == null || this.cnn.State != ConnectionState.Open)
            {
                return false;
            }

            // Если база данных PostgreSQL, то это не реплика
            if (Common.IsNpgsqlConnection(this.cnn))
                return false;

            // Если определена настройка "локальная база данных", то мы предполагаем, что это реплика
            if (OBVEVO.Common.Settings.Instance.IsLocalDB)
                return true;

            // В противном случае, проверим, есть ли в базе таблицы, с префиксом SYNC_.
            // Такие таблицы добавляются в реплику при ее создании
            if (this.dateInfoBO.HasOfflineTables())
                return true;

            // Reached for a non-PostgreSQL database when the local-database setting is off and no
            // SYNC_ table exists.
            return false;
        }

        /// <summary>
        /// Закрыть процедуру
        /// </summary>
        /// <param name="manprocId">Идентификатор закрываемой процедуры</param>
        public void CloseProcedure(System.Guid manprocId)
        {
            this.closeProcedureBO.CloseProcedure(manprocId);
        }

        /// <summary>
        /// Получить процедуры для закрытия
        /// </summary>
        /// <param name="offset">Смещение в выборке данных</param>
        /// <param name="limit">Количество данных для выборки</param>
        /// <returns>Процедуры для закрытия</returns>
        public Models.PagingData<ClosingProcedureInfo> GetProceduresForClose(int offset, int limit, System.Guid? managerId)
            => this.closingProceduresCrudBO.GetClosingProcedures(offset, limit, managerId);

        /// <summary>
        /// Получить список идентификаторов процедур  для закрытия
        /// </summary>
        /// <returns>Cловарь с идентификаторами процедур и в качестве значения выполнено/невыполнено</returns>
        public Dictionary<System.Guid, bool> GetProceduresIdsForClose(System.Guid? managerId)
        {
            // Every returned id is marked true, so the whole list starts selected for closing.
            var closeProcsDict = this.closingProceduresCrudBO.GetOpenProcedureIds(managerId);
            // Keys are copied first: in .NET Framework, assigning through the indexer while
            // enumerating Keys invalidates the enumerator and throws.
            foreach (var key in closeProcsDict.Keys.ToList())
            {
                closeProcsDict[key] = true; //все идентификаторы будут отмечены на закрытие
            }

            return closeProcsDict;
        }


        /// <summary>
        /// Получить список процедур для удаления
        /// </summary>
        /// <param name="parameters">Параметры фильтрации</param>
        /// <returns>Список процедур для удаления</returns>
        internal Models.PagingData<Models.DeletingProcedureInfo> GetProceduresForDelete(DataAccess.ProcedureListQuery parameters)
             => this.deleteProceduresBO.GetDeletingProcedures(parameters);

        /// <summary>
        /// Получить список идентификаторов процедур для удаления
        /// </summary>
        /// <returns>Cловарь с идентификаторами процедур и в качестве значения выполнено/невыполнено</returns>
        public Dictionary<Guid, bool> GetProceduresIdsForDelete(System.Guid? managerId)
        {
            // Same pattern as the closing list: every closed procedure id comes back marked for
            // deletion.
            Dictionary<Guid, bool> delProceduresDict = this.deleteProceduresBO.GetClosedProcedureIds(managerId);
            foreach (var key in delProceduresDict.Keys.ToList())
            {
                delProceduresDict[key] = true; //все идентификаторы будут отмечены на удаление
            }

            return delProceduresDict;
        }

        /// <summary>
        /// Удалить процедуру
        /// </summary>
        /// <param name="manprocId">Идентификатор удаляемой процедуры</param>
        public void DeleteProcedure(System.Guid manprocId)
        {
            this.deleteProcedureBO.OptimizeProcedureData(manprocId);
        }

        /// <summary>
        /// Получить данные для формы подтверждения закрытия процедуры
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Данные для формы подтверждения закрытия процедуры</returns>
        internal App.Procedures.DebtorProcedureItem GetProcedureInfo(Guid manprocId)
        {
            // Reuses the query kept in OptimizationDateStore; an unknown id gives null.
            return this.dateInfoBO.GetProcedureInfo(manprocId);
        }

        #endregion
    }
}
