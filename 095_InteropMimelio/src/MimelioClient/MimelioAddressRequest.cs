/*
 * Looks up a free-text address through the API's suggest endpoint, turns the first suggestion into
 * a MimelioAddress, and builds a comma-separated envelope line from such a model.
 * RequestAddressModel sends the request through the BaseAPI Server, Token and Version and never
 * throws to its caller. Instead it falls back to an empty model. GetInverseAddressForEnvelope only
 * reads the model it is given. CheckNeedRequest decides from where a six-digit postcode sits in an
 * address string, and does not contact the server.
 */
using Interop.Mimelio.Base;
using Interop.Mimelio.MimelioClient.Model;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace Interop.Mimelio.MimelioClient
{
    /// <summary>
    /// класс по работе с адресами
    /// </summary>
    public class MimelioAddressRequest : BaseAPI
    {
        /// <summary>
        /// Окно логов
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(MimelioAddressRequest));

        public MimelioAddressRequest() { }

        /// <summary>
        /// <param name="server">Адрес сервера API</param>
        /// <param name="token">Ключ использования API</param>
        /// <param name="proxy">Прокси-сервер</param>
        /// </summary>
        public MimelioAddressRequest(string server, string token, IWebProxy proxy = null)
            : base(server, token, proxy)
        { }

        /// <summary>
        /// Запрос модели адресной информации для заданного адреса в заданном формате
        /// </summary>
        /// <param name="searchString">Строка с адресом</param>
        /// <returns>Модель MimelioAddress</returns>
        public MimelioAddress RequestAddressModel(string searchString)
        {
            // This default model is what the caller gets when the response is empty or null, or
            // when anything in the try block throws.
            MimelioAddress mimelioAddress = new MimelioAddress();
            try
            {
                List<Dictionary<string, string>> infoDict = new List<Dictionary<string, string>>();
                // The search string goes into the query exactly as passed, with no encoding. The
                // token and version ride along as query parameters.
                string requestString = string.Format("/address/suggest?search={0}&token={1}&ver={2}", searchString, this.Token, this.Version);

                // The logged link leaves out the token and version, so the key does not reach the
                // log.
                if (log.IsDebugEnabled)
                    log.DebugFormat("Отправка запроса на поиск адреса по ссылке {0}", this.Server + string.Format("/address/suggest?search={0}", searchString));

                // The response must be a JSON array of objects whose values are all strings. Any
                // other shape makes the deserializer throw, and control falls through to the
                // catch.
                infoDict = JsonConvert.DeserializeObject<List<Dictionary<string, string>>>(this.SendRequest(Server, requestString));
                if (infoDict != null && infoDict.Count > 0)
                {
                    // Only the first suggestion is used and any further ones are dropped.
                    mimelioAddress = new MimelioAddress(infoDict[0]);
                }
                return mimelioAddress;
            }
            catch (Exception ex)
            {
                // The exception is swallowed and the default model is returned, so callers cannot
                // tell a failure from "nothing found".
                if (log.IsDebugEnabled)
                    log.Error("Произошла ошибка во время выполнения запроса по поиску адреса", ex);
                return mimelioAddress;
            }
        }

        /// <summary>
        /// возвращает строку с адресом для конвертов
        /// </summary>
        /// <param name="addressInfo">Объект данных по адресу</param>
        /// <returns>Строка с адресом</returns>
        public string GetInverseAddressForEnvelope(MimelioAddress addressInfo)
        {
            // Parts go in this order: the GetAAddress result, City, Area, Region. Empty parts are
            // skipped and ", " goes only between non-empty ones. For example, with only City "X"
            // and Region "Y" set, the result is "X, Y". addressInfo must not be null.
            StringBuilder inverseAddress = new StringBuilder();

            string aAddress = addressInfo.GetAAddress();
            if (!String.IsNullOrEmpty(aAddress))
            {
                inverseAddress.Append(aAddress);
            }

            if (!String.IsNullOrEmpty(addressInfo.City))
            {
                if (inverseAddress.Length > 0)
                {
                    inverseAddress.Append(", ");
                }
                inverseAddress.Append(addressInfo.City);
            }

            if (!String.IsNullOrEmpty(addressInfo.Area))
            {
                if (inverseAddress.Length > 0)
                {
                    inverseAddress.Append(", ");
                }
                inverseAddress.Append(addressInfo.Area);
            }

            if (!String.IsNullOrEmpty(addressInfo.Region))
            {
                if (inverseAddress.Length > 0)
                {
                    inverseAddress.Append(", ");
                }
                inverseAddress.Append(addressInfo.Region);
            }

            return inverseAddress.ToString();
        }

        #region IsCorrect

        /// <summary>
        /// Trims the address and returns the index of the first run of six digits, or -1 if there
        /// is none. For example, "123456, Town" gives 0 and "Town, 123456" gives 6. The address
        /// must not be null.
        /// </summary>
        static Int32 GetPostcodePosition(string address)
        {
            address = address.Trim();

            Regex re = new Regex(@"\d{6}");
            var result = re.Match(address);

            if (result.Length > 0)
            {
                return address.IndexOf(result.Value.ToString());
            }
            else return -1;
        }

        /// <summary>
        /// Maps the postcode position to an answer. With no postcode it returns false. With the
        /// postcode at the very start it returns setting, and with the postcode anywhere later it
        /// returns the opposite. For example, "Town, 123456" with setting true returns false.
        /// </summary>
        public static bool CheckNeedRequest(string fullAddress, bool setting)
        {
            var Format = GetPostcodePosition(fullAddress);

            if (Format == -1)
            {
                return false;
            }
            else if (Format == 0)
            {
                return setting;
            }
            else
            {
                return !setting;
            }
        }

        #endregion
    }
}
