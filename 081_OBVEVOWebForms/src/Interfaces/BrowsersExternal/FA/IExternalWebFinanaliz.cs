/*
 * Declares the calls a page makes to read, save, create, open, delete and clone entries, with
 * every entry identified by a string id.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.FA
{
    public interface IExternalWebFinanaliz
    {
        string GetJsonContentForWebPartExternal();

        string GetFaByID(string finanalizStringID);


        /// <summary>
        /// Saving takes the whole page data as one string and returns nothing.
        /// </summary>
        void SaveJsonToDataBaseExternal(string data);

        void DoNewFinanalizExternal();

        void DoFinanalizDataExternal(string finanalizStringID);

        void DoFinanalizPropsExternal(string finanalizStringID);

        void DoDeleteFinanalizExternal(string finanalizStringID);

        void DoCloneFinanalizExternal(string finanalizStringID);
    }
}
