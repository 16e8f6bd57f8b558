/*
 * Sends GET requests through the inherited DownloadString and turns the JSON replies into typed
 * results for a user-access check, a paged contact listing and an organisation search. Each query
 * URL is built by filling StringTable format strings with the shared UserLogin, AccessCode and
 * assembly version, plus URL-escaped user input. The access check and the contact listing report
 * failures to delegates subscribed through AddErrorHandler and then return false or end the
 * sequence. The search instead logs and rethrows. LastRequestUrl records the query of the latest
 * download that returned without throwing.
 */
using System;
using System.Text;
using System.IO;
using System.Collections.Generic;
using System.Runtime.Serialization.Json;
using System.Web.Script.Serialization;
using log4net;
using OBVEVO.Analytics.Serialization;
using Api;
using App.Resources;

namespace Contacts
{
  /// <summary>
  /// Фасад для работы с HTTP-запросами к серверу
  /// </summary>
  public sealed class ContactService2 : WebClientBase
  {
    #region Поля

    /// <summary>
    /// Логгер
    /// </summary>
    private ILog _logger = LogManager.GetLogger(typeof(ContactService));

    /// <summary>
    /// Обработка ошибок при выполнении запросов
    /// </summary>
    private WebErrorHandler _requests_was_error;

    /// <summary>
    /// Created on the first read of Instance and reused afterwards.
    /// </summary>
    private static ContactService2 _instance;

    /// <summary>
    /// Адрес последнего запроса
    /// </summary>
    private string _lastRequestUrl;

    /// <summary>
    /// Сериализатор сообщений
    /// </summary>
    private JavaScriptSerializer _piJson = new JavaScriptSerializer();

    /// <summary>
    /// Версия приложения
    /// </summary>
    private string _appVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

    /// <summary>
    /// Код доступа
    /// </summary>
    private string _accessCode = string.Empty;

    /// <summary>
    /// Логин пользователя
    /// </summary>
    private string _userLogin = string.Empty;

    #endregion

    #region [ Методы доступа к полям ]
    /// <summary>
    /// Код доступа
    /// </summary>
    public string AccessCode
    {
      get
      {
        // An unset or empty code is replaced by the StringTable default and stored, so later reads
        // return that value until a setter call changes it.
        if (string.IsNullOrEmpty(_accessCode)) { _accessCode = StringTable.beB(); }

        return _accessCode;
      }
      set { _accessCode = value; }
    }

    /// <summary>
    /// Логин пользователя
    /// </summary>
    public string UserLogin
    {
      get
      {
        // Same lazy default rule as AccessCode, using a separate StringTable entry.
        if (string.IsNullOrEmpty(_userLogin)) { _userLogin = StringTable.OX(); }

        return _userLogin;
      }
      set { _userLogin = value; }
    }

    /// <summary>
    /// Адрес последнего запроса
    /// </summary>
    public string LastRequestUrl
    {
      get { return _lastRequestUrl; }
      set { _lastRequestUrl = value; }
    }
    #endregion

    #region [ Events ]
    /// <summary>
    /// Подписка на ошибки при выполнении запросов
    /// </summary>
    public override void AddErrorHandler(WebErrorHandler value)
    {
      // Lock-free subscription: read the current delegate, build the combined one, and store it
      // only if the field still holds what was read; otherwise retry with the newer value so a
      // concurrent add or remove is not lost.
      WebErrorHandler requests_was_error_local;
      WebErrorHandler outValue = _requests_was_error;
      do
      {
        requests_was_error_local = outValue;
        WebErrorHandler requests_was_error_new = (WebErrorHandler)Delegate.Combine(requests_was_error_local, value);
        outValue = System.Threading.Interlocked.CompareExchange(ref _requests_was_error, requests_was_error_new, requests_was_error_local);
      } while (outValue != requests_was_error_local);
    }

    /// <summary>
    /// Отписка от ошибок при выполнении запросов
    /// </summary>
    public override void RemoveErrorHandler(WebErrorHandler value)
    {
      WebErrorHandler requests_was_error_local;
      WebErrorHandler outValue = _requests_was_error;
      do
      {
        requests_was_error_local = outValue;
        // Delegate.Remove drops the last occurrence of value; an absent handler leaves the list
        // unchanged, and removing the only handler leaves null, which the callers check before
        // invoking.
        WebErrorHandler requests_was_error_new = (WebErrorHandler)Delegate.Remove(requests_was_error_local, value);
        outValue = System.Threading.Interlocked.CompareExchange(ref _requests_was_error, requests_was_error_new, requests_was_error_local);
      } while (outValue != requests_was_error_local);
    }
    #endregion

    #region ISingleton Members
    /// <summary>
    /// Получить реализацию
    /// </summary>
    public static ContactService2 Instance
    {
      get
      {
        if (_instance == null)
        {
          _instance = new ContactService2();
        }

        return _instance;
      }
    }
    #endregion

    #region IMimelio API

    /// <summary>
    /// Проверка доступа пользователя
    /// </summary>
    /// <returns></returns>
    public bool IsUserLogged()
    {
      bool result = false;

      try
      {
        // Without an access code no request is sent and the result is false.
        if (string.IsNullOrEmpty(AccessCode)) { return result; }

        string answer = DownloadString(string.Format(StringTable.cvL(), UserLogin, AccessCode));

        if (string.IsNullOrEmpty(answer)) { return result; }

        var response = _piJson.Deserialize<SimpleRequest<UserInfo>>(answer);

        if (response == null) { return result; }

        // The answer counts as logged in only when the reply deserialises and its status flag is
        // true.
        result = response.status;
      }
      catch (Exception ex)
      {
        // The exception goes to subscribers with this as sender; with no subscribers it is
        // swallowed. Either way the method returns false.
        if (_requests_was_error != null) { _requests_was_error(this, new ErrorEventArgs2(ex)); }

        result = false;
      }
      return result;
    }

    /// <summary>
    /// Список контактов
    /// </summary>
    /// <param name="id_contragent">id контрагента</param>
    /// <param name="api"></param>
    /// <returns></returns>
    public IEnumerable<ContactLite> GetContacts(string id_contragent, ContactQuery api)
    {
      // Iterator method: no request is made until enumeration starts, and each next page of 20 is
      // fetched only after the caller has consumed the previous one.
      string prefixFormat = StringTable.EOw();
      string programFormat = StringTable.EOX();
      SimpleRequest<QueryContacts> query_result = null;
      int offset = 0;

      do
      {
        try
        {
          string query = string.Concat(string.Format(prefixFormat,
              UserLogin,
              AccessCode,
              id_contragent,
              20,
              offset,
              _appVersion),
              string.Format(programFormat,
              EscapeValue(api.Name),
              EscapeValue(api.Email),
              EscapeValue(api.Phone),
              EscapeValue(api.Company),
              EscapeValue(api.Inn),
              EscapeValue(api.Ogrn),
              EscapeValue(api.Okpo),
              EscapeValue(api.Region),
              EscapeValue(api.Site),
              EscapeValue(api.Comment)
              ));

          // LastRequestUrl is updated only once DownloadString has returned.
          string result = DownloadString(query); LastRequestUrl = query;

          query_result = _piJson.Deserialize<SimpleRequest<QueryContacts>>(result);

          if (query_result.data.items.Count == 0)
          {
            // The access code is masked as *** before the URL of a page with no items is logged.
            string safeQuery = string.IsNullOrEmpty(AccessCode) ? query : query.Replace(AccessCode, "***");
            _logger.InfoFormat(StringTable.EOy(), safeQuery);
          }
        }
        catch (Exception ex)
        {
          // A failed page notifies subscribers and ends the sequence; items already yielded stay
          // with the caller.
          if (_requests_was_error != null) { _requests_was_error(this, new ErrorEventArgs2(ex)); }

          yield break;
        }

        // The offset advances before this page is yielded, and the loop repeats while offset <=
        // total and total > 0. For total 45, pages at offsets 0, 20 and 40 are requested, then
        // offset 60 stops it. A total of 0 stops after the first page.
        offset += 20;

        foreach (ContactLite item in query_result.data.items)
        {
          yield return item;
        }
      }
      while ((offset <= query_result.data.total) && (query_result.data.total > 0));
    }

    /// <summary>
    /// Поиск организации на сайте Mimelio.ru
    /// </summary>
    /// <param name="prefix"></param>
    /// <param name="search"></param>
    /// <returns></returns>
    public new MimelioServerContragentResponse<MimelioContragentData> UploadString(string prefix, string search)
    {
      // The search asks for at most 10 results and fills the format with login, prefix, escaped
      // search text and app version.
      string query = string.Format(StringTable.cvq(), UserLogin, prefix, EscapeValue(search), 10, _appVersion);

      try
      {
        string result_s = DownloadString(query); LastRequestUrl = query;

        // The reply is trimmed and read with DataContractJsonSerializer; the as cast yields null
        // if the object read is not the expected response type.
        var stream = new MemoryStream(Encoding.UTF8.GetBytes(result_s.Trim()));

        return new DataContractJsonSerializer(typeof(MimelioServerContragentResponse<MimelioContragentData>)).ReadObject(stream) as MimelioServerContragentResponse<MimelioContragentData>;
      }
      catch (Exception ex)
      {
        _logger.ErrorFormat(StringTable.cvR(), ex.Message);

        // Unlike the other requests, this one does not notify error subscribers: it logs the
        // message and throws a new exception with the original as inner.
        throw new Exception(StringTable.cvr(), ex);
      }
    }

    /// <summary>
    /// Кодирование значения для адреса запроса
    /// </summary>
    private static string EscapeValue(object value)
    {
      // Null becomes an empty string; anything else goes through ToString and
      // Uri.EscapeDataString, so "a b&c" becomes "a%20b%26c".
      return value == null ? string.Empty : Uri.EscapeDataString(value.ToString());
    }

    #endregion
  }
}
