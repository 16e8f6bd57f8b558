using gartaro.datamart;
using log4net;
using System;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Web.Script.Serialization;

namespace Interop.Datamart
{
    /// <summary>
    /// Вспомогательный класс для авторизации на витрине данных
    /// </summary>
    public sealed class DatamartAuthHelper
    {
        /// <summary>
        /// Holds one manager's credentials as read from the Manager table; the login is stored
        /// without its five-character category prefix.
        /// </summary>
        private class AuthData
        {
            public string Login { get; set; }
            public string Password { get; set; }
            public string Category { get; set; }
        }

        private static readonly ILog _log = LogManager.GetLogger(typeof(DatamartAuthHelper));

        /// <summary>
        /// Префикс для логина АУ
        /// </summary>
        private const string MANAGER_PREFIX = "mng:_";

        /// <summary>
        /// Префикс для логина НПФ
        /// </summary>
        private const string CUSTOMER_PREFIX = "cst:_";

        /// <summary>
        /// Подключение к БД
        /// </summary>
        private readonly IDbConnection _conn;

        /// <summary>
        /// Делегат, вызывается перед попыткой авторизации по логину и паролю.
        /// </summary>
        public event Action<string, string> AuthByPasswordStarted;

        /// <summary>
        /// The connection is used as given and never opened or closed here, so the caller must keep
        /// it open for every call that reads the database.
        /// </summary>
        public DatamartAuthHelper(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Авторизация на витрине данных, с использованием переданных параметров
        /// в первую очередь, с использованием, логина и пароля АУ из БД
        /// </summary>
        /// <param name="managerId">Код менеджера</param>
        /// <param name="token">Токен LORDATEC</param>
        /// <param name="contractNumber">Номер договора LORDATEC</param>
        /// <param name="isEnterprise">Предприятие ли является управляющим</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        /// <returns>
        /// True - авторизация прошла успешно.
        /// иначе - False
        /// </returns>
        public bool TryAuthBySettings(Client client, Guid managerId, String token, String contractNumber, Boolean isEnterprise)
        {
            bool result = false;
            if (client == null)
                return result;

            try
            {
                // Success is judged only by the client holding an access token afterwards, not by
                // the call returning without an exception.
                AuthBySettings(client, managerId, token, contractNumber, isEnterprise);
                result = this.CheckToken(client);
            }
            catch (Exception ex)
            {
                // Every failure is logged and turned into false, so callers never see the
                // exception even though the documentation lists one.
                _log.Error("Произошла ошибка при авторизации на витрине данных.", ex);
            }
            return result;
        }

        /// <summary>
        /// Авторизация на витрине данных, с использованием логина и пароля
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        /// <returns>
        /// True - авторизация прошла успешно.
        /// иначе - False
        /// </returns>
        public Boolean TryAuthByPassword(Client client, Guid managerId)
        {
            bool result = false;
            if (client == null)
                return result;

            try
            {
                AuthByPassword(client, managerId);
                result = this.CheckToken(client);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при авторизации на витрине данных, по логину и паролю.", ex);
            }
            return result;
        }

        /// <summary>
        /// Авторизация на витрине данных, с использованием токена
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <param name="token">Токен LORDATEC</param>
        /// <param name="contractNumber">Номер договора LORDATEC</param>
        /// <param name="isEnterprise">Предприятие ли является управляющим</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        /// <returns>
        /// True - авторизация прошла успешно.
        /// иначе - False
        /// </returns>
        public Boolean TryAuthByToken(Client client, Guid managerId, String token, String contractNumber, Boolean isEnterprise)
        {
            bool result = false;
            if (client == null)
                return result;

            try
            {
                AuthByToken(client, managerId, token, contractNumber, isEnterprise);
                result = this.CheckToken(client);
            }
            catch (System.Net.WebException webex)
            {
                return result;
            }
            catch (Client.Exception dex)
            {
                return result;
            }
            catch (Exception ex)
            {
                // Only unexpected exceptions reach this handler and get logged as errors.
                _log.Error("Произошла ошибка при авторизации на витрине данных, по токену электронной лицензии.", ex);
            }

            return result;
        }

        /// <summary>
        /// Авторизация на витрине данных, с использованием токена, данные менеджера в любом случае добавляются в запрос
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <param name="token">Токен LORDATEC</param>
        /// <param name="contractNumber">Номер договора LORDATEC</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        /// <returns>
        /// True - авторизация прошла успешно.
        /// иначе - False
        /// </returns>
        public Boolean TryAuthByTokenWithManagerData(Client client, Guid managerId, String token, String contractNumber)
        {
            bool result = false;
            if (client == null)
                return result;

            try
            {
                AuthByTokenWithManagerData(client, managerId, token, contractNumber);
                result = this.CheckToken(client);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при авторизации на витрине данных, по токену электронной лицензии.", ex);
            }
            return result;
        }

        /// <summary>
        ///  Авторизация на витрине данных, с использованием переданных параметров
        ///  в первую очередь, с использованием, логина и пароля АУ из БД
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <param name="token">Токен LORDATEC</param>
        /// <param name="contractNumber">Номер договора LORDATEC</param>
        /// <param name="isEnterprise">Предприятие ли является управляющим</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоватьс</exception>
        public void AuthBySettings(Client client, Guid managerId, String token, String contractNumber, Boolean isEnterprise)
        {
            // The stored login and password take priority; the token is used only when any of the
            // three stored values is missing.
            AuthData authData = GetAuthData(managerId);
            // GetAuthData sets Login and Category even when no password is stored, so in practice
            // the missing password is what sends the call to the token branch.
            if (!String.IsNullOrEmpty(authData.Login)
                && !String.IsNullOrEmpty(authData.Password)
                && !String.IsNullOrEmpty(authData.Category))
            {
                AuthByPassword(client, authData);
            }
            else
            {
                AuthByToken(client, managerId, token, contractNumber, isEnterprise);
            }
        }

        /// <summary>
        /// Авторизация на витрине данных, по логину и паролю
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        public void AuthByPassword(Client client, Guid managerId)
        {
            AuthData authData = GetAuthData(managerId);
            AuthByPassword(client, authData);
        }

        /// <summary>
        /// Авторизация на витрине данных, с использованием токена
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <param name="token">Токен LORDATEC</param>
        /// <param name="contractNumber">Номер договора LORDATEC</param>
        /// <param name="isEnterprise">Предприятие ли является управляющим</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        public void AuthByToken(Client client, Guid managerId, String token, String contractNumber, Boolean isEnterprise)
        {
            if (client == null)
            {
                throw new ArgumentNullException("client");
            }

            Client.Manager_for_auth manager = null;
            // An enterprise manager authorises with the token and contract number alone, and the
            // client receives a null manager.
            if (!isEnterprise)
            {
                manager = GetAuthByTokenManagerData(managerId);                
            }

            try
            {
                client.Auth(token, contractNumber, manager);
            }
            catch (Client.Exception dex)
            {
                // The response body is logged so the server's reply can be seen when it cannot be
                // read, and the exception is then rethrown unchanged for the caller.
                var messageDex1 = String.Format("Ответ: {0}", (!String.IsNullOrEmpty(dex.response_body)) ? dex.response_body : "");
                string message = String.Format("Произошла ошибка при чтении ответа витрины данных, после авторизации по токену электронной лицензии. {0}, {1}", 
                    FormatTokenRequestInfo(token, contractNumber, String.Empty, manager), messageDex1);
                _log.Debug(message, dex);
                throw;
            }
            catch (System.Net.WebException webex)
            {
                string url = String.Empty;
                // Response is null when no reply arrived, for example on a timeout or DNS failure,
                // and the URL is then left empty.
                if (webex.Response != null)
                {
                    url = webex.Response.ResponseUri.ToString();
                }

                var messageWe1 = String.Format("Произошла ошибка при авторизации на витрине данных, по токену электронной лицензии.  {0}",
                    FormatTokenRequestInfo(token, contractNumber, url, manager));
                _log.Debug(messageWe1, webex);
                throw;
            }
        }

        /// <summary>
        /// Форматирует информацию о запросе токена
        /// </summary>
        private string FormatTokenRequestInfo(string token, string contractNumber, string url, Client.Manager_for_auth manager)
        {
            StringBuilder sb = new StringBuilder();
            if (!String.IsNullOrEmpty(url))
            {
                sb.AppendFormat("Адрес: {0}", url);
            }

            if (sb.Length > 0)
            {
                sb.Append(", ");
            }

            // The token is always logged masked as "***", or left empty when there is none, so the
            // secret never appears in the log.
            sb.AppendFormat("Токен короткоживущей лицензии: {0}", String.IsNullOrEmpty(token) ? String.Empty : "***");

            sb.AppendFormat(", Номер договора LORDATEC: {0}", contractNumber);
            if (manager != null)
            {
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                // The manager object is serialised as JSON and includes the name, registry number
                // and INN.
                var managerAuth = serializer.Serialize(manager);
                sb.AppendFormat(", Данные управляющего: {0}", managerAuth);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Авторизация на витрине данных, с использованием токена, данные менеджера в любом случае добавляются в запрос
        /// </summary>
        /// <param name="client">Клиент витрины данных</param>
        /// <param name="managerId">Код менеджера</param>
        /// <param name="token">Токен LORDATEC</param>
        /// <param name="contractNumber">Номер договора LORDATEC</param>
        /// <exception cref="ArgumentNullException">Если параметр client равен Null</exception>
        /// <exception cref="Exception">Если не удалось авторизоваться</exception>
        public void AuthByTokenWithManagerData(Client client, Guid managerId, String token, String contractNumber)
        {
            if (client == null)
            {
                throw new ArgumentNullException("client");
            }

            // Unlike AuthByToken, the manager data is always sent, whatever kind of manager it is,
            // and errors are not logged here.
            Client.Manager_for_auth manager = this.GetAuthByTokenManagerData(managerId);
            client.Auth(token, contractNumber, manager);
        }

        /// <summary>
        /// Возвращает признак, что заданным менеджером можно авторизоваться по логину и паролю
        /// </summary>
        /// <param name="managerId">Код менеджера</param>
        /// <returns>
        /// True - Все параметры для авторизации по логину и паролю присутствуют
        /// иначе - False
        /// </returns>
        public Boolean CanAuthByPassword(Guid managerId)
        {
            bool result;

            // Any database or decryption error means the password login is treated as unavailable.
            try
            {
                AuthData authData = GetAuthData(managerId);
                result = !String.IsNullOrEmpty(authData.Login)
                        && !String.IsNullOrEmpty(authData.Password)
                        && !String.IsNullOrEmpty(authData.Category);
            }
            catch
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Вычисляет категорию АУ на витрине данных
        /// </summary>
        /// <param name="managerId">Код АУ</param>
        /// <returns>
        /// Возможные варианты, строки ManagerAuthCategories.CUSTOMER, ManagerAuthCategories.MANAGER.
        /// Чтобы обезопасить себя от изменений значений, рекомендуется сравнивать результат функции со строками ManagerAuthCategories
        /// </returns>
        public string GetManagerAuthCategory(Guid managerId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT rsit_login FROM Manager ");
            sb.Append("WHERE manager_id = @manager_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    SetSqlParameter(cmd, "@manager_id", DbType.Guid, managerId);

                    object val = cmd.ExecuteScalar();
                    // This returns null when the row is missing, the login is NULL, or the login
                    // has neither prefix.
                    if (val != null && !val.Equals(DBNull.Value))
                    {
                        string login = val.ToString();
                        if (login.StartsWith(CUSTOMER_PREFIX))
                        {
                            return ManagerAuthCategories.CUSTOMER;
                        }
                        else if (login.StartsWith(MANAGER_PREFIX))
                        {
                            return ManagerAuthCategories.MANAGER;
                        }
                    }
                }

                return null;
            }
            catch (Exception ex)
            {
                // Every error is wrapped in one generic exception, and the original is kept as the
                // inner exception.
                throw new Exception("Произошла ошибка при получении категории АУ, для авторизации на витрине данных", ex);
            }            
        }

        /// <summary>
        /// Авторизация на витрине данных, по логину и паролю
        /// </summary>
        /// <param name="client">Клиент пакета ama.valvinia</param>
        /// <param name="authData">Данные авторизации</param>
        private void AuthByPassword(Client client, AuthData authData)
        {
            if (client == null)
            {
                throw new ArgumentNullException("client");
            }
            string login = authData.Login;
            string password = authData.Password;
            string category = authData.Category;

            // Subscribers are notified with the login and category before the request is sent; the
            // password is never passed to them.
            BeforeAuthByPassword(login, category);
            client.Auth(login, password, category);
        }

        /// <summary>
        /// Проверяет, получен ли токен на витрине данных
        /// </summary>
        /// <param name="client">Клиент пакета ama.valvinia</param>
        /// <returns>
        /// True - Токен доступа получен
        /// иначе - False
        /// </returns>
        private bool CheckToken(Client client)
        {
            return client != null && !String.IsNullOrEmpty(client.access_token);
        }

         /// <summary>
        /// Возвращает данные менеджера, для авторизации на витрине данных, по токену
        /// </summary>
        /// <param name="managerId">Код менеджера</param>
        /// <returns>Данные менеджера</returns>
        private Client.Manager_for_auth GetAuthByTokenManagerData(Guid managerId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT lastname, firstname, middlename, elrolor_regnum, inn FROM Manager ");
            sb.Append("WHERE manager_id = @manager_id");

            using (IDbCommand cmd = _conn.CreateCommand())
            {
                cmd.CommandText = sb.ToString();
                SetSqlParameter(cmd, "@manager_id", DbType.Guid, managerId);

                using (IDataReader reader = cmd.ExecuteReader())
                {
                    Client.Manager_for_auth result = new Client.Manager_for_auth();
                    // Normally only one row matches manager_id. If several did, the last non-null
                    // value of each column would win.
                    while (reader.Read())
                    {
                        if (!reader.IsDBNull(0))
                            result.surname = reader.GetString(0);

                        if (!reader.IsDBNull(1))
                            result.name = reader.GetString(1);

                        if (!reader.IsDBNull(2))
                            result.patronymic = reader.GetString(2);

                        if (!reader.IsDBNull(3))
                            result.efrsb_number = reader.GetString(3);

                        if (!reader.IsDBNull(4))
                            result.inn = reader.GetString(4);
                    }

                    // When no row is found, an empty object is sent rather than null.
                    return result;
                }
            }
        }

        /// <summary>
        /// Возвращает данные менеджера, для авторизации на витрине данных, по логину
        /// </summary>
        /// <param name="managerId">Код менеджера</param>
        /// <returns>Данные менеджера</returns>
        private AuthData GetAuthData(Guid managerId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT rsit_login, rsit_password FROM Manager ");
            sb.Append("WHERE manager_id = @manager_id");

            using (IDbCommand cmd = _conn.CreateCommand())
            {
                cmd.CommandText = sb.ToString();
                SetSqlParameter(cmd, "@manager_id", DbType.Guid, managerId);

                using (IDataReader reader = cmd.ExecuteReader())
                {
                    AuthData result = new AuthData();
                    // If no row is found, every field stays null and the callers treat the
                    // password login as unavailable.
                    while (reader.Read())
                    {
                        string login = string.Empty;
                        if (!reader.IsDBNull(0))
                            login = reader.GetString(0);

                        // An empty login is replaced by the customer prefix, so after the
                        // substring it becomes an empty login in the customer category instead of
                        // failing.
                        if (string.IsNullOrEmpty(login))
                        {
                            login = CUSTOMER_PREFIX;
                        }

                        // This drops the first five characters on the assumption that they are the
                        // prefix; both prefixes are five characters long. A stored login shorter
                        // than five characters throws ArgumentOutOfRangeException. Example:
                        // "mng:_ivanov" becomes "ivanov".
                        result.Login = login.Substring(5);
                        // Any login without the customer prefix is treated as a manager, even when
                        // it has no prefix at all.
                        result.Category = login.StartsWith(CUSTOMER_PREFIX)
                            ? ManagerAuthCategories.CUSTOMER
                            : ManagerAuthCategories.MANAGER;

                        String pass = string.Empty;
                        if (!reader.IsDBNull(1))
                            pass = reader.GetString(1);

                        if (!string.IsNullOrEmpty(pass))
                        {
                            // The stored password is Base64 text produced by encrypting it with
                            // the same key and IV that GetRijndael returns.
                            result.Password = DecryptString(pass);
                        }

                    }

                    return result;
                }
            }
        }

        private void SetSqlParameter(IDbCommand cmd, string name, DbType dbType, object value)
        {
            IDataParameter param = cmd.CreateParameter();
            param.ParameterName = name;
            param.DbType = dbType;
            param.Value = value;
            cmd.Parameters.Add(param);
        }

        private String DecryptString(String encryptedText)
        {
            // Invalid Base64 throws FormatException, and the wrong key or bad padding throws
            // CryptographicException; both propagate to the caller.
            byte[] cipheredBytes = Convert.FromBase64String(encryptedText);
            MemoryStream decryptedString = new MemoryStream();
            Rijndael aesAlg = GetRijndael();
            CryptoStream decryptor = new CryptoStream(decryptedString, aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV), CryptoStreamMode.Write);
            decryptor.Write(cipheredBytes, 0, cipheredBytes.Length);
            // Close flushes the final block and removes the padding, so the buffer must be read
            // only after this call.
            decryptor.Close();
            var ret = Encoding.UTF8.GetString(decryptedString.ToArray());

            return ret;
        }

        /// <summary>
        /// Возвращает алгоритм шифрования/дешифровки строки
        /// </summary>
        ///<returns>Алгоритм</returns>
        private Rijndael GetRijndael()
        {
            // The key and IV are fixed, so the same password always gives the same ciphertext, and
            // the code that stores passwords must use the same pair.
            Rijndael aesAlg = Rijndael.Create();
            //[V]
            byte[] IV = Encoding.ASCII.GetBytes("IV_PLACEHOLDER16");

            //[K]
            aesAlg.Key = Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_32_CHARACTERS___");
            aesAlg.IV = IV;

            return aesAlg;
        }

        private void BeforeAuthByPassword(string login, string category)
        {
            // The event is copied to a local variable so that a subscriber removed between the
            // check and the call cannot cause a NullReferenceException.
            if (this.AuthByPasswordStarted != null)
            {
                this.AuthByPasswordStarted(login, category);
            }
        }

    }
}
