/*
 * Extends WebClient with a single in-use flag that callers set and read to mark a client as busy;
 * it starts cleared.
 */
using System.Net;

namespace Api
{
    public class ConfigurableWebClient : WebClient
    {
        private bool inUse;

        public ConfigurableWebClient()
        {
            SetInUse(false);
        }

        public bool InUse()
        {
            return inUse;
        }

        public void SetInUse(bool value)
        {
            inUse = value;
        }
    }
}
