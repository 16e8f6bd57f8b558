/*
 * Holds one request string in a ModelBase that starts unloaded; Cancel() returns whatever
 * HandleRequest stored.
 */
using App.Data5;

namespace App.Sync
{
    public class DocumentDetails : ModelBase
    {
        public DocumentDetails()
        {
            this.IsLoaded(false);
        }
        public string Cancel()
        {
            return this.request;
        }
        public void HandleRequest(string value)
        {
            this.request = value;
        }

        private string request;
    }
}
