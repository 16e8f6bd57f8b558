/*
 * Calls a contacts API and a Mimelio server through two shared instances built on the pooled
 * download in WebClientBase. Each ContactService method formats a URL from the configured base URL
 * and the StringTable.beB() value, downloads JSON, deserializes it and checks its status. Its
 * failures raise ContactService's own handlers and end in null, false or an ended sequence rather
 * than an exception. The search methods are lazy iterators, so requests run only when enumerated.
 * MimelioClient keeps a session id and server address with defaults, records the last successful
 * URL, and rethrows its errors.
 */
using AmaCore;
using Api;
using App.Resources;
using OBVEVO.Analytics.Serialization;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;

namespace Contacts
{
    public sealed class ContactService : WebClientBase
    {
        // Fields
        private WebClientBase.WebErrorHandler errorHandler;

        // Error handlers
        public override void AddErrorHandler(WebClientBase.WebErrorHandler handler)
        {
            // Stores into this class's own field with the same compare-and-swap loop. The base
            // field is set only by the base AddErrorHandler, which this override replaces, so
            // download failures reach these handlers only through the catch blocks in this class.
            WebClientBase.WebErrorHandler current = this.errorHandler;
            WebClientBase.WebErrorHandler previous;
            do
            {
                previous = current;
                WebClientBase.WebErrorHandler combined = (WebClientBase.WebErrorHandler)Delegate.Combine(previous, handler);
                current = Interlocked.CompareExchange(ref this.errorHandler, combined, previous);
            }
            while (current != previous);
        }

        public override void RemoveErrorHandler(WebClientBase.WebErrorHandler handler)
        {
            WebClientBase.WebErrorHandler current = this.errorHandler;
            WebClientBase.WebErrorHandler previous;
            do
            {
                previous = current;
                WebClientBase.WebErrorHandler remaining = (WebClientBase.WebErrorHandler)Delegate.Remove(previous, handler);
                current = Interlocked.CompareExchange(ref this.errorHandler, remaining, previous);
            }
            while (current != previous);
        }

        // Private fields
        private string baseUrl = AppConfig.k().ApiBaseUrl;
        /// <summary>
        /// The base URL and version are read from configuration once, when the instance is built.
        /// </summary>
        private string version = AppConfig.k().FullVersion;
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(ContactService));
        private System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();

        private static ContactService instance;

        // Methods
        public ContactService() { }

        /// <summary>
        /// Declared with new, so it hides the base pool method rather than overriding it, and the
        /// base download methods still get pooled clients. Returns the reply's status flag, or
        /// false when the beB value is empty, the reply is empty or null, or anything throws.
        /// </summary>
        public new bool GetClient()
        {
            try
            {
                if (string.IsNullOrEmpty(StringTable.beB()))
                    return false;
                string url = string.Format(StringTable.cvL(), this.baseUrl, StringTable.beB());
                string response = this.DownloadString(url);
                if (string.IsNullOrEmpty(response))
                    return false;
                SimpleRequest<UserInfo> resp = this.serializer.Deserialize<SimpleRequest<UserInfo>>(response);
                if (resp == null)
                    return false;

                return resp.status;
            }
            catch (Exception ex)
            {
                if (this.errorHandler != null)
                    this.errorHandler(this, new ErrorEventArgs2(ex));
                return false;
            }
        }

        /// <summary>
        /// Pages through search results 20 at a time and raises the handlers if a page fails, which
        /// ends the sequence after the items already yielded.
        /// </summary>
        public IEnumerable<ContactLite> SearchContacts(string query, ContactQuery qc)
        {
            string url = string.Empty;
            string json = string.Empty;
            SimpleRequest<QueryContacts> queryContacts = null;
            Int32 offset = 0;

            string searchURL = StringTable.EOw();
            string criteriaURL = StringTable.EOX();

            do
            {
                #region Загружаем (ContactLite)

                try
                {
                    // Null criteria become empty parameters through EscapeValue. A null qc throws
                    // here inside the try, raises the handlers and yields nothing.
                    url = string.Format(searchURL, this.baseUrl, StringTable.beB(), EscapeValue(query), 20, offset, this.version)
                        + string.Format(criteriaURL
                            , EscapeValue(qc.Name)
                            , EscapeValue(qc.Email)
                            , EscapeValue(qc.Phone)
                            , EscapeValue(qc.Company)
                            , EscapeValue(qc.Inn)
                            , EscapeValue(qc.Ogrn)
                            , EscapeValue(qc.Okpo)
                            , EscapeValue(qc.Region)
                            , EscapeValue(qc.Site)
                            , EscapeValue(qc.Comment)
                        );
                    json = this.DownloadString(url);
                    queryContacts = this.serializer.Deserialize<SimpleRequest<QueryContacts>>(json);
                    // Any missing part of the reply becomes an InvalidDataException, so one catch
                    // handles bad data and transport failures alike.
                    if (queryContacts == null || !queryContacts.status || queryContacts.data == null || queryContacts.data.items == null)
                        throw new InvalidDataException();
                }
                catch (Exception ex)
                {
                    if (this.errorHandler != null)
                        this.errorHandler(this, new ErrorEventArgs2(ex));
                    yield break;
                }
                // The offset advances before the loop test, which compares the next page's start
                // with the total; e.g. a total of 45 fetches offsets 0, 20 and 40, then stops at
                // 60. A total of 0 ends after the first page.
                offset += 20;
                // Items are yielded outside the try because C# forbids yield return inside a try
                // that has a catch.
                foreach (ContactLite i in queryContacts.data.items)
                {
                    yield return i;
                }

                #endregion
            } while (offset <= queryContacts.data.total && queryContacts.data.total > 0);

        }

        /// <summary>
        /// Returns null, without throwing, when the request fails, the status is false, the item is
        /// missing, or both title and stitle are empty. The last case also logs the URL, with the
        /// StringTable.cvm() text removed, and the raw JSON.
        /// </summary>
        public ContactFull GetContact(string id)
        {
            string url = string.Empty;
            string json = string.Empty;
            try
            {
                url = string.Format(StringTable.cvl(), this.baseUrl, id, StringTable.beB(), this.version);
                json = this.DownloadString(url);
                SimpleRequest<QueryContact> contactRequest = this.serializer.Deserialize<SimpleRequest<QueryContact>>(json);
                if ((contactRequest == null) || (!contactRequest.status) || (contactRequest.data == null) || (contactRequest.data.item == null))
                    return null;
                ContactFull curContact = contactRequest.data.item;
                if (string.IsNullOrEmpty(curContact.title) && string.IsNullOrEmpty(curContact.stitle))
                {
                    this.log.ErrorFormat(StringTable.cvM(), url.Replace(StringTable.cvm(), string.Empty), json);
                    return null;
                }
                else
                {
                    return contactRequest.data.item;
                }
            }
            catch (Exception ex)
            {
                if (this.errorHandler != null)
                    this.errorHandler(this, new ErrorEventArgs2(ex));
                return null;
            }
        }

        /// <summary>
        /// A reply without data throws inside the try, so it also ends in null after raising the
        /// handlers.
        /// </summary>
        public IList<object> GetMimelioItems()
        {
            try
            {
                this.log.DebugFormat(StringTable.cvN());
                string url = string.Format(StringTable.cvn() , this.baseUrl, StringTable.beB());
                string response = this.DownloadString(url);
                MimelioResponse managers = this.serializer.Deserialize<MimelioResponse>(response);
                if (managers == null)
                    return null;
                this.log.DebugFormat(StringTable.cvO());
                return managers.data.items;
            }
            catch (Exception ex)
            {
                if (this.errorHandler != null)
                    this.errorHandler(this, new ErrorEventArgs2(ex));
                return null;
            }
        }

        /// <summary>
        /// Accepts two reply shapes: a single object is wrapped as a one-item list, and anything
        /// else is read as a list response.
        /// </summary>
        public IList<object> FetchContactMimelio()
        {
            try
            {
                string url = string.Format(StringTable.cvo(), this.baseUrl, StringTable.beB());
                string response = this.DownloadString(url);
                if (this.IsSingleJsonObject(response))
                {
                    ContactMimelioSeparated sevSeparated = this.serializer.Deserialize<ContactMimelioSeparated>(response);
                    return new List<object>() { sevSeparated };
                }
                else
                {
                    MimelioResponse sequence = this.serializer.Deserialize<MimelioResponse>(response);
                    if (sequence == null)
                        return null;
                    return sequence.data.items;
                }
            }
            catch (Exception ex)
            {
                if (this.errorHandler != null)
                    this.errorHandler(this, new ErrorEventArgs2(ex));
                return null;
            }
        }

        /// <summary>
        /// A single unpaged request. A false status becomes an error carrying the URL, code and
        /// message for the handlers. A null reply throws at the status check, so both cases end the
        /// sequence with nothing yielded.
        /// </summary>
        public IEnumerable<ContactLite> ListAllContacts()
        {
            SimpleRequest<QueryContacts> queryContacts = null;
            try
            {
                string url = string.Format(StringTable.EOx(), this.baseUrl, StringTable.beB());
                string json = this.DownloadString(url);
                queryContacts = this.serializer.Deserialize<SimpleRequest<QueryContacts>>(json);
                if (!queryContacts.status)
                {
                    Exception error = new Exception(string.Format(StringTable.EOY(), url, queryContacts.code, queryContacts.message));
                    if (this.errorHandler != null)
                        this.errorHandler(this, new ErrorEventArgs2(error));
                    yield break;
                }
            }
            catch (Exception ex)
            {
                if (this.errorHandler != null)
                    this.errorHandler(this, new ErrorEventArgs2(ex));
                yield break;
            }
            foreach (ContactLite i in queryContacts.data.items)
            {
                yield return i;
            }
        }

        /// <summary>
        /// Percent-escapes the value's text for a URL, and null gives an empty parameter; e.g. "a
        /// b&amp;c" becomes "a%20b%26c".
        /// </summary>
        private static string EscapeValue(object value)
        {
            return value == null ? string.Empty : Uri.EscapeDataString(value.ToString());
        }

        /// <summary>
        /// True only when the text begins and ends with the two StringTable values and its '{' and
        /// '}' counts match; e.g. two of each leave braces at 0.
        /// </summary>
        private bool IsSingleJsonObject(string json)
        {
            int braces = 0;

            if (json.StartsWith(StringTable.rZ()) && json.EndsWith(StringTable.Lp()))
            {
                foreach (char ch in json)
                {
                    if (ch == '{')
                    {
                        braces++;
                    }
                    else if (ch == '}')
                    {
                        braces--;
                    }
                }
            }
            else return false;
            return braces == 0;
        }

        // Instance
        public static ContactService GetInstance()
        {
            // Created on the first call; later calls return the same instance.
            if (instance == null)
            {
                instance = new ContactService();
            }
            return instance;
        }
    }

}

namespace Contacts
{
    public sealed class MimelioClient : WebClientBase
    {
        // Private fields
        private ILog log = LogManager.GetLogger(typeof(MimelioClient));
        private string sessionId = string.Empty;
        private string serverAddress = string.Empty;

        private static MimelioClient instance;
        private string lastRequestUrl;

        // Methods
        public MimelioClient() { }

        /// <summary>
        /// The URL is built before the try, from the server address, the session id returned by
        /// GetClient and gid, so both defaults are filled in first. The URL is recorded only after
        /// a successful download. A reply of another type deserializes to null, and any failure is
        /// logged and rethrown wrapped with a fixed message.
        /// </summary>
        public MimelioServerResponse<MimelioManager> GetMimelioManager(string gid)
        {
             string url = string.Format(StringTable.cvP(), this.GetServerAddress(), this.GetClient(), gid);
             try
             {
                 string response = this.DownloadString(url);
                 this.SetLastRequestUrl(url);
                 MemoryStream strm = new MemoryStream(Encoding.UTF8.GetBytes(response.Trim()));
                 return new System.Runtime.Serialization.Json.DataContractJsonSerializer(typeof(MimelioServerResponse<MimelioManager>)).ReadObject(strm) as MimelioServerResponse<MimelioManager>;
             }
             catch (Exception ex)
             {
                 this.log.ErrorFormat(StringTable.cvp(), ex.Message);
                 throw new Exception(StringTable.cvQ(), ex);
             }
        }

        // Accessors
        public new string GetClient()
        {
            // Hides the base pool method and returns the session id. It falls back to
            // StringTable.beB() whenever the id is null or empty, so SetSessionId with an empty
            // value restores the default on the next call.
            if (string.IsNullOrEmpty(this.sessionId))
            {
                this.sessionId = StringTable.beB();
            }
            return this.sessionId;
        }

        public void SetSessionId(string value)
        {
            this.sessionId = value;
        }

        public string GetServerAddress()
        {
            // The same lazy fallback as the session id, used when the address is null or empty.
            if (string.IsNullOrEmpty(this.serverAddress))
            {
                this.serverAddress = StringTable.OX();
            }
            return this.serverAddress;
        }

        public void SetServerAddress(string value)
        {
            this.serverAddress = value;
        }

        public static MimelioClient GetInstance()
        {
            if (instance == null)
            {
                instance = new MimelioClient();
            }
            return instance;
        }

        public string GetLastRequestUrl()
        {
            return this.lastRequestUrl;
        }

        public void SetLastRequestUrl(string value)
        {
            this.lastRequestUrl = value;
        }
    }

}
