/*
 * String-based counterpart of the controller operations, tied to an IWebForm view; addresses,
 * saved data and subdivision results pass as strings.
 */
namespace GARTARO.Debtor.Seed.Interfaces
{
    public interface IRelativePropsExternal
    {
        IWebForm View { get; set; }
        string GetViewContent();
        string EditAddress(string addressJSON);
        void SaveData(string relativePropsJSON);
        void CloseForm();
        string GetSearchOptions();
        string GetSubdivisionByQuery(string query, string code = null);
    }
}
