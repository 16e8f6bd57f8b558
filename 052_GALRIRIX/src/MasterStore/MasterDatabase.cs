using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using GALRIRIX.SyncData;
using System.Data.OleDb;
using System.Diagnostics;
using DataAccess;
using Persistence;
using Replica2;

namespace MasterStore
{
    /// <summary>
    /// Server-side view of the database being merged into; holds the table list and the connection
    /// used by the single merge transaction.
    /// </summary>
    internal class MasterDatabase : DatabaseBase
    {
        #region Properties

        /// <summary>
        /// Таблицы
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TableSync[] _Tables = null;

        /// <summary>
        /// Таблицы
        /// </summary>
        public TableSync[] Tables
        {
            get { return this._Tables; }
            protected set { this._Tables = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Type[] _CustomFindersConflicts;

        public Type[] CustomFindersConflicts
        {
            get { return _CustomFindersConflicts; }
            set { _CustomFindersConflicts = value; }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="connection_string">Строка подключения к базе данных</param>
        public MasterDatabase(string connection_string)
        {
            this.ConnectionString = connection_string;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Обновить (заполнить) внутреннюю информацию о таблицах
        /// </summary>
        public void LoadTables()
        {
            // Reloads the table list on every call, so any table added since the last load is
            // picked up before the merge.
            base.OpenConnection();

            List<TableSync> list = new List<TableSync>();
            foreach (var table in UtilsDatabase.GetTables(this.Connection))
                list.Add(new TableSync(table, this));

            this.Tables = list.ToArray();

            // Column schema is read once per load so later per-table lookups need no extra round
            // trips.
            this.TableColumns = this.Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, null);

            // Relations are loaded after Tables and TableColumns are set, since both are in place
            // by this point.
            this.LoadRelations();
        }

        /// <summary>
        /// Получить описание таблицы
        /// </summary>
        /// <param name="name">наименование таблицы</param>
        /// <returns>Описание таблицы</returns>
        public TableSync FindTable(string name)
        {
            // Exact, case-sensitive name match; returns null when the replica names a table the
            // main database lacks.
            return this.Tables.FirstOrDefault(t => t.Name == name);
        }

        #endregion

        #region Загрузка и синхронизация данных основной базы и автономной базы

        /// <summary>
        /// Загрузить (залить) данные автономной базы в основную базу предварительно синхронизировав данные унизу-вверх и сверху-вниз
        /// (этим всегда должны заниматься основная база)
        /// </summary>
        /// <param name="replica">Автономная база данных</param>
        /// <param name="backgroundWorker">Информация о процессе в фоновом режиме</param>
        public void SynchronizeReplica(ReplicaDatabase replica, BackgroundWorkerSync backgroundWorker)
        {
            // Progress bands: 0 open, 10 to 70 change search, 70 conflicts, 80 apply; the caller
            // reports 96 and 100 afterwards.
            backgroundWorker.ReportProgress(0, "Открытие базы данных");

            // Обновить информацию о объектах базы
            this.LoadTables();

            // Поиск изменений
            backgroundWorker.ReportProgress(10, "Поиск изменений");
            // Cancellation is only checked between phases, so a phase already started runs to its
            // end.
            replica.SyncTables(backgroundWorker, this.Logger);
            if (backgroundWorker.SuspendCancellationPending)
                return;

            // Поиск конфликтов
            backgroundWorker.ReportProgress(70, "Поиск конфликтов");
            // Conflict search runs before any write, so the success and error counts are final
            // before the transaction opens.
            ObjectSync[] obj_sync = BuildSyncObjects(replica);
            backgroundWorker.CountSuccess = obj_sync.Count(ch => ch.IsCommit);
            backgroundWorker.CountError = obj_sync.Count(ch => !ch.IsCommit);
            // Returning here leaves the main database untouched because nothing has been applied
            // yet.
            if (backgroundWorker.SuspendCancellationPending)
                return;

            // Загрузка в основную базу
            backgroundWorker.ReportProgress(80, "Загрузка изменений в основную базу");
            // The only step that writes to the main database.
            ApplyChanges(obj_sync);
        }


        /// <summary>
        /// Выполнить список изменений
        /// </summary>
        /// <param name="objList">Список изменений</param>
        protected void ApplyChanges(ObjectSync[] objList)
        {
            // All changes go through one transaction: any failure rolls back every insert, delete
            // and update together.
            try
            {
                // Начинаем транзакцию
                BeginTransaction2();

                // Tables are dropped before the row changes and recreated after, and both sit
                // inside the same transaction as the changes.
                DropTables();

                // Выполняем изменения
                InsertAll(objList.Where(ch => ch.IsInsert));
                // Order is inserts, then deletes, then updates; each group is filtered lazily from
                // the same array.
                DeleteAll(objList.Where(ch => ch.IsDelete));
                UpdateAll(objList.Where(ch => ch.IsUpdate));

                CreateTables();

                // Подтверждаем транзакцию
                CommitTransaction();
            }
            catch (Exception ex)
            {
                // Откатываем транзакцию
                RollbackTransaction();

                // Rethrowing with throw ex resets the stack trace to this method.
                throw ex;
            }

        }

        /// <summary>
        /// Выполнить список вставок
        /// </summary>
        /// <param name="objList">Список изменений</param>
        protected void InsertAll(IEnumerable<ObjectSync> objList)
        {
            foreach (ObjectSync item in objList)
            {
                InsertRow(item);
            }
        }

        /// <summary>
        /// Выполнить вставку
        /// </summary>
        /// <param name="obj">Изменение</param>
        protected void InsertRow(ObjectSync obj)
        {
            // Rows that failed conflict checks are skipped but still logged, so the log lists
            // every change whatever its outcome.
            if (obj.IsCommit)
            {
                TableSync tbl = this.FindTable(obj.Table.TableName);

                // Собираем набор значений полей для основной базы
                List<object> list_keys = new List<object>();
                // Values follow the main table's column order, not the replica's, so both tables
                // must share column names.
                foreach (DataColumn col in tbl.Columns)
                {
                    list_keys.Add(obj.Row.Row[col.ColumnName]);
                }

                // Применяем изменения к таблице основной базы
                tbl.InsertRow(list_keys.ToArray());
            }

            this.Logger.LogObject(obj);
        }

        /// <summary>
        /// Выполнить список удалений
        /// </summary>
        /// <param name="objList">Список изменений</param>
        protected void DeleteAll(IEnumerable<ObjectSync> objList)
        {
            foreach (ObjectSync item in objList)
            {
                DeleteRow(item);
            }
        }

        /// <summary>
        /// Выполнить удаление
        /// </summary>
        /// <param name="obj">Изменение</param>
        protected void DeleteRow(ObjectSync obj)
        {
            if (obj.IsCommit)
            {
                // A table missing from the main database yields null here and fails on the next
                // call, rolling back the whole batch.
                TableSync tbl = this.FindTable(obj.Table.TableName);

                // Значения ключей записи для основной базы
                object[] row_parent = tbl.GetKeyValues(obj.Row.Row);

                // Применяем изменения к таблице основной базы
                tbl.DeleteByKeys(row_parent);
            }

            this.Logger.LogObject(obj);
        }

        /// <summary>
        /// Выполнить список обновлений
        /// </summary>
        /// <param name="objList">Список изменений</param>
        protected void UpdateAll(IEnumerable<ObjectSync> objList)
        {
            foreach (ObjectSync item in objList)
            {
                UpdateRow(item);
            }
        }

        /// <summary>
        /// Выполнить обновление
        /// </summary>
        /// <param name="obj">Изменение</param>
        protected void UpdateRow(ObjectSync obj)
        {
            if (obj.IsCommit)
            {
                TableSync tbl = this.FindTable(obj.Table.TableName);

                // Значения ключей записи для основной базы
                object[] row_parent = tbl.GetKeyValues(obj.Row.Row);

                // Подготовить список для запроса
                List<FieldChange> fields = (obj.Row as RowSyncUpdate).ChangeFields;
                // cols and values stay index-aligned because both are projected from the same list
                // in the same order.
                string[] cols = (from x in fields select x.ChangeColumn.Name).ToArray();
                object[] values = (from x in fields select x.NewValue).ToArray();
                // Only the changed columns are in the statement; unchanged columns keep their main
                // database values.
                string where_sql = tbl.BuildUpdateCommand(cols);

                // Применяем изменения к таблице основной базы
                tbl.ExecuteCommand(where_sql, cols, values, tbl.Keys, row_parent);
            }

            this.Logger.LogObject(obj);
        }

        #endregion

        #region Синхронизация

        /// <summary>
        /// Проверка на синхронизированность
        /// </summary>
        /// <returns>Синхронизированность</returns>
        public bool MatchesReplicaSchema(ReplicaDatabase replica)
        {
            base.OpenConnection();

            string[] tbl1 = UtilsDatabase.GetTables(this.Connection);
            string[] tbl2 = UtilsDatabase.GetTables(replica.Connection);

            // Two empty databases count as matching.
            if (tbl1.Length == 0 && tbl2.Length == 0)
                return true;
            else if (tbl2.Length != tbl1.Length * 2)
                return false;

            // проверка на структуру
            foreach (TableGroup item in this.BuildGroupTables(replica))
            {
                if (!item.IsValid())
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Получить данные об объектах принадлежаших к группе синхронизации
        /// </summary>
        /// <returns>Группы синхронизации</returns>
        protected TableGroup[] BuildGroupTables(ReplicaDatabase replica)
        {
            List<TableGroup> list = new List<TableGroup>();
            foreach (var table in UtilsDatabase.GetTables(this.Connection))
            {
                // SYNC_ tables are bookkeeping, not data, and get no group of their own.
                if (table.StartsWith("SYNC_"))
                    continue;

                list.Add(new TableGroup(this, table, replica, table));
            }

            return list.ToArray();
        }

        /// <summary>
        /// Поиск новых изменений (и конфликтных ситуаций) для основной базы с учетом новых данных с автономной базы
        /// </summary>
        /// <param name="replica">Автономная база данных</param>
        /// <returns>Изменения для основной базы</returns>
        protected ObjectSync[] BuildSyncObjects(ReplicaDatabase replica)
        {
            //
            // Формирование упрощённого представления об изменениях в таблицах
            //
            List<TableSimple> tables = new List<TableSimple>();

            // One simplified table per replica group; the lookup below assumes group names are
            // unique.
            replica.GroupTables.ToList().ForEach(g => tables.Add(new TableSimple(g.Name, g.Keys)));

            // Подготавливаем класс для передачи расширенных результатов
            List<ObjectSync> changes = new List<ObjectSync>();

            // Выполняем поиск во всех таблицах
            foreach (TableGroup item in replica.GroupTables)
            {
                // First throws if no table matches, which cannot happen since both lists come from
                // the same groups.
                TableSimple table = tables.First(t => t.TableName == item.Name);
                //
                // Вставка
                //
                item.Diff.Insert.ToList().ForEach(row => changes.Add(new ObjectSync(table, row)));
                //
                // Удаление
                //
                item.Diff.Delete.ToList().ForEach(row => changes.Add(new ObjectSync(table, row)));
                //
                // Обновление
                //
                item.Diff.Update.ToList().ForEach(row => changes.Add(new ObjectSync(table, row)));
            }

            // Объединяем результат объединения с поиском конфликтов в один
            SyncEngine join = new SyncEngine(this, replica, changes, tables, CustomFindersConflicts);
            // Conflict detection may turn off commit on individual changes; only the returned list
            // is applied.
            join.Synchronize();

            return join.ChangesInReplica.ToArray();
        }

        #endregion
    }
}
