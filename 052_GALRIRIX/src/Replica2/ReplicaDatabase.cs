/*
 * Wraps a replica database and views it as one TableGroup per table whose name does not start with
 * SYNC_, built once and then cached. CopyTables walks the groups to build the replica, and
 * SyncTables walks them to collect changes. Both loops log per-table titles from ListTableInfo and
 * report progress. Both stop early when cancellation is pending. The hidden OpenConnection answers
 * whether every group is valid rather than just opening the connection.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using GALRIRIX.SyncData;
using MasterStore;
using Persistence;
using System.Diagnostics;

namespace Replica2
{
    internal class ReplicaDatabase : DatabaseBase
    {
        #region Properties

        /// <summary>
        /// Таблицы (сгруппированные)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TableGroup[] _GroupTables = null;

        /// <summary>
        /// Таблицы (сгруппированные)
        /// </summary>
        public TableGroup[] GroupTables
        {
            get { return this._GroupTables; }
            protected set { this._GroupTables = value; }
        }

        /// <summary>
        /// Таблицы (сгруппированные) загружены?
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _IsLoaded;

        /// <summary>
        /// Таблицы (сгруппированные) загружены?
        /// </summary>
        public bool IsLoaded
        {
            get { return this._IsLoaded; }
            protected set { this._IsLoaded = value; }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="connection_string">Строка подключения к базе данных</param>
        public ReplicaDatabase(string connection_string)
        {
            // Only stores the connection string; nothing is opened or loaded until LoadGroupTables
            // runs.
            this.ConnectionString = connection_string;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Получить описание таблицы
        /// </summary>
        /// <param name="name">наименование таблицы</param>
        /// <returns>Описание таблицы</returns>
        public TableGroup FindGroupTable(string name)
        {
            // GroupTables is null until LoadGroupTables has run, and FirstOrDefault on null
            // throws, so load first; an unknown name gives null.
            return this.GroupTables.FirstOrDefault(t => t.Name == name);
        }

        /// <summary>
        /// Загрузить структуру базы данных включающую группы синхронизации
        /// </summary>
        public void LoadGroupTables()
        {
            // The connection is opened on every call, even when the groups are already cached
            // below.
            base.OpenConnection();

            // Загружать структуру только, если она еще не загружена
            if (this.IsLoaded)
                return;

            //
            // Получаем группы синхронизации
            //

            List<TableGroup> list = new List<TableGroup>();
            foreach (string table in UtilsDatabase.GetTables(this.Connection))
            {
                // SYNC_ tables are left out so each group is named after its base table;
                // Replica.IsReplica expects a SYNC_ twin for each such table.
                if (table.StartsWith("SYNC_"))
                    continue;

                list.Add(new TableGroup(this, table));
            }

            this.GroupTables = list.ToArray();
            // Set only after the array is stored, so if GetTables throws the flag stays false and
            // the next call retries.
            this.IsLoaded = true;
        }
        #endregion

        #region Создание автономной базы данных

        /// <summary>
        /// Перенести данные на автономную базу исключив данные не относящиеся к автономному отделу
        /// </summary>
        /// <param name="backgroundWorker">Информация о процессе в фоновом режиме</param>
        /// <param name="logger">Журнал</param>
        public void CopyTables(BackgroundWorkerTimer backgroundWorker = null, Logger logger = null)
        {
            this.LoadGroupTables();

            // Заполняем таблицы правилами
            for (int i = 0; i < GroupTables.Length; i++)
            {
                TableGroup item = this.GroupTables[i];

                // Without a worker there is no cancellation check, no logging and no progress, but
                // every group is still processed.
                if (backgroundWorker != null)
                {
                    // Returning here leaves earlier groups already processed and later ones
                    // untouched.
                    if (backgroundWorker.SuspendCancellationPending)
                        return;

                    // Matches names case-insensitively; a null ListTableInfo or no match just
                    // means no log line.
                    TableInfo info_current_table = (this.ListTableInfo == null) ? null : this.ListTableInfo.FirstOrDefault(ti => ti.Name.CompareNoCase(item.Name));

                    string title_many = ((info_current_table != null) && !string.IsNullOrEmpty(info_current_table.TitleMany)) ? " - копируются " + info_current_table.TitleMany : null;
                    // A non-null title_many implies info_current_table is non-null, so the
                    // WriteInLog read cannot fail.
                    if ((title_many != null) && (info_current_table.WriteInLog) && (logger != null))
                        logger.WriteLine(title_many);

                    // The extra values 0 and 95 line up with Replica.CreateReplica, which reports
                    // 0 before this loop and 96 after it.
                    backgroundWorker.ReportProgress(this.GroupTables.Length, i, 0, 95);
                }

                item.CreatingReplica();
            }
        }

        #endregion 

        #region Синхронизация

        /// <summary>
        /// Загружаем группы синхронизаций вместо таблиц
        /// </summary>
        /// <param name="backgroundWorker">Информация о процессе в фоновом режиме</param>
        /// <param name="logger">Журнал</param>
        public void SyncTables(BackgroundWorkerTimer backgroundWorker = null, Logger logger = null)
        {
            this.LoadGroupTables();

            for (int i = 0; i < GroupTables.Length; i++)
            {
                TableGroup item = this.GroupTables[i];

                if (backgroundWorker != null)
                {
                    if (backgroundWorker.SuspendCancellationPending)
                        return;

                    TableInfo info_current_table = (this.ListTableInfo == null) ? null : this.ListTableInfo.FirstOrDefault(ti => string.Compare(ti.Name, item.Name, true) == 0);

                    string title_many = ((info_current_table != null) && !string.IsNullOrEmpty(info_current_table.TitleMany)) ? " - синхронизируются " + info_current_table.TitleMany : null;
                    if ((title_many != null) && (info_current_table.WriteInLog) && (logger != null))
                        logger.WriteLine(title_many);

                    // The values 10 and 70 line up with MasterDatabase.SynchronizeReplica, which
                    // reports 10 before this call and 70 after it.
                    backgroundWorker.ReportProgress(this.GroupTables.Length, i, 10, 70);
                }

                // MasterDatabase.BuildSyncObjects then reads each group's Diff, so this loop must
                // finish first.
                item.GetChanges();
            }
        }

        /// <summary>
        /// Верна ли синхронизация таблиц?
        /// </summary>
        /// <returns>Синхронизированность таблиц</returns>
        public new bool OpenConnection()
        {
            // Hides the base OpenConnection, so the result depends on the reference type.
            // Replica.EqualMasterAndReplica casts to DatabaseBase to reach the plain open instead.
            this.LoadGroupTables();

            foreach (TableGroup item in this.GroupTables)
            {
                // Stops at the first invalid group; a database with no groups counts as valid.
                if (!item.IsValid())
                    return false;
            }

            return true;
        }
        #endregion
    }
}
