/*
 * Saves regulation contacts keyed by debtor and contact type, and can push them to an external
 * service through RegulationContactAPI. The flow starts at CreateRegulationContact. The JSON
 * overload deserializes the contact and the debtor, loads the manager through the repository and
 * hands all three to the model overload. That overload looks for an existing record, updates or
 * inserts, then sends when SendAllowed is set. The repository and API client are built once in the
 * constructor and shared by every call. The two lookup methods in the region read from the
 * external service directly, without touching the database.
 */
using System;
using GARTARO.Data.CS.RegulationContacts.Model;
using Interop.Mimelio.RegulationContact.Model;
using Newtonsoft.Json;
using System.Data;
using log4net;
using App.Procedures;
using Interop.Mimelio.RegulationContact;

namespace GARTARO.Data.CS.RegulationContacts.BO
{
    public sealed class RegulationContactsBO
    {
        private readonly IDbConnection _conn;
        private readonly RegulationContactRepository _repo;
        private readonly RegulationContactAPI _api;

        /// <summary>
        /// The connection is handed to the repository. The API client gets server and token once,
        /// so each instance talks to a single endpoint.
        /// </summary>
        public RegulationContactsBO(IDbConnection conn, string server, string token)
        {
            _conn = conn;
            _repo = new RegulationContactRepository(conn);
            _api = new RegulationContactAPI(server, token);

        }
        /// <summary>
        /// debtorId overrides any DebtorID the contact JSON carried, so the existence lookup keys
        /// on this argument. The manager is read from the database by managerId, not taken from
        /// JSON.
        /// </summary>
        public string CreateRegulationContact(string rContact, string debtorData, Guid debtorId, Guid managerId)
        {
            var regulationContact = JsonConvert.DeserializeObject<RegulationContactModel>(rContact);
            var debtor = JsonConvert.DeserializeObject<Interop.Mimelio.RegulationContact.Model.Debtor>(debtorData);
            var manager = _repo.GetManager(managerId);
            regulationContact.DebtorID = debtorId;
            CreateRegulationContact(regulationContact, debtor, manager);
            return string.Empty;
        }

        /// <summary>
        /// Upsert keyed on DebtorID and ContactType: a match leads to an update, otherwise an
        /// insert. Callers get an empty string either way. Errors from the save or update are
        /// caught and only logged.
        /// </summary>
        public string CreateRegulationContact(RegulationContactModel rContact, Interop.Mimelio.RegulationContact.Model.Debtor debtor, Interop.Mimelio.RegulationContact.Model.Manager manager)
        {
            if (IsContactExists(rContact) != null)
            {
                UpdateRegulationContact(rContact);
            }
            else
            {
                SaveContactToDB(rContact);
            }

            // The send runs after the database step whatever its outcome, since the bool results
            // above are not consulted. Exceptions from the API call are not caught here and reach
            // the caller.
            if (rContact.SendAllowed)
            {
                SendRegulationContactToMimelio(rContact, debtor, manager);
            }
            return String.Empty;
        }

        private bool SaveContactToDB(RegulationContactModel rContact)
        {
            try
            {
                _repo.AddRegulationContact(rContact);
                return true;
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при создании новой записи о контролирующем органе: {0}",e.Message);
            }
            return false;
        }

        public string GetContactListByDebtor(Guid debtorId)
        {
            return string.Empty;
        }

        public string GetContactListByDebtorByType(Guid debtorId, string contactType)
        {
            return string.Empty;
        }

        public string GetByDebtorId(Guid debtorId)
        {
            return string.Empty;
        }



        /// <summary>
        /// Returns the first of the debtor's contacts of this type, or null when the list is empty.
        /// The caller only checks for presence and passes the incoming model, not this one, to the
        /// update.
        /// </summary>
        private RegulationContactModel IsContactExists(RegulationContactModel rContact)
        {
            var regulationContacts = _repo.GetDebtorContact(rContact.DebtorID, rContact.ContactType);
            if (regulationContacts.Count > 0)
            {
                return regulationContacts[0];
            }
            return null;
        }

        private bool UpdateRegulationContact(RegulationContactModel rContact)
        {
            try
            {
                _repo.UpdateContact(rContact);
                return true;
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при обновлении записи о контролирующем органе: {0}",e.Message);
            }
            return false;
        }
#region Mimelio
        /// <summary>
        /// Forwards contact type, short name, address, UID and INN together with the debtor and
        /// manager objects. It returns true every time, so a failure shows up only as an exception.
        /// </summary>
        private bool SendRegulationContactToMimelio(RegulationContactModel rContact, Interop.Mimelio.RegulationContact.Model.Debtor debtor, Interop.Mimelio.RegulationContact.Model.Manager manager)
        {
            _api.SendRegulationContactCorrection(rContact.ContactType, rContact.ShortName, rContact.Address, debtor,
                manager, rContact.UID, rContact.INN);
            return true;
        }

        public string GetRegulationContactFromMimelio(string debtor)
        {
            // The debtor string is deserialized into the interop Debtor model, and the API's
            // string result is returned unchanged.
            var d = JsonConvert.DeserializeObject<Interop.Mimelio.RegulationContact.Model.Debtor>(debtor);
            return _api.GetRegulationContactByDebtor(d);
        }
        public string GetRegulationContactByTypeFromMimelio(string debtor, string type)
        {
            var d = JsonConvert.DeserializeObject<Interop.Mimelio.RegulationContact.Model.Debtor>(debtor);
            return _api.GetRegulationContactByType(d, type);
        }
#endregion

        
        /// <summary>
        /// Static and readonly, so it is initialized before any instance method logs, even though
        /// it is declared last.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(RegulationContactsBO));
    }
}
