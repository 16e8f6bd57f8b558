/*
 * Client for the analytics server's contact service. Each public method builds a request URL from
 * the server address, the fixed token and the caller's arguments, gets the reply text from the
 * inherited GetResponse, and parses it with one shared JavaScriptSerializer. Errors caught in each
 * method go to OnError handlers, and the method returns false, null or an ended sequence instead
 * of throwing. Callers reach it through the lazily created Instance. The two sequence methods send
 * their requests only as the caller enumerates them.
 */
using log4net;
using OBVEVO.Analytics.Serialization;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.API
{
    public sealed class ContactAPI : BaseAPI
    {
        /// <summary>
        /// Sent as auth_token on every request; IsAuthorized returns false without any request when
        /// it is empty.
        /// </summary>
        private const string AuthToken = "YOUR_AUTH_TOKEN";

        /// <summary>
        /// Both values are read from Settings.Instance once, when the single instance is built, so
        /// later changes to the settings are not seen by this object.
        /// </summary>
        private string _server = Settings.Instance.ALinkAnalytics;
        private string _version = Settings.Instance.PRODUCT_VERSION_FULL;

        /// <summary>
        /// OnError stores its subscriptions in this private event. Every catch block raises it with
        /// the caught exception wrapped in APIEventArgs; with no subscribers the error is simply
        /// dropped.
        /// </summary>
        private event EventAPIErrorHandler _onError;
        public override event EventAPIErrorHandler OnError
        {
            add { _onError += value; }
            remove { _onError -= value; }
        }

        private readonly ILog log = LogManager.GetLogger(typeof(ContactAPI));
        /// <summary>
        /// Shared by all methods, both for typed Deserialize calls and for the untyped
        /// DeserializeObject check in IsWrappedList.
        /// </summary>
        private readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        #region Public

        /// <summary>
        /// Проверить валидность токена
        /// </summary>
        /// <returns></returns>
        public bool IsAuthorized()
        {
            // Returns true only when the me endpoint answers with JSON whose status flag is set.
            // An empty token, an empty body, a null parse or any exception gives false.
            try
            {
                if (string.IsNullOrEmpty(AuthToken)) return false;

                var strResult = GetResponse(string.Format("{0}/rest/me?auth_token={1}", _server, AuthToken));
                if (string.IsNullOrEmpty(strResult)) return false;

                var result = serializer.Deserialize<SimpleRequest<UserInfo>>(strResult);
                if (result == null) return false;
                return result.status;
            }
            catch (Exception ex)
            {
                if (_onError != null) _onError(this, new APIEventArgs(ex));
                return false;
            }
        }

        /// <summary>
        /// Поиск контрагентов
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ContactLite> SearchContragents(string value, SearchOptions options)
        {
            // Results come in pages of 20: limit is fixed at 20, and offset grows by 20 after each
            // successful page.
            string getUrl = "{0}/rest/company?auth_token={1}&query={2}&limit={3}&offset={4}&ver={5}";
            string getSearchOptions = "&options[category]={0}&options[region]={1}&options[city]={2}&options[street]={3}&options[ogrn]={4}&options[inn]={5}&options[okpo]={6}&options[bik]={7}&options[kpp]={8}&options[court]={9}";
            // Declared outside the loop so the while condition can read the total from the last
            // page.
            SimpleRequest<QueryContacts> result = null;

            int offset = 0;
            // Each request is sent only when the caller enumerates past the previous page. With
            // total 45, pages at offsets 0, 20 and 40 are fetched; offset then becomes 60, which
            // exceeds 45, so the loop ends. With total 40, a request at offset 40 is still sent,
            // and with total 0 only the first page is read.
            do
            {
                try
                {
                    // Query values and options are URL encoded, so characters such as & or #
                    // in them stay part of the value.
                    string url = string.Format(getUrl, _server, AuthToken, Forms.Browser.GetInHtmlSpecial(value), 20, offset, _version)
                        + string.Format(getSearchOptions,
                            Forms.Browser.GetInHtmlSpecial(options.Category), Forms.Browser.GetInHtmlSpecial(options.Region), Forms.Browser.GetInHtmlSpecial(options.City),
                            Forms.Browser.GetInHtmlSpecial(options.Street), Forms.Browser.GetInHtmlSpecial(options.OGRN), Forms.Browser.GetInHtmlSpecial(options.INN),
                            Forms.Browser.GetInHtmlSpecial(options.OKPO), Forms.Browser.GetInHtmlSpecial(options.BIK), Forms.Browser.GetInHtmlSpecial(options.KPP), Forms.Browser.GetInHtmlSpecial(options.Court));
                    var strResult = GetResponse(url);

                    result = serializer.Deserialize<SimpleRequest<QueryContacts>>(strResult);
                    // A response without status, data or items becomes an exception, so the same
                    // catch reports it and ends the sequence.
                    if (result == null || !result.status || result.data == null || result.data.items == null)
                        throw new System.IO.InvalidDataException();
                }
                catch (Exception ex)
                {
                    if (_onError != null) _onError(this, new APIEventArgs(ex));
                    // break leaves the loop before the while condition is checked, so a failed
                    // first request, where result is still null, never reaches result.data.
                    break;
                }
                // Offset moves forward before the items are yielded, so the condition below
                // compares the start of the next page with the total.
                offset += 20;

                foreach (ContactLite ci in result.data.items)
                {
                    yield return ci;
                }
            }
            while (offset <= result.data.total && result.data.total > 0);
        }

        /// <summary>
        /// Accepts two response shapes: a bare object that is itself one contact, or a wrapper
        /// whose data.items holds the contacts. Both come back as a list of ContactMimelioSeparated
        /// typed as object. A null parse or any exception returns null.
        /// </summary>
        public IList<object> GetPostContact()
        {
            try
            {
                var strResult = GetResponse(string.Format("{0}/ama.php?action=separate-authority&type=russian_post&auth_token={1}", _server, AuthToken));
                // Text such as {"a":1} takes this branch. An object with a top-level data key, or
                // text that starts with [, falls through to the wrapper parse.
                if (IsSingleJsonObj(strResult) && !IsWrappedList(strResult))
                {
                    var postContact = serializer.Deserialize<ContactMimelioSeparated>(strResult);
                    return new List<object> { postContact };
                }

                var result = serializer.Deserialize<MimelioResponse>(strResult);
                if (result == null) return null;
                
                // Each item is held in the serializer's untyped form and is converted to the
                // contact type one at a time.
                return result.data.items.Select(i => (object)serializer.ConvertToType<ContactMimelioSeparated>(i)).ToList();
            }
            catch (Exception ex)
            {
                if (_onError != null) _onError(this, new APIEventArgs(ex));
                return null;
            }
        }

        /// <summary>
        /// Получить список СРО
        /// </summary>
        /// <returns></returns>
        public IList<object> GetSROList()
        {
            try
            {
                log.DebugFormat("GetSRO - start");
                // Returns data.items as MimelioResponse holds them; unlike GetPostContact, the
                // items are not converted to a contact type.
                var strResult = GetResponse(string.Format("{0}/sro/?auth_token={1}", _server, AuthToken));
                var result = serializer.Deserialize<MimelioResponse>(strResult);
                if (result == null) return null;
                log.DebugFormat("GetSRO - end");
                return result.data.items;
            }
            catch (Exception ex)
            {
                if (_onError != null) _onError(this, new APIEventArgs(ex));
                return null;
            }
        }

        /// <summary>
        /// Получить список крупных банков
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ContactLite> GetMajorBanks()
        {
            // A single request with no paging. A false status is reported through OnError with the
            // URL, the server code and the message, and the sequence stays empty.
            string url = string.Format("{0}/rest/banks?auth_token={1}", _server, AuthToken);
            SimpleRequest<QueryContacts> result = null;
            try
            {
                var strResult = GetResponse(url);

                result = serializer.Deserialize<SimpleRequest<QueryContacts>>(strResult);
                if (!result.status)
                {
                    Exception ex = new Exception(string.Format("url: {0}; code: {1}; message: {2};",
                                        url, result.code, result.message));
                    if (_onError != null) _onError(this, new APIEventArgs(ex));
                    // yield break is allowed inside a try that has a catch, but yield return is
                    // not, so the items are yielded after the try block.
                    yield break;
                }
            }
            catch (Exception ex)
            {
                if (_onError != null) _onError(this, new APIEventArgs(ex));
                yield break;
            }

            foreach (ContactLite ci in result.data.items)
            {
                yield return ci;
            }
        }

        /// <summary>
        /// Получение информации о контрагенте
        /// </summary>
        /// <param name="id">id контрагента</param>
        /// <returns></returns>
        public ContactFull GetInfoByContragent(string id)
        {
            try
            {
                // The id goes into the path as given; the version is sent as ver.
                string url = string.Format("{0}/rest/company/{1}?auth_token={2}&ver={3}",
                                            _server, id, AuthToken, _version);
                var strResult = GetResponse(url);

                var result = serializer.Deserialize<SimpleRequest<QueryContact>>(strResult);
                if (result == null || !result.status || result.data == null || result.data.item == null)
                {
                    return null;
                }
                var contact = result.data.item;

                // A record with neither title nor stitle counts as invalid: it is logged together
                // with the raw response, and null is returned, as for a missing item.
                if (string.IsNullOrEmpty(contact.title) && string.IsNullOrEmpty(contact.stitle))
                {
                    // In this URL the token pair is always followed by &ver, so this Replace
                    // removes it from the logged text.
                    log.ErrorFormat("Невалидный ответ на запрос. url: {0}; response: {1};", url.Replace("auth_token=" + AuthToken + "&", string.Empty), strResult);
                    return null;
                }

                return result.data.item;
            }
            catch (Exception ex)
            {
                if (_onError != null) _onError(this, new APIEventArgs(ex));
                return null;
            }
        }

        #endregion

        #region Instance

        private static ContactAPI _instance;
        /// <summary>
        /// Created on first access and shared after that, so every caller uses the same serializer,
        /// settings and OnError subscribers.
        /// </summary>
        public static ContactAPI Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new ContactAPI();
                }
                return _instance;
            }
        }        
        #endregion

        /// <summary>
        /// True only when the whole text parses as a JSON object with a top-level data key; an
        /// array or a scalar gives false.
        /// </summary>
        private bool IsWrappedList(string str)
        {
            var obj = serializer.DeserializeObject(str) as IDictionary<string, object>;
            return obj != null && obj.ContainsKey("data");
        }

        /// <summary>
        /// Brace-balance test: the text must start with { and end with }, and the counts of { and }
        /// must match. For {a:{b}} the counter goes 1, 2, 1, 0, so the result is true. For {}} it
        /// ends at -1, so the result is false.
        /// </summary>
        bool IsSingleJsonObj(string str)
        {
            int key_counter = 0;
            if (str.StartsWith("{") && str.EndsWith("}"))
            {
                foreach (char chr in str)
                {
                    if (chr == '{') key_counter++;
                    if (chr == '}') key_counter--;
                }
            }
            else
            {
                return false;
            }
            return key_counter == 0;
        }
    }
}
