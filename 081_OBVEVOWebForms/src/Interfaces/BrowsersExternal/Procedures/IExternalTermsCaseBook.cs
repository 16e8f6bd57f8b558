/*
 * Contract with two members: one closes the form, the other takes URL text and returns a string.
 */
using System.Web.UI;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    public interface IExternalTermsCaseBook
    {
        void OkCloseForm();
        /// <summary>
        /// открыть ссылку
        /// </summary>
        string OpenSite(string urlText);



    }
}
