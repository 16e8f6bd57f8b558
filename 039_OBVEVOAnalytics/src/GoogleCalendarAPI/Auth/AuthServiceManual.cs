/*
 * Obtains and keeps a Google OAuth access token for the calendar events scope. The constructor
 * creates a random state and a PKCE verifier with its SHA-256 challenge, then loads a stored token
 * from file, refreshes it and saves it again; any failure there deletes the file and leaves no
 * token. Auth runs the interactive flow: it picks a free loopback port and shows AuthFormAuto with
 * the authorization URL and that redirect address. It then exchanges the returned code, together
 * with the verifier, for a token and saves it. The expiry check, refresh and revoke act on the
 * in-memory token, and revoke also deletes the file. Web failures are rethrown as Exceptions
 * carrying Google's response body.
 */
using AuthErrorModels;
using Core.Errors;
using OBVEVO.Common;
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Auth
{
    internal sealed class AuthServiceManual
    {
        #region константы

        const string ClientID = "YOUR_CLIENT_ID.apps.googleusercontent.com";
        const string ClientSecret = "YOUR_CLIENT_SECRET";
        /// <summary>
        /// S256 tells Google that codeChallenge is the SHA-256 hash of codeVerifier rather than the
        /// verifier itself.
        /// </summary>
        const string CodeChallengeMethod = "S256";
        const string AuthUrl = "https://accounts.google.com/o/oauth2/v2/auth";
        const string TokenUrl = "https://www.googleapis.com/oauth2/v4/token";

        #endregion //константы

        /// <summary>
        /// State, verifier and challenge are fixed for the life of the instance, so every Auth call
        /// on the same object reuses them.
        /// </summary>
        readonly string state;
        readonly string codeVerifier;
        readonly string codeChallenge;

        readonly JavaScriptSerializer serializer;

        readonly string accessCodeFilePath;
        /// <summary>
        /// Null means no token; AccessTokenIsExpired, RefreshAccessToken and RevokeAccessToken
        /// dereference it, so callers check AccessTokenExists first.
        /// </summary>
        AccessToken accessToken = null;
        
        #region конструкторы

        public AuthServiceManual(string accessTokenFilePath)
        {
            serializer = new JavaScriptSerializer();
            this.accessCodeFilePath = accessTokenFilePath;
            // 32 random bytes encode to 44 Base64 characters ending in one '=', which leaves 43
            // characters once the padding is removed.
            state = RandomDataBase64url(32);
            codeVerifier = RandomDataBase64url(32);
            // The 32-byte SHA-256 hash also becomes 43 base64url characters.
            codeChallenge = Base64urlencodeNoPadding(Sha256(codeVerifier));
            // Loading may contact Google to refresh the token, so construction can block on the
            // network.
            ReadAccessToken();
        }

        #endregion //конструкторы
        #region вспомогательные методы

        #region проверки отзыва и актуальности токена доступа

        public AccessToken AccessToken { get { return accessToken; } }

        public bool AccessTokenExists()
        {
            return accessToken != null;
        }

        /// <summary>
        /// Expiry is created plus expires_in seconds, for example created at 10:00 with expires_in
        /// 3600 expires at 11:00; both sides are converted to UTC, so the local offset does not
        /// change the result.
        /// </summary>
        public bool AccessTokenIsExpired()
        {
            DateTime expiresDT = accessToken.created.AddSeconds(accessToken.expires_in);
            DateTime timeNow = DateTime.Now.ToUniversalTime();
            return expiresDT.ToUniversalTime() < timeNow;
        }

        /// <summary>
        /// Any WebException from the revoke call is ignored, so the in-memory token and the file
        /// are cleared whatever the server answers.
        /// </summary>
        public void RevokeAccessToken()
        {
            var postContent = new StringBuilder();
            postContent.Append("https://accounts.google.com/o/oauth2/revoke");
            postContent.AppendFormat("?token={0}", accessToken.access_token);

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(postContent.ToString());
            request.Method = "GET";
            request.ContentType = "application/x-www-form-urlencoded";

            try
            {
                using (WebResponse response = request.GetResponse()) { }
            }
            catch (WebException)
            { }
            accessToken = null;
            DeleteAccessToken();
        }

        /// <summary>
        /// Only access_token and expires_in are taken from the response; the stored refresh_token
        /// is kept, and created is reset so the expiry window starts over.
        /// </summary>
        public void RefreshAccessToken()
        {
            // обновление просроченного токена доступа
            string postContent = string.Format("client_id={0}&client_secret={1}&refresh_token={2}&grant_type=refresh_token",
                ClientID,
                ClientSecret,
                accessToken.refresh_token);

            var request = (HttpWebRequest)WebRequest.Create("https://www.googleapis.com/oauth2/v4/token");
            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded";
            request.AllowWriteStreamBuffering = true;

            byte[] postBytes = Encoding.UTF8.GetBytes(postContent);

            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(postBytes, 0, postBytes.Length);
                stream.Flush();
                stream.Close();
            }

            try
            {
                using (WebResponse response = request.GetResponse())
                {
                    using (StreamReader sr = new StreamReader(response.GetResponseStream()))
                    {
                        string responseText = sr.ReadToEnd();
                        AccessToken refreshedAccessToken = serializer.Deserialize<AccessToken>(responseText);
                        accessToken.access_token = refreshedAccessToken.access_token;
                        accessToken.expires_in = refreshedAccessToken.expires_in;
                        accessToken.created = DateTime.Now;
                    }
                }
            }
            catch (WebException ex)
            {
                // ProceedWebException always throws, so a failed refresh leaves the token
                // unchanged and reaches the caller as an Exception.
                ProceedWebException(ex, "Не удалось обновить токен доступа. Ответ Google");
            }
        }

        #endregion //проверки отзыва и актуальности токена доступа

        #region работа с локальным хранилищем токена
        
        /// <summary>
        /// A missing directory is created and a missing file just leaves no token. An unreadable
        /// file is deleted, and a loaded token is refreshed at once and saved, even if it has not
        /// expired; a failed refresh or save also deletes the file, so the user has to run Auth
        /// again.
        /// </summary>
        void ReadAccessToken()
        {
            // получение кода доступа, если он сохранен
            var dir = Path.GetDirectoryName(accessCodeFilePath);
            if(!Directory.Exists(dir))
            {
                Directory.CreateDirectory(dir);
                return;
            }
            if (!File.Exists(accessCodeFilePath))
                return;
            try
            {
                using (StreamReader sr = new StreamReader(accessCodeFilePath))
                {
                    string response = Util.DecriptString(sr.ReadToEnd());
                    accessToken = serializer.Deserialize<AccessToken>(response);
                }
            }
            catch (Exception)
            {
                DeleteAccessToken();
                accessToken = null;
                return;
            }
            try
            {
                RefreshAccessToken();
                SaveAccessToken();
            }
            catch (Exception)
            {
                DeleteAccessToken();
                accessToken = null;
            }
        }

        /// <summary>
        /// The JSON is passed through Util.EncriptString before writing, and ReadAccessToken
        /// reverses it with Util.DecriptString, so the two calls have to stay paired.
        /// </summary>
        void SaveAccessToken()
        {
            // сериализация и кэширование токена доступа для быстрой авторизации следующий раз 
            var data = serializer.Serialize(accessToken);
            
            if (File.Exists(accessCodeFilePath))
                File.Delete(accessCodeFilePath);
            var crData = Util.EncriptString(data);
            using (StreamWriter sw = new StreamWriter(accessCodeFilePath))
                sw.Write(crData);
        }

        void DeleteAccessToken()
        {
            // удаление файла, хранящего закодированный токен
            if (File.Exists(accessCodeFilePath))
                File.Delete(accessCodeFilePath);
        }

        #endregion //работа с локальным хранилищем токена
        #region запуск процесса прохождения авторизации

        /// <summary>
        /// Any dialog result other than OK, including Escape or the Close button, becomes an
        /// OperationCanceledException.
        /// </summary>
        AuthorizationCode RunBrowserServer()
        {
            // запуск браузера со ссылкой авторизации
            int authPort = GetAvailableTcpPortNumber();
            var serverAddress = string.Format("http://{0}:{1}/ga/", IPAddress.Loopback, authPort);
            // The redirect address is appended unescaped; AuthFormAuto reads it back out of this
            // query string.
            using (var authForm = new AuthFormAuto(string.Format("{0}&redirect_uri={1}",
                GetGoogleAuthUrl(),
                serverAddress)))
            {
                if (authForm.ShowDialog() == DialogResult.OK)
                    return new AuthorizationCode() { Code = authForm.UserCode, RedirectURI = serverAddress };
                else
                    throw new OperationCanceledException("Отмена привязки к Google календарю.");
            }
        }

        /// <summary>
        /// Port 0 asks the operating system for a free port; the listener is stopped straight away,
        /// so the port is free but not held until HttpListener binds it.
        /// </summary>
        int GetAvailableTcpPortNumber()
        {
            // узнать в ОС доступный TCP порт
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>
        /// The state and code challenge placed here are the values checked later by AuthServiceAuto
        /// and by the token exchange.
        /// </summary>
        string GetGoogleAuthUrl()
        {
            string scope = "https://www.googleapis.com/auth/calendar.events"; // область действия
            var uri = new StringBuilder();
            uri.Append("https://accounts.google.com/o/oauth2/v2/auth");
            uri.Append("?response_type=code");
            uri.AppendFormat("&client_id={0}", ClientID);
            uri.AppendFormat("&scope={0}", Uri.EscapeDataString(scope));
            uri.AppendFormat("&code_challenge={0}", codeChallenge);
            uri.AppendFormat("&code_challenge_method={0}", CodeChallengeMethod);
            uri.AppendFormat("&state={0}", state);
            uri.Append("&ack_oob_shutdown=2022-10-03");
            return uri.ToString();
        }

        #endregion //запуск процесса прохождения авторизации
        #region обмен кода авторизации - на токен доступа

        /// <summary>
        /// The verifier sent here has to match the challenge in the authorization link, so the
        /// exchange only works with the same instance that built that link.
        /// </summary>
        AccessToken ExchangeCodeForAccessToken(string code, string redirectUri)
        {
            string url = "https://www.googleapis.com/oauth2/v4/token";
            string postContent = string.Format("code={0}&redirect_uri={1}&client_id={2}&code_verifier={3}&client_secret={4}&scope=&grant_type=authorization_code", new object[] { code, Uri.EscapeDataString(redirectUri), ClientID, codeVerifier, ClientSecret });
            
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded";
            request.Accept = "Accept=text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8";
            // ASCII is enough because every field is ASCII, the redirect address being escaped
            // with Uri.EscapeDataString.
            byte[] postBytes = Encoding.ASCII.GetBytes(postContent);
            request.ContentLength = postBytes.Length;

            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(postBytes, 0, postBytes.Length);
                stream.Close();
            }

            try
            {
                using (WebResponse response = request.GetResponse())
                {
                    using (StreamReader sr = new StreamReader(response.GetResponseStream()))
                    {
                        string responseText = sr.ReadToEnd();
                        accessToken = serializer.Deserialize<AccessToken>(responseText);
                        // created is set locally because AccessTokenIsExpired measures expires_in
                        // from this time.
                        accessToken.created = DateTime.Now;
                        return accessToken;
                    }
                }
            }
            catch (WebException ex)
            {
                ProceedWebException(ex, "Произошла ошибка во время авторизации в Google");
                throw;
            }
        }

        /// <summary>
        /// Always throws: for an HTTP error status the server's response body is put into the
        /// message, otherwise the WebException text is used, and the original exception is kept as
        /// InnerException.
        /// </summary>
        void ProceedWebException(WebException ex, string prefixMsg)
        {
            if (ex.Status == WebExceptionStatus.ProtocolError)
            {
                var response = ex.Response as HttpWebResponse;
                if (response != null)
                {
                    string errorResponse = string.Empty;
                    using (StreamReader sr = new StreamReader(response.GetResponseStream()))
                        errorResponse = sr.ReadToEnd();
                    throw new Exception(string.Format("{0}: {1}", prefixMsg, errorResponse), ex);
                }
                else
                    throw new Exception(string.Format("{0}: {1}", prefixMsg, ex.Message), ex);
            }
            else
                throw new Exception(string.Format("{0}: {1}", prefixMsg, ex.Message), ex);
        }
        #endregion //обмен кода авторизации - на токен доступа
        #region PKCE (Позволяет избежать отправки clientSecret в запросе на авторизацию)
        // https://developers.google.com/identity/protocols/OAuth2InstalledApp
        // https://tools.ietf.org/html/rfc7636#section-4 

        string RandomDataBase64url(uint length)
        {
            // Uses a cryptographic random generator, so state and verifier cannot be predicted
            // from earlier values.
            RNGCryptoServiceProvider crypto = new RNGCryptoServiceProvider();
            byte[] bytes = new byte[length];
            crypto.GetBytes(bytes);
            return Base64urlencodeNoPadding(bytes);
        }

        byte[] Sha256(string inputStirng)
        {
            // ASCII encoding is enough because the verifier contains only base64url characters.
            byte[] bytes = Encoding.ASCII.GetBytes(inputStirng);
            SHA256Managed sha256 = new SHA256Managed();
            return sha256.ComputeHash(bytes);
        }

        string Base64urlencodeNoPadding(byte[] arg)
        {
            string s = Convert.ToBase64String(arg);
            // Make it URL safe
            s = s.Replace("+", "-").Replace("/", "_").Replace("=", "");
            return s;
        }
        #endregion //PKCE
        #endregion //вспомогательные методы
        #region основные методы

        /// <summary>
        /// Throws OperationCanceledException if the dialog is cancelled; the token is stored and
        /// saved only after a successful exchange, so a failure leaves the previous state and file
        /// untouched.
        /// </summary>
        public void Auth()
        {
            var accessCode = RunBrowserServer(); // получение кода, с которым можно получить токен доступа
            var redirectUri = accessCode.RedirectURI;
            var code = accessCode.Code;
            accessToken = ExchangeCodeForAccessToken(code, redirectUri);
            SaveAccessToken();
        }
        #endregion //основные методы  
    }
}
