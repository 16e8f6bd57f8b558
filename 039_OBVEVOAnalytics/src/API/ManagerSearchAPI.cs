/*
 * Looks up managers by full name on a remote server. Search builds a URL from the token and the
 * encoded name, reads the reply through the inherited GetResponse, and parses it with a
 * DataContractJsonSerializer into a typed response. Token and Server fall back to built-in
 * defaults when they are empty, and the last requested URL is kept in CurrentRequestText.
 */
using log4net;
using OBVEVO.Analytics.Serialization;
using OBVEVO.Common;
using System;
using System.IO;
using System.Runtime.Serialization.Json;

namespace OBVEVO.Analytics.API
{
    public sealed class ManagerSearchAPI : BaseAPI
    {
        #region Consts
        ILog log = LogManager.GetLogger(typeof(ManagerSearchAPI));

        #endregion
        #region Fields
        string token = string.Empty;
        string server = string.Empty;
        #endregion
        #region Properties

        /// <summary>
        /// The default is written into the field when read, so setting null or empty makes the next
        /// read return the default again.
        /// </summary>
        public string Token { get { if(string.IsNullOrEmpty(token)) token = "YOUR_AUTH_TOKEN"; return token; } set { token = value; } }
        public string Server { get { if(string.IsNullOrEmpty(server)) server = "https://mimelio.ru"; return server; } set { server = value; } }
        #endregion
        #region Static Properties

        private static ManagerSearchAPI _instance;
        public static ManagerSearchAPI Instance
        {
            get
            {
                if(_instance == null)
                {
                    _instance = new ManagerSearchAPI();
                }
                return _instance;
            }
        }
        #endregion
        #region Methods
        public MimelioServerResponse<MimelioManager> Search(string searchString)
        {
            string url = string.Format("{0}/manager?auth_token={1}&fio={2}", Server, Token, Forms.Browser.GetInHtmlSpecial(searchString));
            try
            {
                var strResult = GetResponse(url);
                // Set only after GetResponse returns, so a failed request leaves the previous URL
                // in place.
                CurrentRequestText = url;
                // The reply is trimmed and UTF-8 encoded into a stream, which is what
                // DataContractJsonSerializer reads.
                MemoryStream stream1 = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(strResult.Trim()));
                var serializer = new DataContractJsonSerializer(typeof(MimelioServerResponse<MimelioManager>));
                return serializer.ReadObject(stream1) as MimelioServerResponse<MimelioManager>;

            }
            catch(Exception ex)
            {
                log.ErrorFormat("Ошибка при получении списка АУ: {0}", ex.Message);
                // Failure reaches the caller as an exception whose inner exception is the
                // original, rather than through OnError.
                throw new Exception("Ошибка при получении списка АУ", ex);
            }
        }
        #endregion

        #region CurrentRequestText
        private string _currentRequestText;
        public string CurrentRequestText { get => _currentRequestText; set => _currentRequestText = value; }
        #endregion
    }
}
