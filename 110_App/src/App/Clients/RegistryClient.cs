/*
 * Sends registration and company data to a service path under the base URL. Each Submit method
 * builds its URL from BuildBaseUrl plus a method name read from the string table, and its query
 * from the API path. The body is made of format strings: values are URL-encoded, and EntityDetails
 * or PersonRecord objects go in as URL-encoded JSON, with the client version appended last. The
 * methods do not throw; on failure they log and return a fixed result string from the string table
 * instead of the service reply.
 */
using log4net;
using System;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using App.Calendar2;
using App.Resources;

namespace App.Clients
{
    public sealed class RegistryClient : ApiClientBase
    {
        /// <summary>
        /// Per-instance logger used by all three submit methods.
        /// </summary>
        private ILog log = LogManager.GetLogger(typeof(RegistryClient));

        /// <summary>
        /// The path and method names are read from the string table once per instance, when the
        /// fields initialize.
        /// </summary>
        private readonly string servicePath = StringTable.SubscribeServicePath();

        private readonly string companyMethod = StringTable.CompanyMethodName();

        private readonly string companyByIdMethod = StringTable.CompanyByIdMethodName();

        private readonly string registrationMethod = StringTable.RegistrationMethodName();

        public RegistryClient()
        {
        }

        public RegistryClient(string accessKey)
            : base(string.Empty, accessKey, null)
        {
        }

        public RegistryClient(string baseUrl, string accessKey)
            : base(baseUrl, accessKey, null)
        {
        }

        /// <summary>
        /// Adds the service path to the inherited base URL, and the Submit methods join their
        /// method name onto this result.
        /// </summary>
        protected override string BuildBaseUrl()
        {
            return string.Format(StringTable.UrlJoinFormat(), base.BaseUrl, this.servicePath);
        }

        public string SubmitRegistration(string firstParam, string secondParam, string thirdParam, EntityDetails company, PersonRecord person, string sixthParam, string seventhParam)
        {
            try
            {
                string url = string.Format(StringTable.UrlJoinFormat(), this.BuildBaseUrl(), this.registrationMethod);
                string query = string.Format(StringTable.PathQueryFormat(), base.ApiPath);
                StringBuilder body = new StringBuilder();

                // The body is form text built from the format strings, and the values go in
                // form-encoded. The parameters are appended in this order, with the client version
                // last.
                body.AppendFormat(StringTable.FirstParamFormat(), WebUtility.UrlEncode(firstParam));
                body.AppendFormat(StringTable.SecondParamFormat(), WebUtility.UrlEncode(secondParam));
                body.AppendFormat(StringTable.ThirdParamFormat(), WebUtility.UrlEncode(thirdParam));
                // The company and person go in as Json.NET output, which uses their DataMember
                // names as keys, and are then URL-encoded like the plain values.
                body.AppendFormat(StringTable.CompanyParamFormat(), WebUtility.UrlEncode(JsonConvert.SerializeObject(company)));
                body.AppendFormat(StringTable.PersonParamFormat(), WebUtility.UrlEncode(JsonConvert.SerializeObject(person)));
                body.AppendFormat(StringTable.SixthParamFormat(), WebUtility.UrlEncode(sixthParam));
                body.AppendFormat(StringTable.SeventhParamFormat(), WebUtility.UrlEncode(seventhParam));

                // The version is inserted as is, without UrlEncode.
                body.AppendFormat(StringTable.VersionParamFormat(), this.ClientVersion);

                return this.UploadText(url, query, body.ToString());
            }
            catch (WebException webException)
            {
                // Web errors log the whole exception, while the general handler logs only the
                // message.
                log.ErrorFormat(StringTable.ErrorLogFormat(), webException);
                return StringTable.RegistrationFailedResult();
            }
            catch (Exception exception)
            {
                log.ErrorFormat(StringTable.ErrorLogFormat(), exception.Message);
                return StringTable.RegistrationFailedResult();
            }
        }

        /// <summary>
        /// Sends only the company and the version. A web failure and any other failure return two
        /// different fixed strings, so callers can tell them apart.
        /// </summary>
        public string SubmitCompany(EntityDetails company)
        {
            try
            {
                string url = string.Format(StringTable.UrlJoinFormat(), this.BuildBaseUrl(), this.companyMethod);
                string query = string.Format(StringTable.PathQueryFormat(), base.ApiPath);
                StringBuilder body = new StringBuilder();

                body.AppendFormat(StringTable.CompanyParamFormat(), WebUtility.UrlEncode(JsonConvert.SerializeObject(company)));
                body.AppendFormat(StringTable.VersionParamFormat(), this.ClientVersion);

                return this.UploadText(url, query, body.ToString());
            }
            catch (WebException webException)
            {
                log.ErrorFormat(StringTable.ErrorLogFormat(), webException);
                return StringTable.CompanyNetworkErrorResult();
            }
            catch (Exception exception)
            {
                log.ErrorFormat(StringTable.ErrorLogFormat(), exception.Message);
                return StringTable.CompanyFailedResult();
            }
        }

        /// <summary>
        /// Same as SubmitCompany, but adds the id to the query and has its own pair of failure
        /// strings.
        /// </summary>
        public string SubmitCompanyById(EntityDetails company, string id)
        {
            try
            {
                string url = string.Format(StringTable.UrlJoinFormat(), this.BuildBaseUrl(), this.companyByIdMethod);
                string query = string.Format(StringTable.PathAndIdQueryFormat(), base.ApiPath, id);
                StringBuilder body = new StringBuilder();

                body.AppendFormat(StringTable.CompanyParamFormat(), WebUtility.UrlEncode(JsonConvert.SerializeObject(company)));
                body.AppendFormat(StringTable.VersionParamFormat(), this.ClientVersion);

                return this.UploadText(url, query, body.ToString());
            }
            catch (WebException webException)
            {
                log.ErrorFormat(StringTable.ErrorLogFormat(), webException);
                return StringTable.CompanyByIdNetworkErrorResult();
            }
            catch (Exception exception)
            {
                log.ErrorFormat(StringTable.ErrorLogFormat(), exception.Message);
                return StringTable.CompanyByIdFailedResult();
            }
        }
    }
}
