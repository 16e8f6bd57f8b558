/*
 * Coordinates saving a debtor record. ProcessUpdate deserializes the JSON, loads manager details
 * from the repository and passes everything to Store. Store chooses between update and insert by
 * looking for an existing record, then may submit the record to the RegistryClient. Insert and
 * update failures are logged and returned as false, not thrown. Search and SearchWithFilter
 * forward deserialized criteria to the same client and return its response.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using log4net;
using App.Calendar2;
using App.Clients;
using App.Resources;
using Newtonsoft.Json;


namespace Dialogs
{
    public sealed class ProcedureService 
    {
        private readonly IDbConnection db;
        private readonly ProcedureRepository galririxDB;
        private readonly RegistryClient publication;

        public ProcedureService(IDbConnection db, string server, string reestr)
		{
			this.db = db;
            this.galririxDB = new ProcedureRepository(db);
            // The server and registry arguments are passed to RegistryClient as they are.
            this.publication = new RegistryClient(server, reestr);
		}

        /// <summary>Добавляет</summary>
		public string ProcessUpdate(string item7, string filters, Guid managerId, Guid moduleId)
		{
            // The JSON input is not validated. A JSON null gives a null record, and the DebtorId
            // assignment below then throws.
            DebtorRecord item7Entity = JsonConvert.DeserializeObject<DebtorRecord>(item7);
            EntityDetails filtersOfEntity = JsonConvert.DeserializeObject<EntityDetails>(filters);

            PersonRecord managerInfo = galririxDB.LoadDetails(moduleId);

            // DebtorId is overwritten with managerId before storing, so any DebtorId in the JSON
            // is ignored, and GetOldItem7 searches by this value.
            item7Entity.DebtorId = managerId;

            this.Store(item7Entity, filtersOfEntity, managerInfo);

            // The result of Store is discarded; the caller always gets an empty string.
            return string.Empty;
		}

        public string Store(DebtorRecord item7, EntityDetails filters, PersonRecord managerInfo)
        {
            bool stored;
            // Existence is decided by LoadByIdAndName on DebtorId and Type. Any match, even
            // several, sends the record down the update path.
            if (this.GetOldItem7(item7) != null)
            {
                stored = this.Replace(item7);
            }
            else
            {
                stored = this.Add(item7);
            }

            // Submission runs only after the insert or update succeeded; a failed store is
            // only logged.
            if (stored && item7.SendAllowed)
            {
                // The return value is unused. An exception from SubmitRegistration propagates out
                // of Store.
                this.AddPublicationHelper(item7, filters, managerInfo);
            }
            return string.Empty;
        }

        public string Delete(Guid id)
        {
            galririxDB.ToString();
            return string.Empty;
        }

        public string Archive(Guid id, string categoryId)
        {
            return string.Empty;
        }

        /// <summary>
        /// Logs an insert exception's message and returns false, so Store can skip the submission.
        /// </summary>
        private bool Add(DebtorRecord item7)
        {
            try
            {
                galririxDB.InsertRecord(item7);
                return true;
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.InsertFailedMessage(), ex.Message);
            }
            return false;
        }

        public string Print(Guid moduleId)
        {
            return string.Empty;
        }

        private DebtorRecord GetOldItem7(DebtorRecord item7)
        {
            // Only the first match is used; its order comes from the query, which this method does
            // not control.
            IList<DebtorRecord> list = galririxDB.LoadByIdAndName(item7.DebtorId, item7.Type);
            if (list.Count > 0)
            {
                return list[0];
            }

            return null;
        }
        
        /// <summary>
        /// Mirrors Add for updates: the exception message is logged and false is returned.
        /// </summary>
        private bool Replace(DebtorRecord item7)
        {
            try
            {
                galririxDB.UpdateRecord(item7);
                return true;
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.UpdateFailedMessage(), ex.Message);
            }
            return false;
        }
        private bool AddPublicationHelper(DebtorRecord item7, EntityDetails filters, PersonRecord managerInfo)
        {
            this.publication.SubmitRegistration(item7.Type, item7.Title, item7.Address, filters, managerInfo, item7.Uid, item7.Inn);
            
            // Always returns true; a failure shows only as an exception from SubmitRegistration.
            return true;
        }
        public string Search(string query)
        {
            EntityDetails request = JsonConvert.DeserializeObject<EntityDetails>(query);
            // The client's string is returned unchanged.
            return publication.SubmitCompany(request);
        }
        public string SearchWithFilter(string query, string id)
        {
            EntityDetails request = JsonConvert.DeserializeObject<EntityDetails>(query);
            // id is passed as it is, alongside the parsed criteria.
            return publication.SubmitCompanyById(request, id);
        }

        /// <summary>
        /// One logger for the whole class, named after the declaring type; Add and Replace write to
        /// it.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
