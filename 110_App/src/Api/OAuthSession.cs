/*
 * Runs an authorization-code flow with PKCE and keeps its token on disk. The constructor creates a
 * random state, a code verifier and its SHA-256 challenge, then loads any saved token from an
 * encrypted file and refreshes it at once. When no usable token exists, Authorize shows an
 * AuthorizationForm with a loopback redirect URI, exchanges the returned code and the verifier for
 * a token, and saves it. The token field is the shared state: RefreshToken updates it in place,
 * while RevokeToken and failed loads clear both the field and the file. ThrowWebError turns
 * network failures into plain Exceptions.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using App.Resources;
using OBVEVO.Analytics.GoogleCalendarAPI.Models;

namespace Api
{
    internal sealed class OAuthSession
    {
        /// <summary>
        /// Random value created once per session and sent with the authorization URL; it is created
        /// but never compared with anything here.
        /// </summary>
        private readonly string state;
        /// <summary>
        /// Secret half of the PKCE pair; only ExchangeCode sends it, so it must be the same
        /// instance whose challenge went into the authorization URL.
        /// </summary>
        private readonly string codeVerifier;
        /// <summary>
        /// Derived from codeVerifier and sent in the authorization URL; both are fixed for the life
        /// of this object.
        /// </summary>
        private readonly string codeChallenge;
        private readonly JavaScriptSerializer serializer;
        private readonly string tokenFilePath;

        /// <summary>
        /// Null when no token is held. IsExpired, RefreshToken and RevokeToken dereference it
        /// without checking, so callers must check HasToken first.
        /// </summary>
        private AccessToken token;

        public OAuthSession(string tokenFilePath)
        {
            serializer = new JavaScriptSerializer();
            this.tokenFilePath = tokenFilePath;
            state = CreateRandomString(32U);
            codeVerifier = CreateRandomString(32U);
            codeChallenge = ToBase64Url(ComputeSha256(codeVerifier));
            // Runs last because it may call RefreshToken, which needs the serializer and
            // tokenFilePath assigned above.
            LoadToken();
        }

        public AccessToken Token()
        {
            return token;
        }

        public bool HasToken()
        {
            return token != null;
        }

        public bool IsExpired()
        {
            // Expiry is the creation time plus expires_in seconds. For example, created at
            // 10:00:00 with expires_in 3600 gives 11:00:00, and the token counts as expired only
            // once the current time is past that.
            DateTime dateTime = token.created.ToUniversalTime().AddSeconds((double)token.expires_in);
            {
                DateTime now = DateTime.Now.ToUniversalTime();
                return dateTime < now;
            }
        }

        /// <summary>
        /// Sends a revocation request carrying the access token, then forgets the token locally
        /// whatever the server answered.
        /// </summary>
        public void RevokeToken()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.Cj());
            stringBuilder.AppendFormat(StringTable.CK(), token.access_token);
            var httpWebRequest = (HttpWebRequest)WebRequest.Create(stringBuilder.ToString());
            httpWebRequest.Method = StringTable.aV();
            httpWebRequest.ContentType = StringTable.Z();
            // A WebException is swallowed, so a failed revocation still clears the local token.
            // Other exceptions escape before the clearing runs.
            try
            {
                using (httpWebRequest.GetResponse())
                {
                }
            }
            catch (WebException)
            {
            }
            token = null;
            DeleteTokenFile();
        }

        /// <summary>
        /// Trades the stored refresh token for a new access token and updates the existing token
        /// object in place.
        /// </summary>
        public void RefreshToken()
        {
            string text = string.Format(StringTable.Ck(), StringTable.CL(), StringTable.Cl(), token.refresh_token);
            var httpWebRequest = (HttpWebRequest)WebRequest.Create(StringTable.CM());
            httpWebRequest.Method = StringTable.aK();
            httpWebRequest.ContentType = StringTable.Z();
            httpWebRequest.AllowWriteStreamBuffering = true;
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            // The request body is written outside the try below, so a WebException raised while
            // sending it propagates unwrapped.
            using (Stream requestStream = httpWebRequest.GetRequestStream())
            {
                requestStream.Write(bytes, 0, bytes.Length);
                requestStream.Flush();
                requestStream.Close();
            }
            try
            {
                using (WebResponse response = httpWebRequest.GetResponse())
                {
                    using (var streamReader = new StreamReader(response.GetResponseStream()))
                    {
                        string text2 = streamReader.ReadToEnd();
                        AccessToken accessToken = serializer.Deserialize<AccessToken>(text2);
                        // Only the access token and its lifetime are copied, so the refresh token
                        // from the saved token stays in use.
                        token.access_token = accessToken.access_token;
                        token.expires_in = accessToken.expires_in;
                        // Resetting created restarts the expiry clock that IsExpired measures
                        // from.
                        token.created = DateTime.Now;
                    }
                }
            }
            catch (WebException ex)
            {
                // ThrowWebError always throws, so control never continues past the catch.
                ThrowWebError(ex, StringTable.Cm());
            }
        }

        /// <summary>
        /// Throws OperationCanceledException if the user closes the form without OK, and in that
        /// case nothing is saved.
        /// </summary>
        public void Authorize()
        {
            ExchangeCodeInfo exchangeCodeInfo = RequestAuthorizationCode();
            string code = exchangeCodeInfo.Code;
            string redirectURI = exchangeCodeInfo.RedirectURI;
            token = ExchangeCode(code, redirectURI);
            SaveToken();
        }

        /// <summary>
        /// Fills token from the encrypted file if one exists and is readable, and otherwise leaves
        /// it null.
        /// </summary>
        private void LoadToken()
        {
            string directoryName = Path.GetDirectoryName(tokenFilePath);
            // A missing directory is created, and the method returns at once because no token file
            // can exist inside it yet.
            if (!Directory.Exists(directoryName))
            {
                Directory.CreateDirectory(directoryName);
                return;
            }
            if (!File.Exists(tokenFilePath))
            {
                return;
            }
            try
            {
                using (var streamReader = new StreamReader(tokenFilePath))
                {
                    string text = AmaCore.CommonHelpers.DecryptText(streamReader.ReadToEnd());
                    token = serializer.Deserialize<AccessToken>(text);
                }
            }
            catch (Exception)
            {
                DeleteTokenFile();
                token = null;
                return;
            }
            // Every loaded token is refreshed straight away, whatever its age. If the refresh
            // fails, the token and file are discarded, leaving HasToken false so that Authorize is
            // needed.
            try
            {
                RefreshToken();
                SaveToken();
            }
            catch (Exception)
            {
                DeleteTokenFile();
                token = null;
            }
        }

        /// <summary>
        /// Writes the current token as JSON, encrypted through AmaCore.CommonHelpers.EncryptText,
        /// replacing any existing file. LoadToken reverses this with DecryptText.
        /// </summary>
        private void SaveToken()
        {
            string value = serializer.Serialize(token);
            if (File.Exists(tokenFilePath))
            {
                File.Delete(tokenFilePath);
            }
            string value2 = AmaCore.CommonHelpers.EncryptText(value);
            using (var streamWriter = new StreamWriter(tokenFilePath))
            {
                streamWriter.Write(value2);
            }
        }

        private void DeleteTokenFile()
        {
            if (File.Exists(tokenFilePath))
            {
                File.Delete(tokenFilePath);
            }
        }

        /// <summary>
        /// Builds a loopback redirect URI on a free port and shows the authorization form. It
        /// returns the code the form collected together with that exact URI, because ExchangeCode
        /// must send the same redirect URI.
        /// </summary>
        private ExchangeCodeInfo RequestAuthorizationCode()
        {
            int num = GetFreePort();
            string text = string.Format(StringTable.CN(), IPAddress.Loopback, num);
            using (var form = new AuthorizationForm(string.Format(StringTable.Cn(), BuildAuthorizationUrl(), text)))
            {
                if (form.ShowDialog() == DialogResult.OK)
                {
                    return new ExchangeCodeInfo
                    {
                        Code = form.GetAuthCode(),
                        RedirectURI = text
                    };
                }
                throw new OperationCanceledException(StringTable.CO());
            }
        }

        /// <summary>
        /// Binding to port 0 lets the operating system pick an unused loopback port. The listener
        /// is stopped at once, so only the number is kept.
        /// </summary>
        private int GetFreePort()
        {
            TcpListener tcpListener = new TcpListener(IPAddress.Loopback, 0);
            tcpListener.Start();
            int port = ((IPEndPoint)tcpListener.LocalEndpoint).Port;
            tcpListener.Stop();
            return port;
        }

        /// <summary>
        /// Assembles the authorization URL from string-table pieces. The values added are the
        /// client identifier, the escaped value from StringTable.Co(), codeChallenge, a fixed value
        /// from StringTable.CS() and state.
        /// </summary>
        private string BuildAuthorizationUrl()
        {
            string text = StringTable.Co();
            var stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.CP());
            stringBuilder.Append(StringTable.Cp());
            stringBuilder.AppendFormat(StringTable.CQ(), StringTable.CL());
            stringBuilder.AppendFormat(StringTable.Cq(), Uri.EscapeDataString(text));
            stringBuilder.AppendFormat(StringTable.CR(), codeChallenge);
            stringBuilder.AppendFormat(StringTable.Cr(), StringTable.CS());
            stringBuilder.AppendFormat(StringTable.Cs(), state);
            stringBuilder.Append(StringTable.CT());
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Posts the code, redirect URI, client values and codeVerifier as the request body. It
        /// both stores the parsed token in the field and returns it, stamping created with the
        /// local time.
        /// </summary>
        private AccessToken ExchangeCode(string code, string redirectUri)
        {
            string text = StringTable.CM();
            string text2 = string.Format(StringTable.Ct(), code, Uri.EscapeDataString(redirectUri), StringTable.CL(), codeVerifier, StringTable.Cl());
            var httpWebRequest = (HttpWebRequest)WebRequest.Create(text);
            httpWebRequest.Method = StringTable.aK();
            httpWebRequest.ContentType = StringTable.Z();
            httpWebRequest.Accept = StringTable.CU();
            // ContentLength is set from the encoded bytes before the stream is opened, which
            // HttpWebRequest requires when the length is given.
            byte[] bytes = Encoding.ASCII.GetBytes(text2);
            httpWebRequest.ContentLength = bytes.Length;
            using (Stream requestStream = httpWebRequest.GetRequestStream())
            {
                requestStream.Write(bytes, 0, bytes.Length);
                requestStream.Close();
            }
            try
            {
                using (WebResponse response = httpWebRequest.GetResponse())
                {
                    using (var streamReader = new StreamReader(response.GetResponseStream()))
                    {
                        string text3 = streamReader.ReadToEnd();
                        token = serializer.Deserialize<AccessToken>(text3);
                        token.created = DateTime.Now;
                        return token;
                    }
                }
            }
            catch (WebException ex)
            {
                ThrowWebError(ex, StringTable.Cu());
                // ThrowWebError always throws, so this rethrow is never reached; it only gives the
                // catch block an exit the language accepts for a method that must return a value.
                throw;
            }
        }

        /// <summary>
        /// Always throws a new Exception that wraps the original. For an HTTP protocol error with a
        /// response, the message includes the response body; otherwise it includes the original
        /// message.
        /// </summary>
        private void ThrowWebError(WebException exception, string context)
        {
            if (exception.Status == WebExceptionStatus.ProtocolError)
            {
                var httpWebResponse = exception.Response as HttpWebResponse;
                if (httpWebResponse != null)
                {
                    string responseText = string.Empty;
                    using (var streamReader = new StreamReader(httpWebResponse.GetResponseStream()))
                    {
                        responseText = streamReader.ReadToEnd();
                    }
                    throw new Exception(string.Format(StringTable.CV(), context, responseText), exception);
                }
                throw new Exception(string.Format(StringTable.CV(), context, exception.Message), exception);
            }
            throw new Exception(string.Format(StringTable.CV(), context, exception.Message), exception);
        }

        /// <summary>
        /// Returns the given number of cryptographically random bytes in the encoding of
        /// ToBase64Url. Thirty-two bytes give a 44-character Base64 string before the replacements
        /// are applied.
        /// </summary>
        private string CreateRandomString(uint length)
        {
            var rngcryptoServiceProvider = new RNGCryptoServiceProvider();
            var array = new byte[length];
            rngcryptoServiceProvider.GetBytes(array);
            return ToBase64Url(array);
        }

        /// <summary>
        /// The verifier comes from Base64 output, so ASCII encoding represents it exactly; the
        /// result is always 32 bytes.
        /// </summary>
        private byte[] ComputeSha256(string text)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(text);
            var sha256Managed = new SHA256Managed();
            return sha256Managed.ComputeHash(bytes);
        }

        /// <summary>
        /// Standard Base64 followed by three string replacements taken from the string table,
        /// applied in this order.
        /// </summary>
        private string ToBase64Url(byte[] data)
        {
            return Convert.ToBase64String(data).Replace(StringTable.Cv(), StringTable.CW()).Replace(StringTable.Cw(), StringTable.x())
                .Replace(StringTable.CX(), StringTable.ao());
        }
    }
}
