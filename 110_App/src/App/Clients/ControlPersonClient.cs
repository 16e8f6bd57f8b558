/*
 * Requests the control persons for an INN over HTTP and parses the XML reply with
 * ControlPersonParser. An HTTP 400 reply yields an empty list, and other failures are rethrown
 * wrapped with a fixed message.
 */
using System;
using System.Collections.Generic;
using System.Net;
using App.Calendar2;
using App.Resources;

namespace App.Clients
{
    public class ControlPersonClient : ApiClientBase
    {
        public ControlPersonClient()
        {
        }

        public ControlPersonClient(string accessKey)
            : base(string.Empty, accessKey, null)
        {
        }

        public ControlPersonClient(string baseUrl, string accessKey)
            : base(baseUrl, accessKey, null)
        {
        }

        public IEnumerable<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson> FindControlPersons(string inn)
        {
            string query = string.Format(StringTable.ControlPersonQueryFormat(), inn, this.ApiPath);
            try
            {
                string response = base.DownloadText(this.BaseUrl, query);

                ControlPersonParser parser = new ControlPersonParser();

                return parser.Parse(response);
            }
            catch (WebException webException)
            {
                if (webException.Response != null
                    && webException.Response is HttpWebResponse
                    && ((HttpWebResponse)webException.Response).StatusCode == HttpStatusCode.BadRequest)
                {
                    return new List<Interop.Mimelio.Subsidiary.Model.MimelioControlPerson>();
                }
                throw new Exception(StringTable.ControlPersonRequestFailedMessage(), webException);
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.ControlPersonRequestFailedMessage(), exception);
            }
        }
    }
}
