/*
 * Gives callers one entry point for procedure tracking by creating a configuration store, open and
 * closed readers, a folder store and an entity deleter on the same connection, and forwarding most
 * calls to them. It also builds a date-range status from the stored switch date, moves the
 * configured next check date forward, and decides availability from the connection state, the
 * provider and the configuration.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using AmaCore;
using App.DocumentScanning;

namespace App.Mail.Tracking {
    public class ProcedureService {
        private IDbConnection connection;
        private ConfigurationStore configurationStore;
        private ProcedureListReader openReader;
        private FolderStore folderStore;
        private EntityDeleter entityDeleter;
        private ClosedProcedureReader closedReader;
        /// <summary>
        /// All helpers share this one connection, so its open state applies to every one of them.
        /// </summary>
        public ProcedureService(IDbConnection connection) {
            this.connection = connection;
            this.configurationStore = new ConfigurationStore(this.connection);
            this.openReader = new ProcedureListReader(this.connection);
            this.folderStore = new FolderStore(this.connection);
            this.entityDeleter = new EntityDeleter(this.connection);
            this.closedReader = new ClosedProcedureReader(this.connection);
        }
        /// <summary>
        /// Weekends are included only on OleDb. The excluded date is the stored switch date, and
        /// reading it throws DataMappingException if the read fails.
        /// </summary>
        internal DateRangeFilter CreateStatus(Guid? filterId) {
            DateRangeFilter status = new DateRangeFilter();
            status.SetIncludeWeekends(DatabaseHelpers.IsOleDb(this.connection));
            status.SetExcludedDate(this.configurationStore.GetLastSwitchDate());
            status.EndDate = AppConfig.Instance().NextCheckDate;
            status.SetPageIndex(0);
            status.SetMinRows(0);
            status.SetFilterText(null);
            status.SetIncludeHolidays(false);
            status.SetIncludeArchived(false);
            return status;
        }
        internal void SaveSwitchDate(DateTime switchDate) {
            this.configurationStore.SaveSwitchDate(switchDate);
        }
        /// <summary>
        /// Acts only once the configured next check date is today or earlier. Then, if the stored
        /// switch date is later than one month before today, the next check date becomes that
        /// switch date plus one month. For example, on 15 March a switch date of 1 March is after
        /// 15 February, so the next check becomes 1 April; with no stored date nothing changes.
        /// </summary>
        public void RefreshSwitchDate() {
            if (AppConfig.Instance().NextCheckDate <= DateTime.Now.Date) {
                DateTime? lastSwitch = this.configurationStore.GetLastSwitchDate();
                if (lastSwitch.HasValue) {
                    DateTime switchDate = lastSwitch.Value;
                    DateTime now = DateTime.Now;
                    if (switchDate > now.Date.AddMonths(-1)) {
                        now = lastSwitch.Value;
                        AppConfig.Instance().NextCheckDate = now.AddMonths(1);
                    }
                }
            }
        }
        /// <summary>
        /// Returns true only for an open, non-Postgres connection where either replication is
        /// enabled in configuration or the switch table exists.
        /// </summary>
        public bool IsAvailable() {
            if (this.connection == null || this.connection.State != ConnectionState.Open) {
                return false;
            }
            if (DatabaseHelpers.IsPostgres(this.connection)) {
                return false;
            }
            if (AppConfig.Instance().IsReplicaEnabled) {
                return true;
            }
            if (this.configurationStore.HasSwitchTable()) {
                return true;
            }
            return false;
        }
        public void OverrideProcedure(Guid procedureId) {
            this.folderStore.ReplaceRecordFolder(procedureId);
        }
        public PagedResult<BackupItem> GetOpenedPage(int offset, int pageSize, Guid? filterId) {
            return this.openReader.GetPage(offset, pageSize, filterId);
        }
        public Dictionary<Guid, bool> GetAllProcedureFlags(Guid? filterId) {
            Dictionary<Guid, bool> flags = this.openReader.GetProcedureFlags(filterId);
            // The keys are copied first so the values can be overwritten without looping over the
            // live key collection. Afterwards every value is true.
            foreach (Guid id in flags.Keys.ToList<Guid>()) {
                flags[id] = true;
            }
            return flags;
        }
        internal PagedResult<ProcedureRecord> GetClosedPageOf(QueryParameters query) {
            return this.closedReader.GetClosedPage(query);
        }
        public Dictionary<Guid, bool> GetClosedFlags(Guid? filterId) {
            Dictionary<Guid, bool> flags = this.closedReader.GetClosedProcedureFlags(filterId);
            foreach (Guid id in flags.Keys.ToList<Guid>()) {
                flags[id] = true;
            }
            return flags;
        }
        public void CloseProcedure(Guid procedureId) {
            this.entityDeleter.DeleteEntity(procedureId);
        }
        internal CodePair GetProcedureById(Guid procedureId) {
            return this.configurationStore.GetProcedure(procedureId);
        }
    }
}
