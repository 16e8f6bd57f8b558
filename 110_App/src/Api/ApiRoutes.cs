using AmaCore;
using App.Resources;

namespace Api
{
  /// <summary>
  /// Адреса запросов к серверу
  /// </summary>
  public class ApiRoutes
  {
    /// <summary>Панель пользователя</summary>
    public const string PersonalPath = "/user/personal/";

    /// <summary>Запрос доступа для пользователя</summary>
    public const string CompaniesQueryPath = "/request/companies/?query={0}|{1}|{2}|{3}";

    public const string CompaniesPath = "/request/companies";

    /// <summary>История компаний</summary>
    public const string HistoryPath = "/request/history";

    /// <summary>Запрос авторизации</summary>
    public const string LoginPath = "/user/login/";

    /// <summary>Запрос регистрации</summary>
    public const string RegistrationPath = "/user/registration/";

    /// <summary>
    /// Общий запрос к API
    /// {0} - Текущий пользователь
    /// {1} - Код выбранной программы
    /// {2} - Тип данных
    /// {3} - Строка подключения
    /// </summary>
    public const string ApiDataPath = "/api/?data={0}&type={1}&datatype={2}&id={3}";

    /// <summary>
    /// Проверка доступной подписки
    /// {0} - Код программы
    /// </summary>
    public const string GetRequestPath = "/api/getrequest/?code={0}";

    /// <summary>
    /// Проверка доступной подписки
    /// {0} - Код программы
    /// {1} - Код выбранной программы
    /// </summary>
    public const string GetRequestAccessPath = "/api/getrequest/?code={0}&access={1}";

    /// <summary>Проверка тестового периода</summary>
    public const string UserLoggedPath = "/api/UserLogged/";

    /// <summary>Проверка доступа по Email</summary>
    public const string UserEmailPath = "/api/useremail/";

    /// <summary>Проверка доступа по Id</summary>
    public const string UserIdPath = "/api/userid/";

    /// <summary>Получить список подключений</summary>
    public const string GetCodePath = "/api/getcode/?code={0}&access={1}";

    public const string GetOnePath = "/api/getone/?code={0}&data={1}";

    /// <summary>
    /// Поиск организации во внешнем источнике
    /// {0} - ИНН
    /// {1} - ОГРН
    /// {2} - ОКПО
    /// {3} - Имя ФИО
    /// {4} - Название организации
    /// {5} - Адрес организации
    /// </summary>
    public const string SearchRequestPath = "/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}";

    /// <summary>
    /// Форма регистрации
    /// {0} - ФИО
    /// {1} - Email
    /// {2} - Телефон
    /// </summary>
    public const string UserParamsQuery = "?USER_NAME={0}&USER_EMAIL={1}&USER_PHONE={2}";

    /// <summary>Запрос проверки подключения</summary>
    public const string RequestAcPath = "/request/?request_ac=1";

    /// <summary>Запрос просмотра карточки контрагента</summary>
    public const string ViewRequestPath = "/request/view/?id={0}&type={1}";

    /// <summary>Отправка данных о контрагенте</summary>
    public const string SendRequestPath = "/request/{0}/?action=send&type={1}";

    /// <summary>Путь к странице отключения</summary>
    public const string DisconnectPage = @"html/Disconnect/disconnect.html";

    public const string SaveAsPath = "/request/saveas?message={0}";

    /// <summary>
    /// Read once, when the class is first used. Because the field is public and not readonly,
    /// reassigning it changes every address built afterwards.
    /// </summary>
    public static string BaseUrl = AppConfig.k().ApiBaseUrl;

    /// <summary>
    /// All builders funnel through here, so each address is the base plus a tail joined by one
    /// string-table format.
    /// </summary>
    public static string BuildUrl(string request_add)
    {
      return string.Format(StringTable.cC(), BaseUrl, request_add);
    }

    public static string BuildHomeUrl()
    {
      return BuildUrl(StringTable.cc());
    }

    public static string BuildProfileUrl()
    {
      return BuildUrl(StringTable.cD());
    }

    /// <summary>
    /// The four values are passed through as they are, with no escaping; characters such as &amp;
    /// or | inside them end up directly in the address.
    /// </summary>
    public static string BuildSearchUrl(string lic_id, string lic_int, string lic_del, string lic_nom)
    {
      return BuildUrl(string.Format(StringTable.cd(),
        lic_id, lic_int, lic_del, lic_nom));
    }

    public static string BuildRequestUrl(string valueOfContragentId, string valueOfContragentAction)
    {
      string reqTail = string.Empty;

      // Two address forms: an empty or null action gives the id-only form, otherwise the action is
      // added to it.
      if (string.IsNullOrEmpty(valueOfContragentAction))
      {
        reqTail = string.Format(StringTable.cE(), valueOfContragentId);
      }
      else
      {
        reqTail = string.Format(StringTable.ce(), valueOfContragentId, valueOfContragentAction);
      }

      return BuildUrl(reqTail);
    }

    /// <summary>
    /// View, Email, Code and Access differ only in their string-table format; each takes the same
    /// id and action pair.
    /// </summary>
    public static string BuildViewUrl(string valueOfContragentId, string valueOfContragentAction)
    {
      return BuildUrl(string.Format(StringTable.cF(), valueOfContragentId, valueOfContragentAction));
    }

    public static string BuildEmailUrl(string valueOfContragentId, string valueOfContragentAction)
    {
      return BuildUrl(string.Format(StringTable.cf(), valueOfContragentId, valueOfContragentAction));
    }

    public static string BuildCodeUrl(string valueOfContragentId, string valueOfContragentAction)
    {
      return BuildUrl(string.Format(StringTable.cG(), valueOfContragentId, valueOfContragentAction));
    }

    public static string BuildAccessUrl(string valueOfContragentId, string valueOfContragentAction)
    {
      return BuildUrl(string.Format(StringTable.cg(), valueOfContragentId, valueOfContragentAction));
    }

    public static string BuildUserUrl(string valueOfContragentId)
    {
      return BuildUrl(string.Format(StringTable.cH(), valueOfContragentId));
    }
  }
}
