/*
 * Declares the contract for a subsidiary liability page. It manages three record kinds (control
 * persons, violations and prosecutions) with get, add, edit and delete calls, plus separate calls
 * for old prosecutions. It also covers contact search and merge by inn, ogrn or name,
 * add-permission checks, and support links. Records travel as strings, and ids are strings.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Subsidiary
{
    public interface IExternalSubsidiary
    {
        string GetContentModel();

        string GetSelectedTab();

        string GetControlPersonById(string controlPersonId);

        string GetViolationById(string violationId);

        string GetProsecutionById(string prosecutionId);

        void AddControlPerson(string controlPerson);

        void AddViolation(string violation);

        void AddProsecution(string prosecution);

        void EditControlPerson(string controlPerson);

        void EditViolation(string violation);

        void EditProsecution(string prosecution);

        /// <summary>
        /// Old prosecutions have their own edit and delete members, apart from EditProsecution and
        /// DeleteProsecution.
        /// </summary>
        void EditOldProsecution(string prosecution);

        void DeleteControlPerson(string controlPersonId);

        void DeleteViolation(string violationId);

        void DeleteProsecution(string prosecutionId);

        void DeleteOldProsecution(string oldProsecutionId);

        string GetImportedControlPersons();

        void MoveControlPersonsToProsecutions();

        string OpenClaimStatementDocument(string prosecutionIdStr);

        string  OpenClaimStatementFormActionProps();

        void CloseForm();

        /// <summary>
        /// Searches by inn return physical contacts or organizations, and searches by name do the
        /// same; FindOrganizationByName is singular, while FindOrganizationsByInn is plural.
        /// </summary>
        string FindPhysicalContactsByInn(string inn);

        string FindOrganizationsByInn(string inn);

        string FindPhysicalContactsByName(string name);

        string FindOrganizationByName(string name);

        string GetControlPersonByContactId(string contactId);

        string AddContact(string contactJson);

        void UpdateContact(string contactJson);

        string GetContactById(string contactId);

        /// <summary>
        /// The existence check returns a string rather than a bool.
        /// </summary>
        string ExistsContactsByInn(string inn);

        string GetViolationLastNumberByTypeId(string violationtypeIdstr);

        string GetAllViolationTypes();

        string GetControlPersonsWithoutProsecutions();
        string GetAllViolations();
        bool GetSupportIsActive();

        string OpenDordador();

        string OpenDordadorProfile();

        void MailToSupport();

        void ShowActivateSupportForm();

        string GetControlPersonsByInn(string inn);

        bool GetIsTrial();

        void OpenPacketRequest();

        string GetMimelioOptions();

        string GetContactsByOgrn(string ogrn);

        string GetControlPersonsByOgrn(string ogrn);

        /// <summary>
        /// Five checks cover adding a control person: by contact id, inn, ogrn, physical name or
        /// organization name.
        /// </summary>
        bool CanAddControlPersonByContactId(string contactId);

        bool CanAddControlPersonByInn(string inn);

        bool CanAddControlPersonByOgrn(string ogrn);

        bool CanAddControlPersonByPhysicalName(string name);

        bool CanAddControlPersonByOrganizationName(string name);

        /// <summary>
        /// Four checks cover adding a contact: by inn, ogrn, physical name or organization name.
        /// </summary>
        bool CanAddContactByInn(string inn);

        bool CanAddContactByOgrn(string ogrn);

        bool CanAddContactByPhysicalName(string name);

        bool CanAddContactByOrganizationName(string name);

        /// <summary>
        /// Each merge lookup matches one CanAddContact check by key.
        /// </summary>
        string GetContactInfoForMergeByInn(string inn);

        string GetContactInfoForMergeByOgrn(string ogrn);

        string GetContactInfoForMergeByPhysicalName(string name);

        string GetContactInfoForMergeByOrganizationName(string name);

        string DownloadControlPersonDocument(string docSettingsJson);

        bool HasMimelioSubscription();

        void OpenDordadorWithLoginPopup();

        void OpenMimelioSubscribeInstruction();

        string LoadControlPersonsByDataExchange();

        string GetContactAddress(string fullAddress);

        void OnControlPersonAddressChange();

        string GetControlPersonNames();

        /// <summary>
        /// A nullable bool result means callers have to handle null separately from true and false.
        /// </summary>
        bool? IsUniqueProsecutionControlPersons(string prosecutionJson);

        void ShowWarning(string message);
    }
}
