/*
 * Sends lookup queries and manages service credentials kept in a database. TokenApiClient builds a
 * GET URL from escaped query arguments, optionally adds a token header, and throws when the reply
 * is not OK. AuthStore reads a stored identity or a manager record for a transfer id through a
 * caller-supplied database connection. It decrypts the stored secret and authenticates a Client
 * with one or the other. Its Try methods turn failures into false and judge success by whether the
 * client ended up with an access token. Subscribers to the update event hear about each identity
 * applied from storage, just before the client authenticates with it.
 */
using System;
using System.Net;
using System.IO;
using System.Text;

using log4net;

using gartaro.datamart;
using App.Bridge;
using App.Calendar2;
using App.Resources;

namespace App.Clients {
    public class TokenApiClient : HttpClientBase, IDebtorNotifier {
        public String AuthToken;

        protected override String GetClientName() {
            return StringTable.dsd();
        }

        /// <summary>
        /// The optional api_key is passed unchanged to HttpClientBase.
        /// </summary>
        public TokenApiClient(String api_key = null) : base(api_key) {
        }

        /// <summary>
        /// Builds the URL in a fixed order. The ОГРН argument is always appended, with null sent as
        /// an empty value, while the other five are appended only when non-empty. Every value is
        /// escaped with Uri.EscapeDataString.
        /// </summary>
        public void SendQuery(
            String банкнбкФамилияИОтветственного,
            String банкнбкИмяИОтветственного,
            String банкнбкОтчествоИОтветственного,
            String банкнбкНомерИН,
            String банкнбкНомерОГРН,
            String банкнбкДополнительно) {
            StringBuilder сообщениеОРезультатахПроверки = new StringBuilder();
            сообщениеОРезультатахПроверки.Append(baseUrl)
                .Append(StringTable.dsE()).Append(Uri.EscapeDataString(банкнбкНомерОГРН ?? String.Empty));
            if (!string.IsNullOrEmpty(банкнбкНомерИН)) {
                сообщениеОРезультатахПроверки.Append(StringTable.dse()).Append(Uri.EscapeDataString(банкнбкНомерИН));
            }
            if (!string.IsNullOrEmpty(банкнбкОтчествоИОтветственного)) {
                сообщениеОРезультатахПроверки.Append(StringTable.dsF()).Append(Uri.EscapeDataString(банкнбкОтчествоИОтветственного));
            }
            if (!string.IsNullOrEmpty(банкнбкИмяИОтветственного)) {
                сообщениеОРезультатахПроверки.Append(StringTable.dsf()).Append(Uri.EscapeDataString(банкнбкИмяИОтветственного));
            }
            if (!string.IsNullOrEmpty(банкнбкФамилияИОтветственного)) {
                сообщениеОРезультатахПроверки.Append(StringTable.dsG()).Append(Uri.EscapeDataString(банкнбкФамилияИОтветственного));
            }
            if (!string.IsNullOrEmpty(банкнбкДополнительно)) {
                сообщениеОРезультатахПроверки.Append(StringTable.dsg()).Append(Uri.EscapeDataString(банкнбкДополнительно));
            }

            String request = сообщениеОРезультатахПроверки.ToString();

            // Must run before Get so the header configurator is set for this request. When
            // AuthToken is empty it leaves headerConfigurator as it was.
            this.ПодготовитьСообщение();
            HttpStatusCode http_status_code;
            String response_text = this.Get(request, out http_status_code);
            // The reply body is only used for the error check. A successful call returns nothing.
            this.ThrowIfNotOk(request, http_status_code, response_text);
        }

        /// <summary>
        /// Forwards a1 to a6 positionally, so their order must match the order of SendQuery's
        /// parameters.
        /// </summary>
        void IDebtorNotifier.NotifyDebtor(String a1, String a2, String a3, String a4, String a5, String a6) {
            this.SendQuery(a1, a2, a3, a4, a5, a6);
        }


        private void ПодготовитьСообщение() {
            if (!string.IsNullOrEmpty(AuthToken)) {
                headerConfigurator = WebHeaderCollectionАвторизацияBasic;
            }
        }

        private static ILog log = LogManager.GetLogger(typeof(TokenApiClient));

        /// <summary>
        /// Adds one header, whose name comes from StringTable, with AuthToken sent unchanged as the
        /// value.
        /// </summary>
        private void WebHeaderCollectionАвторизацияBasic(WebHeaderCollection headers) {
            headers.Add(StringTable.dsH(), AuthToken);
        }
    }
}

namespace App.Calendar2 {
    public sealed class AuthStore {
        private const String scheme_client = "cst:_";
        private const String scheme_manager = "mng:_";
        /// <summary>
        /// Owned by the caller. AuthStore never opens, closes or disposes it, so it must be usable
        /// before any query method runs.
        /// </summary>
        private readonly System.Data.IDbConnection departmentConnection;

        /// <summary>
        /// Raised with (id, kind) each time a stored identity is applied to a client.
        /// </summary>
        private event Action<String, String> RedirectEvent;

        public void SubscribeUpdated(Action<String, String> handler) {
            RedirectEvent += handler;
        }

        public void UnsubscribeUpdated(Action<String, String> handler) {
            RedirectEvent -= handler;
        }

        public AuthStore(System.Data.IDbConnection connection) {
            departmentConnection = connection;
        }

        /// <summary>
        /// Returns false for a null client or any exception, logging the exception. Otherwise it
        /// returns true only if the client now has a non-empty access_token.
        /// </summary>
        public Boolean TryRegisterClient(
            Client клиент, Guid идентификаторПередачи, String userAgent,
            String requestDomain, Boolean clientAuth) {
            if (клиент == null) {
                return false;
            }

            try {
                this.SyncOrUpload(
                    клиент, идентификаторПередачи, userAgent, requestDomain, clientAuth);

                return this.ИнициализацияКлиентаПройденаУспешно(клиент);
            } catch (Exception ex) {
                log.Error(StringTable.bdd(), ex);
                return false;
            }
        }

        public Boolean TrySyncIdentity(Client client,
            Guid pPobisTransferId) {
            if (client == null) {
                return false;
            }
            try {
                this.SyncIdentity(client, pPobisTransferId);
                return this.ИнициализацияКлиентаПройденаУспешно(client);
            } catch (Exception ex) {
                log.Error(StringTable.bdE(), ex);
                return false;
            }
        }

        /// <summary>
        /// WebException and Client.Exception return false without logging here, because UploadAuth
        /// has already logged them at Debug level. Any other exception is logged as an error.
        /// </summary>
        public Boolean TryUploadAuth(Client клиент,
            Guid идентификаторПередачи, String userAgent, String requestDomain, Boolean clientAuth) {
            if (клиент == null) {
                return false;
            }

            try {
                this.UploadAuth(
                    клиент, идентификаторПередачи, userAgent, requestDomain, clientAuth);
                return this.ИнициализацияКлиентаПройденаУспешно(клиент);
            } catch (WebException) {
                return false;
            } catch (Client.Exception) {
                return false;
            } catch (Exception ex) {
                log.Error(StringTable.bde(), ex);
                return false;
            }
        }

        /// <summary>
        /// Always authenticates with manager data, unlike TryUploadAuth, which can skip it. The log
        /// message text is the same one TryUploadAuth uses.
        /// </summary>
        public Boolean TryAssignAuth(
            Client client, Guid pPobisTransferId, String userAgent, String requestDomain) {
            if (client == null) {
                return false;
            }
            try {
                this.AssignAuth(client, pPobisTransferId, userAgent, requestDomain);
                return this.ИнициализацияКлиентаПройденаУспешно(client);
            } catch (Exception ex) {
                log.Error(StringTable.bde(), ex);
                return false;
            }
        }

        /// <summary>
        /// Uses stored credentials only when Id, Secret and Kind are all non-empty. With no stored
        /// row, or an incomplete one, it falls back to UploadAuth.
        /// </summary>
        public void SyncOrUpload(
            Client client, Guid transferId, String userAgent, String requestDomain, Boolean clientAuth) {
            AuthIdentity identity = this.ЗагрузитьУчетныеДанные(transferId);
            if (!String.IsNullOrEmpty(identity.Id) && !String.IsNullOrEmpty(identity.Secret) &&
                !String.IsNullOrEmpty(identity.Kind)) {
                this.ПрименитьУчетныеДанные(client, identity);
                return;
            }
            this.UploadAuth(client, transferId, userAgent, requestDomain, clientAuth);
        }

        /// <summary>
        /// Applies whatever was loaded, without the completeness check. With no rows, Auth receives
        /// three nulls.
        /// </summary>
        public void SyncIdentity(Client client, Guid transferId) {
            AuthIdentity identity = this.ЗагрузитьУчетныеДанные(transferId);
            this.ПрименитьУчетныеДанные(client, identity);
        }

        /// <summary>
        /// When clientAuth is true, the manager argument is null. Otherwise it is loaded from the
        /// database and is never null, because the loader returns an empty object when it finds no
        /// rows.
        /// </summary>
        public void UploadAuth(
            Client clientФСГРСДеятельностиВЕС,
            Guid pobisTransferId, String userAgent, String requestDomain, Boolean clientAuth) {
            if (clientФСГРСДеятельностиВЕС == null) {
                throw new ArgumentNullException(StringTable.bdF());
            }
            Client.Manager_for_auth manager_for_auth = null;
            if (!clientAuth) {
                manager_for_auth = this.ВыполнитьКлиентскуюЗащитуВЕФРСБ(pobisTransferId);
            }
            try {
                clientФСГРСДеятельностиВЕС.Auth(userAgent, requestDomain, manager_for_auth, null);
            } catch (Client.Exception exception) {
                String responseBodyError = string.Format(
                    StringTable.bdf(),
                    !string.IsNullOrEmpty(exception.response_body) ? exception.response_body : StringTable.ao());
                String errorMessage = string.Format(StringTable.bdG(),
                    ClientParamsAndResponseLogString(userAgent, requestDomain, String.Empty, manager_for_auth),
                    responseBodyError);
                log.Debug(errorMessage, exception);

                throw;
            } catch (WebException webException) {
                String errorText = String.Empty;
                if (null != webException.Response) {
                    errorText = webException.Response.ResponseUri.ToString();
                }
                String fullErrorMessage = string.Format(
                    StringTable.bdg(),
                    ClientParamsAndResponseLogString(userAgent, requestDomain, errorText, manager_for_auth));
                log.Debug(fullErrorMessage, webException);

                throw;
            }
        }

        /// <summary>
        /// Produces the error text first, if there is any. The separator is added only when
        /// something precedes it, then come the user agent, the domain and, when present, the
        /// manager serialized as JSON.
        /// </summary>
        private String ClientParamsAndResponseLogString(
            String UserAgent, String RequestDomain, String ErrorText, Client.Manager_for_auth manager) {
            StringBuilder text = new StringBuilder();

            if (!String.IsNullOrEmpty(ErrorText)) {
                text.AppendFormat(StringTable.ca(), ErrorText);
            }

            if (text.Length > 0) {
                text.Append(StringTable.LocalText487());
            }
            text.AppendFormat(StringTable.bdH(), UserAgent);
            text.AppendFormat(StringTable.bdh(), RequestDomain);
            if (null != manager) {
                System.Web.Script.Serialization.JavaScriptSerializer jser =
                    new System.Web.Script.Serialization.JavaScriptSerializer();
                String jsonManager = jser.Serialize(manager);
                text.AppendFormat(StringTable.bdI(), jsonManager);
            }
            return text.ToString();
        }

        public void AssignAuth(
            Client client, Guid pobisTransferId, String userAgent, String requestDomain) {
            if (client == null) {
                throw new ArgumentNullException(StringTable.bdF());
            }
            Client.Manager_for_auth manager_for_auth = this.ВыполнитьКлиентскуюЗащитуВЕФРСБ(pobisTransferId);
            client.Auth(userAgent, requestDomain, manager_for_auth, null);
        }

        /// <summary>
        /// Uses the same three-field test as SyncOrUpload. Any failure, including a database error,
        /// reads as false.
        /// </summary>
        public Boolean HasCompleteAuth(Guid transferId) {
            try {
                AuthIdentity identity = this.ЗагрузитьУчетныеДанные(transferId);
                return !String.IsNullOrEmpty(identity.Id) &&
                    !String.IsNullOrEmpty(identity.Secret) &&
                    !String.IsNullOrEmpty(identity.Kind);
            } catch {
                return false;
            }
        }

        /// <summary>
        /// ExecuteScalar takes the first column of the first row. Its prefix is mapped to the same
        /// two kind values that ЗагрузитьУчетныеДанные produces. Null, DBNull or an unmatched
        /// prefix returns null, and any exception is wrapped.
        /// </summary>
        public String GetAuthKind(Guid transferId) {
            StringBuilder requestBuilder = new StringBuilder();
            requestBuilder.Append(StringTable.bdi());
            requestBuilder.Append(StringTable.bdJ());
            try {
                using (System.Data.IDbCommand dbCmd = departmentConnection.CreateCommand()) {
                    dbCmd.CommandText = requestBuilder.ToString();
                    this.ЗДобавитьИмяПараметра(dbCmd, StringTable.CachedString746(), System.Data.DbType.Guid, transferId);
                    Object val = dbCmd.ExecuteScalar();
                    if (val != null && !val.Equals(System.DBNull.Value)) {
                        String str = val.ToString();
                        if (str.StartsWith(StringTable.CachedString845())) {
                            return StringTable.bdj();
                        } else if (str.StartsWith(StringTable.CachedString848())) {
                            return StringTable.co();
                        }
                    }
                }

                return null;
            } catch (Exception e) {
                throw new Exception(StringTable.bdK(), e);
            }
        }

        /// <summary>
        /// Subscribers are notified before client.Auth runs, so a handler that throws stops
        /// authentication.
        /// </summary>
        private void ПрименитьУчетныеДанные(Client client, AuthIdentity identity) {
            if (client == null) {
                throw new ArgumentNullException(StringTable.bdF());
            }
            String id = identity.Id;
            String secret = identity.Secret;
            String kind = identity.Kind;
            this.ОповеститьОбОбновлении(id, kind);
            client.Auth(id, secret, kind);
        }

        /// <summary>
        /// The single success test used by all Try methods.
        /// </summary>
        private Boolean ИнициализацияКлиентаПройденаУспешно(Client client) {
            return (null != client) && !String.IsNullOrEmpty(client.access_token);
        }

        /// <summary>
        /// Columns 0 to 4 map to surname, name, patronymic, efrsb_number and inn, and null columns
        /// are skipped. With several rows, later non-null values overwrite earlier ones, so the
        /// result can mix rows. With no rows it is an empty object.
        /// </summary>
        private Client.Manager_for_auth ВыполнитьКлиентскуюЗащитуВЕФРСБ(Guid номерТранзакции) {
            StringBuilder requestBuilder = new StringBuilder();
            requestBuilder.Append(StringTable.bdk());
            requestBuilder.Append(StringTable.bdJ());

            using (System.Data.IDbCommand dbCmd = departmentConnection.CreateCommand()) {
                dbCmd.CommandText = requestBuilder.ToString();
                this.ЗДобавитьИмяПараметра(dbCmd, StringTable.CachedString746(), System.Data.DbType.Guid, номерТранзакции);

                using (System.Data.IDataReader reader = dbCmd.ExecuteReader()) {
                    Client.Manager_for_auth manager = new Client.Manager_for_auth();
                    while (reader.Read()) {
                        if (!reader.IsDBNull(0)) {
                            manager.surname = reader.GetString(0);
                        }
                        if (!reader.IsDBNull(1)) {
                            manager.name = reader.GetString(1);
                        }
                        if (!reader.IsDBNull(2)) {
                            manager.patronymic = reader.GetString(2);
                        }
                        if (!reader.IsDBNull(3)) {
                            manager.efrsb_number = reader.GetString(3);
                        }
                        if (!reader.IsDBNull(4)) {
                            manager.inn = reader.GetString(4);
                        }
                    }
                    return manager;
                }
            }
        }

        /// <summary>
        /// With several rows, the last row sets Id and Kind. Secret is replaced only by a non-empty
        /// value, so a later empty secret keeps an earlier one. With no rows, all three stay null.
        /// </summary>
        private AuthIdentity ЗагрузитьУчетныеДанные(Guid transferId) {
            StringBuilder requestBuilder = new StringBuilder();
            requestBuilder.Append(StringTable.bdL());
            requestBuilder.Append(StringTable.bdJ());

            using (System.Data.IDbCommand dbCmd = departmentConnection.CreateCommand()) {
                dbCmd.CommandText = requestBuilder.ToString();
                this.ЗДобавитьИмяПараметра(dbCmd, StringTable.CachedString746(), System.Data.DbType.Guid, transferId);

                using (System.Data.IDataReader reader = dbCmd.ExecuteReader()) {
                    AuthIdentity identity = new AuthIdentity();
                    while (reader.Read()) {
                        String account = String.Empty;
                        if (!reader.IsDBNull(0)) {
                            account = reader.GetString(0);
                        }

                        // An empty or null account falls back to the StringTable default, so
                        // Substring and the prefix test below still have input.
                        if (String.IsNullOrEmpty(account)) {
                            account = StringTable.CachedString845();
                        }
                        // The first five characters are a kind prefix and are dropped, so
                        // "abcde12345" gives Id "12345". An account shorter than five characters
                        // throws ArgumentOutOfRangeException.
                        identity.Id = account.Substring(5);
                        // Any account not starting with the first prefix is treated as the second
                        // kind.
                        identity.Kind = account.StartsWith(StringTable.CachedString845()) ? StringTable.bdj() : StringTable.co();

                        String secret = String.Empty;
                        if (!reader.IsDBNull(1)) {
                            secret = reader.GetString(1);
                        }
                        if (!String.IsNullOrEmpty(secret)) {
                            identity.Secret = this.расшифровать(secret);
                        }
                    }
                    return identity;
                }
            }
        }

        /// <summary>
        /// Adds a typed parameter so the value is not written into the command text. The name must
        /// use the form the provider expects.
        /// </summary>
        private void ЗДобавитьИмяПараметра(
            System.Data.IDbCommand cmd, String name, System.Data.DbType type, Object value) {
            System.Data.IDataParameter parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = value;
            cmd.Parameters.Add(parameter);
        }

        /// <summary>
        /// Decodes the text from Base64, decrypts it into memory and reads the result as UTF-8.
        /// Invalid Base64 throws FormatException, and a wrong key or bad padding throws
        /// CryptographicException.
        /// </summary>
        private String расшифровать(String tokenAsText) {
            byte[] data_to_read = System.Convert.FromBase64String(tokenAsText);
            MemoryStream ms = new MemoryStream();

            System.Security.Cryptography.Rijndael RJCSP = this.СоздатьШифр();
            System.Security.Cryptography.CryptoStream cs
                = new System.Security.Cryptography.CryptoStream(
                    ms, RJCSP.CreateDecryptor(RJCSP.Key, RJCSP.IV),
                    System.Security.Cryptography.CryptoStreamMode.Write);
            cs.Write(data_to_read, 0, data_to_read.Length);
            // Closing flushes the final block and removes padding. It must happen before
            // ms.ToArray, or the last block would be missing.
            cs.Close();
            return Encoding.UTF8.GetString(ms.ToArray());
        }

        /// <summary>
        /// The key and IV are the ASCII bytes of two StringTable strings. Rijndael throws unless
        /// the key is 16, 24 or 32 bytes and the IV matches the block size.
        /// </summary>
        private System.Security.Cryptography.Rijndael СоздатьШифр() {
            System.Security.Cryptography.Rijndael RJCSP
                = System.Security.Cryptography.Rijndael.Create();
            byte[] iv = Encoding.ASCII.GetBytes(StringTable.Tt());
            RJCSP.Key = Encoding.ASCII.GetBytes(StringTable.TU());
            RJCSP.IV = iv;
            return RJCSP;
        }

        private void ОповеститьОбОбновлении(String id, String kind) {
            // Handlers run synchronously, on the caller's thread.
            if (null != RedirectEvent) {
                RedirectEvent(id, kind);
            }
        }

        private static ILog log = LogManager.GetLogger(typeof(AuthStore));

        /// <summary>
        /// All three properties stay null until a row is read.
        /// </summary>
        private class AuthIdentity {
            public String Id { get; set; }

            public String Secret { get; set; }

            public String Kind { get; set; }
        }
    }
}
