/*
 * Queries the egrip suggest endpoint on a server for records matching a search string and
 * deserializes the JSON reply into a list of PhysContactData. BaseAPI supplies Server, Token and
 * SendRequest. GetUrl gives the egrip root, and both overloads add the suggest path to it. The
 * overloads differ only in how regionCode is filled. Any failure is logged and then thrown again
 * to the caller.
 */
using Interop.Mimelio.Base;
using Interop.Mimelio.PhysContact.Model;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net;

namespace Interop.Mimelio.PhysContact
{
    public sealed class PhysContactAPI : BaseAPI
    {
        private ILog _logger = LogManager.GetLogger(typeof(PhysContactAPI));
        private readonly string _pathToEgrip = "egrip";
        private readonly string _pathToSuggest = "suggest";

        public PhysContactAPI(string server, string token = "", IWebProxy proxy = null)
            : base(server, token, proxy)
        {
        }

        /// <summary>
        /// Both search methods add the suggest path to this result, so server "x" gives
        /// "x/egrip/suggest".
        /// </summary>
        protected override string GetUrl()
        {
            return $"{Server}/{_pathToEgrip}";
        }

        public List<PhysContactData> GetPhysContactsBySearchString(string searchString)
        {
            try
            {
                string response = string.Empty;
                string url = $"{GetUrl()}/{_pathToSuggest}";
                // regionCode is sent empty instead of being left out, so this query has the same
                // keys as the regional overload.
                string requestParams = $"?token={Token}&regionCode=&search={searchString}";
                response = SendRequest(url, requestParams);
                return JsonConvert.DeserializeObject<List<PhysContactData>>(response);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при отправке запроса: {0}", ex);
                throw ex;
            }
        }

        public List<PhysContactData> GetPhysContactsBySearchString(string searchString, string regionCode)
        {
            try
            {
                string response = string.Empty;
                string url = $"{GetUrl()}/{_pathToSuggest}";
                string requestParams = $"?token={Token}&regionCode={regionCode}&search={searchString}";
                response = SendRequest(url, requestParams);
                return JsonConvert.DeserializeObject<List<PhysContactData>>(response);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при отправке запроса: {0}", ex);
                throw ex;
            }
        }
    }
}
