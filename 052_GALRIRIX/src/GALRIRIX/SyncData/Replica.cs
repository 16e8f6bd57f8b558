using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Data;
using System.IO;
using log4net;
using MasterStore;
using Persistence;
using Replica2;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Класс репликации базы данных
    /// </summary>
    public class Replica
    {
        #region Properties

        /// <summary>
        /// Строка подключения к основной базе
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _ConnectionMaster = null;

        /// <summary>
        /// Строка подключения к основной базе
        /// </summary>
        public string ConnectionMaster
        {
            get { return this._ConnectionMaster; }
            protected set { this._ConnectionMaster = value; }
        }

        /// <summary>
        /// Путь к базе данных в основном источнике
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _FileDBMaster = null;

        /// <summary>
        /// Путь к базе данных в основном источнике
        /// </summary>
        public string FileDBMaster
        {
            get { return this._FileDBMaster; }
            protected set { this._FileDBMaster = value; }
        }

        /// <summary>
        /// Корневой каталог основной базы
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _RootFolderMaster;

        /// <summary>
        /// Корневой каталог основной базы
        /// </summary>
        public string RootFolderMaster
        {
            get { return this._RootFolderMaster; }
            protected set { this._RootFolderMaster = value; }
        }

        /// <summary>
        /// Список каталогов для копирования
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string[] _FoldersCopy;

        /// <summary>
        /// Список каталогов для копирования
        /// </summary>
        public string[] FoldersCopy
        {
            get { return this._FoldersCopy; }
            protected set { this._FoldersCopy = value; }
        }

        /// <summary>
        /// Класс для работы с логами
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Logger _LoggerMerge = null;

        /// <summary>
        /// Класс для работы с логами
        /// </summary>
        public Logger LoggerMerge
        {
            get { return this._LoggerMerge; }
            protected set { this._LoggerMerge = value; }
        }

        /// <summary>
        /// Список с информацией для таблиц
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private List<TableInfo> _ListTableInfo = null;

        /// <summary>
        /// Список с информацией для таблиц
        /// </summary>
        public List<TableInfo> ListTableInfo
        {
            get { return this._ListTableInfo; }
            protected set { this._ListTableInfo = value; }
        }

        /// <summary>
        /// Фоновый процесс создания автономной базы
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private BackgroundWorkerCreateReplica _WorkerCreateReplica = null;

        /// <summary>
        /// Фоновый процесс создания автономной базы
        /// </summary>
        public BackgroundWorkerCreateReplica WorkerCreateReplica
        {
            get { return this._WorkerCreateReplica; }
            protected set { this._WorkerCreateReplica = value; }
        }

        /// <summary>
        /// Фоновый процесс слияния автономной базы с основной базой
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private BackgroundWorkerSync _WorkerMerge = null;

        /// <summary>
        /// Фоновый процесс слияния автономной базы с основной базой
        /// </summary>
        public BackgroundWorkerSync WorkerMerge
        {
            get { return this._WorkerMerge; }
            protected set { this._WorkerMerge = value; }
        }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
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
        /// <param name="file_db_master">Путь к основной базе данных</param>
        /// <param name="connection">Строка подключения к основной базе данных</param>
        /// <param name="folder_root_master">Корневой каталог основной базы</param>
        /// <param name="folders_copy">Список каталогов для копирования</param>
        public Replica(string file_db_master, string connection, string folder_root_master, string[] folders_copy)
        {
            this.FileDBMaster = file_db_master;
            this.ConnectionMaster = connection;
            this.RootFolderMaster = folder_root_master;
            this.FoldersCopy = folders_copy;

            this.ListTableInfo = new List<TableInfo>();
            this.LoggerMerge = new Logger(this.ListTableInfo);

            this.WorkerCreateReplica = AddBackgroundWorker<BackgroundWorkerCreateReplica>(this.Worker_CreateReplica);
            this.WorkerMerge = AddBackgroundWorker<BackgroundWorkerSync>(this.Worker_Merge);
        }

        /// <summary>
        /// Every worker supports cancel and progress, since the sync code reports progress and
        /// polls for cancellation.
        /// </summary>
        private T AddBackgroundWorker<T>(DoWorkEventHandler action) where T : BackgroundWorker
        {
            T result = Activator.CreateInstance<T>();
            result.WorkerSupportsCancellation = true;
            result.WorkerReportsProgress = true;
            result.DoWork += action;

            return result;
        }
        #endregion

        #region Events

        /// <summary>
        /// Выполняется во время запуска BackgroundWorker
        /// </summary>
        private void Worker_CreateReplica(object sender, DoWorkEventArgs e)
        {
            // The argument must be a string array whose first item names the replica file.
            if (!(e.Argument is string[]) || string.IsNullOrEmpty(((string[])e.Argument)[0]))
                throw new SyncException("Не указан файл для создания автономной базы");

            string[] arg = (string[])e.Argument;
            this.CreateReplica(arg[0]);

            // A cancel requested mid-run is passed to RunWorkerCompleted through e.Cancel.
            e.Cancel = this.WorkerCreateReplica.CancellationPending;
        }

        /// <summary>
        /// Выполняется во время запуска BackgroundWorker
        /// </summary>
        private void Worker_Merge(object sender, DoWorkEventArgs e)
        {
            if (!(e.Argument is string) || string.IsNullOrEmpty((string)e.Argument))
                throw new SyncException("Не указан файл автономной базы");

            this.Merge((string)e.Argument);

            e.Cancel = this.WorkerMerge.CancellationPending;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Создать автономную базу данных
        /// </summary>
        /// <param name="file_replica">Файл автономной базы</param>
        public void CreateReplica(string file_replica)
        {
            if (!File.Exists(this.FileDBMaster))
                throw new SyncException(String.Format("Не найден файл основной базы '{0}'", this.FileDBMaster));

            // A database that already holds SYNC_ tables cannot seed a new replica.
            if (!IsPossibleCreateReplica(this.ConnectionMaster))
                throw new SyncException("Нельзя создать автономную базу от автономной базы");

            // Начало
            this.WorkerCreateReplica.ReportProgress(0);

            // Копируем местную локальную базу на диск
            this.CopyDatabase(this.FileDBMaster, file_replica);

            // The replica connection is the master string with the file path swapped, so the path
            // must appear literally in it; Replace is case-sensitive.
            string connection_replica = this.ConnectionMaster.Replace(this.FileDBMaster, file_replica);

            // Начинаем автономизацию (создадим первую часть новой базы данных)
            using (ReplicaDatabase replica = new ReplicaDatabase(connection_replica))
            {
                if (this.WorkerCreateReplica.SuspendCancellationPending)
                    return;

                replica.ListTableInfo = this.ListTableInfo.ToArray();

                // Выводим заголовок
                this.LoggerMerge.WriteLine(string.Format("Начало процесса создания автономной базы [{0}]:", DateTime.Now.ToStringDateAndTime()));

                // Progress runs from 0 to 95 across the tables in this step.
                replica.CopyTables(this.WorkerCreateReplica, this.LoggerMerge);
                if (this.WorkerCreateReplica.SuspendCancellationPending)
                    return;

                this.LoggerMerge.WriteLine(string.Format("Завершен процесс создания автономной базы [{0}].", DateTime.Now.ToStringDateAndTime()));
            }

            if (this.WorkerCreateReplica.SuspendCancellationPending)
                return;

            // Достигнут конец
            if (this.WorkerCreateReplica.SuspendCancellationPending)
                return;

            this.WorkerCreateReplica.ReportProgress(96, "Копируются пользовательствие документы");

            this.LoggerMerge.WriteLine(string.Empty);
            this.LoggerMerge.WriteLine(string.Format("Начало процесса копирования файлов [{0}]...", DateTime.Now.ToStringDateAndTime()));

            // Documents go from the main root into the replica's folder.
            CopyFoldersAndFilesOrDo(file_replica, true);

            this.LoggerMerge.WriteLine(string.Format("Завершен процесс копирования файлов [{0}].", DateTime.Now.ToStringDateAndTime()));
            if (this.WorkerCreateReplica.SuspendCancellationPending)
                return;

            this.WorkerCreateReplica.ReportProgress(100);

            GC.Collect();
        }

        /// <summary>
        /// Скопировать пользовательские документы
        /// </summary>
        /// <param name="file_replica">Файл автономной базы</param>
        /// <param name="from_master_to_replica">Копировать с осн. сервера в филиал</param>
        private void CopyFoldersAndFilesOrDo(string file_replica, bool from_master_to_replica)
        {
            // With no root or no folder list, no files are copied in either direction.
            if (string.IsNullOrEmpty(this.RootFolderMaster) || this.FoldersCopy == null || this.FoldersCopy.Length == 0)
                return;

            // Documents live next to the replica file, in its directory.
            string folder_db = Path.GetDirectoryName(file_replica);
            FileSync sync = from_master_to_replica ? new FileSync(this.RootFolderMaster, folder_db, this.FoldersCopy, this.LoggerMerge) : new FileSync(folder_db, this.RootFolderMaster, this.FoldersCopy, this.LoggerMerge);
            sync.Copy();
        }

        /// <summary>
        /// Копировать файл данных
        /// </summary>
        /// <param name="sourceFileName">Имя исходного файла</param>
        /// <param name="destFileName">Имя файла назначения</param>
        protected void CopyDatabase(string sourceFileName, string destFileName)
        {
            File.Copy(sourceFileName, destFileName, true);
        }

        /// <summary>
        /// Загрузить (залить) данные автономной базы в основную базу предварительно синхронизировав данные унизу-вверх и сверху-вниз
        /// (этим всегда должны заниматься основная база)
        /// </summary>
        /// <param name="file_replica">Файл автономной базы</param>
        public void Merge(string file_replica)
        {
            if (!File.Exists(file_replica))
                throw new SyncException(String.Format("Не найден файл автономной базы '{0}'", file_replica));

            // Built the same way as in CreateReplica, so the same path-in-string rule applies.
            string connection_replica = this.ConnectionMaster.Replace(this.FileDBMaster, file_replica);

            if (!IsReplica(connection_replica))
                throw new SyncException("База не является автономной");

            // Both checks together stop a merge into a replica or from a plain database.
            if (IsReplica(this.ConnectionMaster))
                throw new SyncException("Подключенная основная база является автономной");

            // The base version always returns true; a subclass can override it to compare
            // identifiers.
            if (!EqualMasterIDAndReplicaID(connection_replica))
                throw new SyncExceptionDiffDatabases();

            this.WorkerMerge.ReportProgress(0);

            // Both connections stay open for the whole merge and are released by the using blocks
            // even if the merge throws.
            using (MasterDatabase master = new MasterDatabase(this.ConnectionMaster))
            {
                master.Logger = this.LoggerMerge;
                master.ListTableInfo = this.ListTableInfo.ToArray();
                master.CustomFindersConflicts = this.CustomFindersConflicts;

                using (ReplicaDatabase replica = new ReplicaDatabase(connection_replica))
                {
                    if (this.WorkerMerge.SuspendCancellationPending)
                        return;

                    replica.ListTableInfo = this.ListTableInfo.ToArray();

                    // Выводим заголовок
                    this.LoggerMerge.WriteLine(string.Format("Начало процесса синхронизации данных [{0}]:", DateTime.Now.ToStringDateAndTime()));

                    // Заливаем данные
                    master.SynchronizeReplica(replica, this.WorkerMerge);

                    if (this.WorkerMerge.SuspendCancellationPending)
                        return;

                    this.LoggerMerge.WriteLine(string.Format("Завершен процесс синхронизации данных [{0}].", DateTime.Now.ToStringDateAndTime()));
                }
            }


            if (this.WorkerMerge.SuspendCancellationPending)
                return;

            this.WorkerMerge.ReportProgress(96, "Загрузка изменений по пользовательским документам");

            this.LoggerMerge.WriteLine(string.Empty);
            this.LoggerMerge.WriteLine(string.Format("Начало процесса синхронизации файлов [{0}]...", DateTime.Now.ToStringDateAndTime()));

            // Reverse direction: replica folder back into the main root, after the data merge has
            // committed.
            CopyFoldersAndFilesOrDo(file_replica, false);

            this.LoggerMerge.WriteLine(string.Format("Завершен процесс синхронизации файлов [{0}].", DateTime.Now.ToStringDateAndTime()));
            if (this.WorkerMerge.SuspendCancellationPending)
                return;

            this.WorkerMerge.ReportProgress(100);

            GC.Collect();
        }

        /// <summary>
        /// На основе строки подключения определить возможно ли создать автономную базу?
        /// </summary>
        /// <remarks>
        /// Если в базе данных остались таблицы SYNC_XXX то невозможно, т.к. таблицы не удаляются при создании автономной базы!
        /// </remarks>
        /// <param name="connection_master">Строка подключения к основной базе данных</param>
        public static bool IsPossibleCreateReplica(string connection_master)
        {
            //
            // Ищем таблицы в группах синхронизации
            //
            string[] tbls = UtilsDatabase.GetTables(connection_master);

            foreach (string item in tbls)
            {
                // Prefix check is case-sensitive, unlike the twin lookup in IsReplica.
                if (item.StartsWith("SYNC_"))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Является ли база данных автономной?
        /// </summary>
        /// <remarks>
        /// Если в базе данных остались таблицы SYNC_XXX то это автономная база, т.к. таблицы не удаляются при создании автономной базы!
        /// </remarks>
        /// <param name="connection_replica">Строка подключения к автономной базе данных</param>
        /// <returns>База данных является автономной?</returns>
        public static bool IsReplica(string connection_replica)
        {
            //
            // Ищем таблицы в группах синхронизации
            //
            string[] tbls = UtilsDatabase.GetTables(connection_replica);

            // A database counts as a replica only if every non-SYNC table has a SYNC_ twin,
            // matched case-insensitively; a database with no tables also counts.
            foreach (string item in tbls.Where(s => !s.StartsWith("SYNC_")))
            {
                // Any table without a twin means it is not a replica.
                if (tbls.Count(c => string.Compare(c, "SYNC_" + item, true) == 0) == 0)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Подтверждение верности созданной автономной базы
        /// </summary>
        /// <param name="connection_master">Строка подключения к основной базе данных</param>
        /// <param name="connection_replica">Строка подключения к автономной базе данных</param>
        public static bool ValidationCreatedReplica(string connection_master, string connection_replica)
        {
            using (ReplicaDatabase replica = new ReplicaDatabase(connection_replica))
            {
                // Является ли эта база автономной?
                if (!replica.OpenConnection())
                    return false;

                // Работаем с основной базой
                using (MasterDatabase master = new MasterDatabase(connection_master))
                {
                    // Синхронизированны ли базы?
                    if (!master.MatchesReplicaSchema(replica))
                        return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Сверяем основную базу и автономную
        /// </summary>
        public static bool EqualMasterAndReplica(string connection_master, string connection_replica)
        {
            using (ReplicaDatabase replica = new ReplicaDatabase(connection_replica))
            {
                ((DatabaseBase)replica).OpenConnection();

                // Работаем с основной базой
                using (MasterDatabase master = new MasterDatabase(connection_master))
                {
                    // На основной базе и автономной нет изменений
                    if (!master.MatchesReplicaSchema(replica))
                        return false;
                }

                return true;
            }
        }

        /// <summary>
        /// ID з розподіленої базе и ID автономной базы совпадают?
        /// </summary>
        public virtual bool EqualMasterIDAndReplicaID(string connection_replica)
        {
            return true;
        }


        protected static ILog _log = LogManager.GetLogger(typeof(Replica));

        #endregion

    }
}
