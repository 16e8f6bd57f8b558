/*
 * Queries a person search service through ApiClientBase, which supplies BaseUrl, ApiPath and
 * DownloadText. The URL is built in two passes with the same StringTable pattern: base URL plus
 * service path, then plus the search method. The response text is deserialized with Json.NET into
 * PersonRecord2 items. Any failure is logged and rethrown.
 */
namespace App.Clients
{
    using App.Calendar2;
    using App.Resources;
    using System;
    using System.Collections.Generic;
    using Newtonsoft.Json;

    public sealed class PersonSearchClient : ApiClientBase
	{
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(PersonSearchClient));

        readonly string servicePath = StringTable.dsu();
        readonly string searchMethod = StringTable.dsV();

        public PersonSearchClient(string token, string secret = "", System.Net.IWebProxy proxy = null)
            : base(token, secret, proxy)
        {
        }

        /// <summary>
        /// Forms the first half of the URL; the search methods append the method name with the same
        /// pattern.
        /// </summary>
        protected override string BuildBaseUrl()
		{
			return String.Format(StringTable.dsk(), BaseUrl, servicePath);
		}

        public List<PersonRecord2> SearchByName(string name)
        {
            try
            {
                string url = String.Format(StringTable.dsk(), BuildBaseUrl(), searchMethod);
                // ApiPath and the name are formatted into the parameter string passed with the URL
                // to DownloadText.
                string requestParams = String.Format(StringTable.dsv(), ApiPath, name);
                return JsonConvert.DeserializeObject<List<PersonRecord2>>(DownloadText(url, requestParams));
            }
            catch (Exception ex)
            {
                // Logs the exception and rethrows it, so callers still see the failure.
                log.ErrorFormat(StringTable.bec(), ex);
                throw ex;
            }         
        }

        public List<PersonRecord2> SearchByNameAndRegion(string name, string region)
        {
            try
            {
                string url = String.Format(StringTable.dsk(), BuildBaseUrl(), searchMethod);
                // Region is the second format argument and name the third, the reverse of the
                // method's parameter order.
                string requestParams = String.Format(StringTable.dsW(), ApiPath, region, name);
                return JsonConvert.DeserializeObject<List<PersonRecord2>>(DownloadText(url, requestParams));
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.bec(), ex);
                throw ex;
            }           
        }
    }
}
