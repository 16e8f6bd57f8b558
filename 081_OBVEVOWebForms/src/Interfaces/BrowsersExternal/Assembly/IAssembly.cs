/*
 * Declares the contract an assembly page relies on for creating, loading and deleting an assembly,
 * reading creditors, workers and representatives, editing contacts and reception times, and
 * opening links and support actions. Every member passes data as plain strings, booleans or ints,
 * and several parameter names mark the strings as JSON, ids or dates. The member lists, group
 * claims and notification lists are queried by an assemblyDate string, and the builders variants
 * also take a building_id. An implementing class must supply each member, because none has a body
 * here.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    public interface IAssembly
    {
        string CreateNewAssembly(string json);
        void DeleteAssembly();

        string GetCreditorInitiatorFromLookup();

        /// <summary>
        /// The name pairs a read with setting a cache, so this member is not only a getter; check
        /// the implementation before calling it just to fetch the assembly text.
        /// </summary>
        string GetAssemblyJsonByIdAndSetAssemblyCacheInAMA(string assemblyId);

        string GetCreditorsForMembers(string assemblyDate);
        string GetGroupClaimsForMembers(string assemblyDate);
        string GetCreditorsForNotification(string assemblyDate);


        string GetRepresentatives();
        string CreateNewRepresentative(string memberJson);
        /// <summary>
        /// Creating a representative returns a string, while deleting one returns only a bool, so
        /// callers get no text back on delete.
        /// </summary>
        bool DeleteRepresentative(string reprId);

        string ContactAllLookup();

        string ContactOneLookup();

        string EditContact(string memberData);

        string GetSRO();
        string GetDebtorHeir();
        string GetPhysicFIOAndAddress();


        string GetRosreestr();
        string GetCommCreditors(string jsonAssembly);

        void SaveRosreestr(string jsonRosreestr);

        /// <summary>
        /// Two edit paths exist for representatives: EditRepresentative returns nothing, and
        /// UpdateRepresentative below returns a bool.
        /// </summary>
        void AddRepresentative(string reprData);
        void EditRepresentative(string reprData);
        string GetRepresentativeById(string id);

        string GetTemplatesByGroup();

        string GetListBuildersObjects();

        /// <summary>
        /// The builders queries from here down to GetBuilderCreditorsForNotification take
        /// building_id first and assemblyDate second.
        /// </summary>
        string GetCountBuildersCreditors(string building_id, string assemblyDate);

        string GetBuildersCreditorsMembers(string building_id, string assemblyDate);

        string GetBuilderCreditorsForNotification(string building_id, string assemblyDate);

        /// <summary>
        /// The argument order is reversed here (assemblyDate, then building_id) compared with the
        /// builders queries above, and both are strings, so a swapped call still compiles.
        /// </summary>
        string GetGroupClaimsBuildersCreditorsForMembers(string assemblyDate, string building_id);
        string GetActionId(string documentId);

        /// <summary>
        /// The isEditAssembly flag lets one member serve both a new assembly and one being edited.
        /// </summary>
        string GetCustomAddress(string currentAssemblyDate, bool isEditAssembly);

        string GetProceduresAgenda();

        string GetProcedureAgendaFull();

        string GetDefaultReceptionTimeJson();

        /// <summary>
        /// The start and end come in as two separate strings, while GetDefaultReceptionTimeJson
        /// returns them as one string.
        /// </summary>
        void SetDefaultReceptionTime(string timeBegin, string timeEnd);

        string GetFIOCommCreditorVP(string fio);

        string GetCountWorker();

        string GetWorkersForNotification(string assemblyDate);

        string GetWorkersForMembers(string assemblyDate);
        void OpenWorkerProps();

        /// <summary>
        /// Year comes before month here.
        /// </summary>
        string GetHolidaysByDate(int year, int month);
        void UpdateMemberInfo(string json);
        void OnSaveAndGoToAgenda(bool isAbsent);

        string GetAuthForDatamartUrl();
        string GetBaseDatamartUrl();
        string GetProductEdition();

        void OpenDatamartUrl(string json);

        void OpenUrl(string json);

        string CheckDatamartConnection();

        string CreateNewAssemblyOnDatamart(string json);

        string DeleteAssemblyOnDatamart(string json);

        string GetManagerPhone();

        bool GetSupportIsActive();

        bool GetIsLite();

        string OpenSite(string urlText);

        void MailToSupport();
        void ShowActivateSupport();

        bool GetIsLocalDB();

        string GetRepresentativeListByMember(string memberId);

        void OpenSupportLink(string articleId);
        bool UpdateRepresentative(string reprJson);

        bool IsDoneMeeting(string currentMeetingDate);

        void UpdateIsFirstAssembly();

        void CheckRosreestrInProcedure();

        /// <summary>
        /// The show-in-manager-report flag is keyed by the assembly id passed as a string; the
        /// setter below takes the value first and the id second.
        /// </summary>
        bool GetShowInManagerReportValue(string assemblyIdStr);
        void SaveShowInManagerReportValue(bool showInManagerReportValue, string assemblyIdStr);
        void SetTrueShowInManagerReportValueIfAddedQuestion(string jsonNewQuestions, string assemblyIdStr);

        void ShowAlert(string message);
    }
}
