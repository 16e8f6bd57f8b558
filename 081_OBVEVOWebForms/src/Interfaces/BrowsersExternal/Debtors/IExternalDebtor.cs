/*
 * Declares debtor-form calls that load the debtor, open income, address, spouse, heir and
 * dependent forms, report form state, and delete related people by id.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    public interface IExternalDebtor
    {
        string LoadDebtor();

        void ajax(object options);

        string GetDebtorSex();

        /// <summary>
        /// Despite the Is prefix, this member returns void and takes the flag to record.
        /// </summary>
        void IsOpenPropsForm(bool isOpenPropsForm);

        string OpenPhysicIncomeForm(string incomesJson);
        void UpdateBtnOk(bool status);

        void OnSaveSpouse();

        string OpenAddressForm(string jsonAddress);

        void OnAddPreviousSpouseFIO();

        string OpenSpouseProps(string spouseInfoJSON);

        void OnSaveHeir();

        string OpenHeirProps(string heirInfoJSON);

        string OpenDependentProps(string dependentPropsJson);

        /// <summary>
        /// Each delete takes an id string and returns a bool.
        /// </summary>
        bool DeleteSpouse(string spouseId);

        bool DeleteDependent(string dependentId);

        bool DeleteHeir(string heirId);
    }
}
