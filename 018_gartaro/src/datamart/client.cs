/*
 * Wraps a remote HTTP API rooted at base_url. Each public method builds a URL, and sometimes a
 * form-encoded, JSON or binary body, sends it through get_prepared, post_prepared or a hand-built
 * HttpWebRequest, checks for status 200 and deserializes the JSON reply into nested DTO classes.
 * Auth stores a token in access_token, and later calls send it as the
 * gartaro-datamart-access-token header only when it is non-empty, so authenticating first is what
 * makes the calls authorized. The proxy fields are applied to each request separately. Some
 * payloads are TripleDES-ECB encrypted with fixed keys, then Base64- and URL-encoded, and upload
 * replies are decrypted the same way; failures surface as the nested Exception or as
 * Failed_to_execute.
 */
using System;
using System.Text;
using System.IO;
using System.Net;
using System.Web;
using System.Web.Script.Serialization;
using System.Collections.Generic;
using System.Security.Cryptography;

namespace gartaro.datamart
{
  /// <summary>
  /// One instance holds the connection settings and the current token in public fields, and every
  /// request method reads them at call time, so changing a field affects all later calls.
  /// </summary>
  public class Client : IClient, IExposure_client
  {
    /// <summary>
    /// A null or empty argument keeps the default from the field initializer, because initializers
    /// run before this body.
    /// </summary>
    public Client(string base_url = null)
    {
      if (!string.IsNullOrEmpty(base_url))
      {
        this.base_url = base_url;
      }
    }

    /// <summary>
    /// Endpoint names are appended after a slash (base_url + "/GetProcedureStarts"), so the value
    /// should not end with a slash.
    /// </summary>
    public string base_url = "http://local.test/dm/api.php";
    /// <summary>
    /// Written by do_auth from the reply's "token" string; a later successful Auth replaces it.
    /// </summary>
    public string access_token;
    /// <summary>
    /// An empty host disables the proxy entirely; port and credentials are read only when a host is
    /// set.
    /// </summary>
    public string proxy_host;
    public int proxy_port;
    public string proxy_login;
    public string proxy_password;
    /// <summary>
    /// When true, Auth adds use-test-time to the URL, taken from its time argument.
    /// </summary>
    public bool test_mode;
    #region Исключения
    /// <summary>
    /// Inside Client the simple name Exception resolves to this nested class, so both throw new
    /// Exception(...) and catch (Exception e) in this file refer to it, not to System.Exception.
    /// </summary>
    public class Exception : System.Exception
    {
      /// <summary>
      /// HTTP status of the failed call, and the reply body (for non-200 replies, at most the first
      /// 100 lines, see read_out_stream).
      /// </summary>
      public System.Net.HttpStatusCode status;
      public string response_body;

      public Exception(string text, System.Net.HttpStatusCode s, string b) : base(text)
      {
        status = s;
        response_body = b;
      }
      /// <summary>
      /// Used when a parse step fails, keeping the underlying error as InnerException.
      /// </summary>
      public Exception(string text, System.Net.HttpStatusCode s, string b, System.Exception e) : base(text, e)
      {
        status = s;
        response_body = b;
      }
    }

    /// <summary>
    /// Thrown by interpret_response when the server answers 200 but the JSON has ok false; the
    /// exception message is the server's message field.
    /// </summary>
    public class Failed_to_execute : System.Exception
    {
      public BaseResponse response;
      public Failed_to_execute(BaseResponse response) : base(response.message)
      {
        this.response = response;
      }
    }
    #endregion

    #region GetAnketaNP
    public class AnketaNP
    {
      public string Name;
      public string id_MData;
      public string SNILS;
      public string INN;
      public string Email;
    }

    /// <summary>
    /// Returns the raw reply bytes. id_MData is inserted into the query string without URL
    /// encoding, so it must already be URL-safe.
    /// </summary>
    public byte[] GetAnketaNP(string id_MData)
    {
      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(string.Format("{0}/GetAnketaNP?id={1}", base_url, id_MData));
      setup_proxy_if_needed(r);
      r.Method = "GET";
      if (!string.IsNullOrEmpty(access_token))
      {
        r.Headers.Add("gartaro-datamart-access-token", access_token);
      }

      return read_binary_stream(r);
    }

    /// <summary>
    /// query is not URL-encoded either, so a character such as &amp; or # in it changes the request
    /// URL.
    /// </summary>
    public AnketaNP[] GetAnketaNPList(string query)
    {
      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(string.Format("{0}/GetAnketaNPList?q={1}", base_url, query));
      setup_proxy_if_needed(r);
      r.Method = "GET";
      if (!string.IsNullOrEmpty(access_token))
      {
        r.Headers.Add("gartaro-datamart-access-token", access_token);
      }

      HttpStatusCode status;
      string json = read_string_stream(r, out status);
      // A non-200 reply is reported with its body so the caller can see the server's text.
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not get!", status, json);
      }

      JavaScriptSerializer js = new JavaScriptSerializer();
      // A JSON array of objects maps onto AnketaNP[], each key filling the field of the same name.
      return js.Deserialize<AnketaNP[]>(json);
    }

    #endregion

    /// <summary>
    /// Inherits from Должник, so each item also receives ИНН, СНИЛС, ОГРН and Наименование from the
    /// JSON.
    /// </summary>
    public class ProcedureStart : Должник
    {
      public string CaseNumber;
      public string Адрес;
      public string Суд;
      public string m_INN;
      public string m_efrsbNumber;
    }
    public ProcedureStart[] GetProcedureStarts()
    {
      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(string.Format("{0}/GetProcedureStarts", base_url));
      setup_proxy_if_needed(r);
      r.Method = "GET";
      if (!string.IsNullOrEmpty(access_token))
      {
        r.Headers.Add("gartaro-datamart-access-token", access_token);
      }

      HttpStatusCode status;
      string json = read_string_stream(r, out status);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not get!", status, json);
      }

      JavaScriptSerializer js = new JavaScriptSerializer();
      // Newtonsoft.Json does the parsing here; JSON property names, Cyrillic ones included, are
      // matched to the field names.
      return Newtonsoft.Json.JsonConvert.DeserializeObject<ProcedureStart[]>(json);
    }
    #region Auth
    /// <summary>
    /// Shared by both Auth overloads: POSTs a form body, requires status 200 and a JSON object with
    /// a string "token", and only then overwrites access_token.
    /// </summary>
    void do_auth(string url, string post_body)
    {
      // ASCII is enough because both callers pass text made of URL-encoded values, which contain
      // only ASCII characters.
      byte[] P = (new ASCIIEncoding()).GetBytes(post_body);
      HttpStatusCode status;
      string body = post_prepared(url, P, out status);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not auth!", status, body);
      }

      JavaScriptSerializer ser = new JavaScriptSerializer();
      Dictionary<string, object> A = null;
      object AT;
      try
      {
        // A JSON object deserializes to Dictionary<string, object>; a body of "null" yields null,
        // which the check below rejects.
        A = (Dictionary<string, object>)ser.DeserializeObject(body);
      }
      catch (Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }

      // The token must be a JSON string: {"token":123} gives an int and {} gives no key, and both
      // end in "Can not find access_token!".
      if (null == A
      || !A.TryGetValue("token", out AT) || typeof(string) != AT.GetType()
      )
      {
        throw new Exception("Can not find access_token!", status, body);
      }

      this.access_token = (string)AT;
    }

    public class Идентифицирующие_реквизиты_должника
    {
      public string ИНН;
      public string СНИЛС;
      public string ОГРН;
      /// <summary>
      /// Copies field by field into an existing object, which must be non-null; Должник.CopyFromTo
      /// calls this first and then adds Наименование.
      /// </summary>
      public static void CopyFromTo(Идентифицирующие_реквизиты_должника from, Идентифицирующие_реквизиты_должника to)
      {
        to.ИНН = from.ИНН;
        to.СНИЛС = from.СНИЛС;
        to.ОГРН = from.ОГРН;
      }
    }

    public class Должник : Идентифицирующие_реквизиты_должника
    {
      public string Наименование;
      public static void CopyFromTo(Должник from, Должник to)
      {
        Идентифицирующие_реквизиты_должника.CopyFromTo(from, to);
        to.Наименование = from.Наименование;
      }
    }

    public class Процедура
    {
      public string Номер_дела;
      public string Тип;
      public static void CopyFromTo(Процедура from, Процедура to)
      {
        to.Номер_дела = from.Номер_дела;
        to.Тип = from.Тип;
      }
    }

    public class GalteNorAccount
    {
      public string login;
      public string password;
      public string domain_name;
      /// <summary>
      /// Serializes the account to JSON and encrypts it. TripleDES works on 8-byte blocks with
      /// padding, so a 20-byte JSON becomes 24 bytes, which is 32 Base64 characters. UrlEncode then
      /// escapes +, / and = so the result can sit in a query string as manager[bt].
      /// </summary>
      public string Encrypt()
      {
        JavaScriptSerializer js = new JavaScriptSerializer();
        string text = js.Serialize(this);
        const string store_key = "BTAC_KEY_PLACEHOLDER_24B";
        TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
        // A TripleDES key must be 16 or 24 bytes long, or setting Key throws, so the ASCII length
        // of the constant matters.
        des.Key = ASCIIEncoding.ASCII.GetBytes(store_key);
        des.Mode = CipherMode.ECB;
        byte[] A = UTF8Encoding.UTF8.GetBytes(text);
        return HttpUtility.UrlEncode(Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(A, 0, A.Length)));
      }
    }

    /// <summary>
    /// Identity fields that travel inside Auth_info; the Manager subclass adds an account that
    /// Upload encrypts separately.
    /// </summary>
    public class Manager_for_auth
    {
      public string name;
      public string surname;
      public string patronymic;
      public string efrsb_number;
      public string inn;
    }
    public class Manager : Manager_for_auth
    {
      public GalteNorAccount GalteNorAccount;
    }

    public class Auth_info
    {
      public string license_token;
      public string ContractNumber;
      public string time;
      public Manager_for_auth manager;

      /// <summary>
      /// Same scheme as GalteNorAccount.Encrypt (JSON, UTF-8, TripleDES-ECB, Base64, URL encoding),
      /// but the key comes from the caller, so each entry point can use its own key.
      /// </summary>
      public string Encrypt(string key)
      {
        JavaScriptSerializer js = new JavaScriptSerializer();
        string text = js.Serialize(this);
        TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
        des.Key = ASCIIEncoding.ASCII.GetBytes(key);
        des.Mode = CipherMode.ECB;
        byte[] A = UTF8Encoding.UTF8.GetBytes(text);
        return HttpUtility.UrlEncode(Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(A, 0, A.Length)));
      }
    }
    /// <summary>
    /// Builds the encrypted auth argument. A missing time defaults to DateTime.Now.
    /// ConvertTimeToUtc treats Local and Unspecified values as local time, so on a machine 3 hours
    /// ahead of UTC, a local 12:00 becomes 09:00 with a Z suffix in the "o" round-trip format. A
    /// null manager is serialized as null inside the JSON.
    /// </summary>
    private static string get_auth_arg_from_vars(string license_token, string ContractNumber, Manager_for_auth manager, DateTime? time, string store_key)
    {
      if (!time.HasValue) time = DateTime.Now;
      string A = (new Auth_info
      {
        license_token = license_token,
        ContractNumber = ContractNumber,
        time = TimeZoneInfo.ConvertTimeToUtc(time.Value).ToString("o"),
        manager = manager
      }.Encrypt(store_key));
      return A;
    }

    /// <summary>
    /// License-based login: encrypts the credentials with its own key and posts them as the form
    /// field auto.
    /// </summary>
    public void Auth(string license_token, string ContractNumber, Manager_for_auth manager = null, DateTime? time = null)
    {
      const string store_key = "AUTH_KEY_PLACEHOLDER_24B";
      string A = get_auth_arg_from_vars(license_token, ContractNumber, manager, time, store_key);
      // In test mode time.Value is read directly, so a non-null time is required there; it is sent
      // unencrypted in the URL as well.
      string url = !test_mode ? string.Format("{0}/Auth", base_url) : string.Format("{0}/Auth?use-test-time={1}", base_url, TimeZoneInfo.ConvertTimeToUtc(time.Value).ToString("o"));
      // Encrypt already URL-encodes its output, so this second encoding means that form decoding
      // on the server yields the once-encoded Base64 text.
      string post_body = "auto=" + HttpUtility.UrlEncode(A);
      do_auth(url, post_body);
    }

    /// <summary>
    /// Makes no request: it returns the URL-encoded argument for a link built elsewhere, encrypted
    /// with a key different from the one Auth uses.
    /// </summary>
    public static string PrepareUrlArgument_auth(string license_token, string ContractNumber, Manager_for_auth manager = null, DateTime? time = null)
    {
      const string store_key = "URLA_KEY_PLACEHOLDER_24B";
      return get_auth_arg_from_vars(license_token, ContractNumber, manager, time, store_key);
    }

    /// <summary>
    /// Password-based login: login and category go into the URL without encoding, while the
    /// password is URL-encoded into the POST body.
    /// </summary>
    public void Auth(string login, string password, string category)
    {
      string url = string.Format("{0}/Auth?login={1}&category={2}", base_url, login, category);
      string post_body = "password=" + HttpUtility.UrlEncode(password);
      do_auth(url, post_body);
    }
    #endregion Auth

    public class Debtor_id_info
    {
      public string inn;
      /// <summary>
      /// Unlike the other fields in these classes, this one can hold either of two registration
      /// numbers, as its comment says.
      /// </summary>
      public string ogrn; // в том числе ОГРНИП
      public string snils;
    }
    public class Debtor : Debtor_id_info
    {
      public string name;
    }
    public class Procedure
    {
      public string case_number;
      public string type;
    }
    /// <summary>
    /// Nested objects are created up front so buld_url_and_post_body_from_iu can dereference them
    /// without null checks.
    /// </summary>
    public class UploadInfo_base
    {
      public string GartaroVersion = null;
      public Manager manager = new Manager();
      public Debtor debtor = new Debtor();
      public Procedure procedure = new Procedure();
    }

    public class UploadInfo : UploadInfo_base
    {
      public bool allow_ctb;
      /// <summary>
      /// Leaving zipped_content null makes Upload send an empty body typed application/null.
      /// </summary>
      public byte[] zipped_content = null;
      public string Content_hash = null;
    }

    /// <summary>
    /// Appends query parameters only; the name mentions a post body, but nothing is written to one.
    /// Each parameter starts with &amp;, so the builder must already contain "?" and a first
    /// parameter. A null field value becomes an empty parameter ("&amp;manager[name]="), because
    /// UrlEncode(null) returns null and Append of a null string appends nothing. gartaro-version is
    /// appended without encoding.
    /// </summary>
    void buld_url_and_post_body_from_iu(UploadInfo_base u, StringBuilder url_fmt)
    {
      if (!string.IsNullOrEmpty(u.GartaroVersion))
      { // Content-independent
        url_fmt.Append("&gartaro-version=").Append(u.GartaroVersion);
      }
      url_fmt.Append(@"&manager[name]=").Append(HttpUtility.UrlEncode(u.manager.name));
      url_fmt.Append(@"&manager[surname]=").Append(HttpUtility.UrlEncode(u.manager.surname));
      url_fmt.Append(@"&manager[patronymic]=").Append(HttpUtility.UrlEncode(u.manager.patronymic));
      url_fmt.Append(@"&manager[efrsb_number]=").Append(HttpUtility.UrlEncode(u.manager.efrsb_number));
      // Manager inn and the encrypted account are optional and are left out entirely when absent;
      // the debtor and procedure fields are always sent.
      if (!string.IsNullOrEmpty(u.manager.inn))
      {
        url_fmt.Append(@"&manager[inn]=").Append(HttpUtility.UrlEncode(u.manager.inn));
      }
      if (u.manager.GalteNorAccount != null)
      {
        url_fmt.Append(@"&manager[bt]=").Append(u.manager.GalteNorAccount.Encrypt());
      }

      url_fmt.Append(@"&debtor[name]=").Append(HttpUtility.UrlEncode(u.debtor.name));
      url_fmt.Append(@"&debtor[inn]=").Append(HttpUtility.UrlEncode(u.debtor.inn));
      url_fmt.Append(@"&debtor[ogrn]=").Append(HttpUtility.UrlEncode(u.debtor.ogrn));
      url_fmt.Append(@"&debtor[snils]=").Append(HttpUtility.UrlEncode(u.debtor.snils));

      url_fmt.Append(@"&procedure[type]=").Append(HttpUtility.UrlEncode(u.procedure.type));
      url_fmt.Append(@"&procedure[case_number]=").Append(HttpUtility.UrlEncode(u.procedure.case_number));
    }

    #region Загрузка протокола
    /// <summary>
    /// Signature holds Base64 of the TripleDES-encrypted JSON of UploadInternalAnswer.
    /// </summary>
    public class UploadInternalResponseBody
    {
      public string Signature;
    }

    public class Constraints_problem
    {
      public string type;
      public string details;
    }

    public class Constraints_parameters
    {
      public Manager_for_auth manager = new Manager_for_auth();
      public Debtor debtor = new Debtor();
      public Procedure procedure = new Procedure();
    }

    /// <summary>
    /// Server-side checks of an upload: the parameters it recognised and a list of problems, each
    /// with a type and details.
    /// </summary>
    public class Constraints
    {
      public Constraints_parameters parameters;
      public List<Constraints_problem> problems;
    }

    /// <summary>
    /// The decrypted answer; its fields are renamed when copied: digest becomes login, subject
    /// becomes password, text becomes error_text.
    /// </summary>
    public class UploadInternalAnswer
    {
      public string digest;
      public string subject;
      public string text;
      public Constraints constraints;
    }
    public class UploadResponce
    {
      public string login;
      public string password;
      public string error_text;
      public Constraints constraints;
      /// <summary>
      /// Decodes in two stages: the outer JSON gives Signature, which is Base64-decoded, decrypted
      /// with a fixed key, read as UTF-8 and parsed again as UploadInternalAnswer. The JSON errors
      /// in both stages are rethrown with the offending text in the message.
      /// </summary>
      public UploadResponce(string response_body)
      {
        JavaScriptSerializer js = new JavaScriptSerializer();
        UploadInternalResponseBody rb;
        try
        {
          rb = js.Deserialize<UploadInternalResponseBody>(response_body);
        }
        catch (System.Exception e)
        {
          throw new System.Exception("can not deserialize json: " + response_body, e);
        }

        // unmask body.Signature
        const string store_key = "SIGN_KEY_PLACEHOLDER_24B";
        TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
        des.Key = ASCIIEncoding.ASCII.GetBytes(store_key);
        des.Mode = CipherMode.ECB;

        // No URL decoding here, unlike the encrypting side: the JSON carries plain Base64.
        byte[] inp = Convert.FromBase64String(rb.Signature);
        // Decryption must use the same key, ECB mode and default padding as the server's
        // encryption, or TransformFinalBlock fails on the padding.
        byte[] outp = des.CreateDecryptor().TransformFinalBlock(inp, 0, inp.Length);
        string answer_text = System.Text.UTF8Encoding.UTF8.GetString(outp);

        UploadInternalAnswer ans;
        try
        {
          ans = js.Deserialize<UploadInternalAnswer>(answer_text);
        }
        catch (System.Exception e)
        {
          throw new System.Exception("can not deserialize json: " + answer_text, e);
        }

        this.login = ans.digest;
        this.password = ans.subject;
        this.error_text = ans.text;
        this.constraints = ans.constraints;
      }
    }
    /// <summary>
    /// Called for every request before it is sent; nothing is cached, so proxy field changes apply
    /// to the next call.
    /// </summary>
    void setup_proxy_if_needed(HttpWebRequest r)
    {
      if (!string.IsNullOrEmpty(proxy_host))
      {
        WebProxy P = new WebProxy(proxy_host, proxy_port);
        if (!string.IsNullOrEmpty(proxy_login))
        {
          P.Credentials = new NetworkCredential(proxy_login, proxy_password);
        }
        r.Proxy = P;
      }
    }
    /// <summary>
    /// The token is passed in explicitly; callers pass access_token, and a null or empty token
    /// sends no header.
    /// </summary>
    private string get_prepared(string url, out HttpStatusCode status, string token = null)
    {
      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(url);
      setup_proxy_if_needed(r);
      r.Method = "GET";
      if (!string.IsNullOrEmpty(token))
      {
        r.Headers.Add("gartaro-datamart-access-token", token);
      }

      return read_string_stream(r, out status);
    }
    /// <summary>
    /// Sends a POST and returns the reply text with its status. A null or empty payload gets
    /// ContentLength 0 and no request stream is opened; otherwise ContentLength must be set before
    /// GetRequestStream, as here.
    /// </summary>
    private string post_prepared(string url, byte[] P, out HttpStatusCode status, string content_type = "application/x-www-form-urlencoded", string token = null)
    {
      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(url);
      setup_proxy_if_needed(r);

      r.Method = "POST";
      r.ContentType = content_type;
      if (!string.IsNullOrEmpty(token))
      {
        r.Headers.Add("gartaro-datamart-access-token", token);
      }

      if (null == P || 0 == P.Length)
      {
        r.ContentLength = 0;
      }
      else
      {
        r.ContentLength = P.Length;
        using (Stream S = r.GetRequestStream())
        {
          S.Write(P, 0, P.Length);
          S.Flush();
          S.Close();
        }
      }

      return read_string_stream(r, out status);
    }
    /// <summary>
    /// Reads the whole reply body as bytes. Without a Content-Length header the stream is copied to
    /// its end; with one, a buffer of exactly that size is filled in a loop, because Read may
    /// return fewer bytes than asked.
    /// </summary>
    private static byte[] read_binary_stream(HttpWebRequest r)
    {
      using (HttpWebResponse webResponse = (HttpWebResponse)r.GetResponse())
      {
        using (Stream R = webResponse.GetResponseStream())
        {
          HttpStatusCode status = webResponse.StatusCode;
          // A non-200 body is read as UTF-8 text (at most 100 lines) and thrown together with the
          // status.
          if (HttpStatusCode.OK != status)
          {
            using (StreamReader SR = new StreamReader(R, System.Text.Encoding.UTF8))
            {
              string body = read_out_stream(SR);
              throw new Exception("Can not read binary stream!", status, body);
            }
          }

          if (string.IsNullOrEmpty(webResponse.Headers[HttpResponseHeader.ContentLength]))
          {
            MemoryStream M = new MemoryStream();
            R.CopyTo(M);
            return M.ToArray();
          }
          {
            // The block below runs only when the header is present, since the branch above
            // returns. For a header of 1000, reads of 600 and then 400 complete the buffer, while
            // 600 followed by 0 stops early and throws EndOfStreamException.
            int hsz = int.Parse(webResponse.Headers[HttpResponseHeader.ContentLength]);
            {
              byte[] B = new byte[hsz];
              {
                int offset = 0;
                while (offset < hsz)
                {
                  int n = R.Read(B, offset, hsz - offset);
                  if (n <= 0) break;
                  offset += n;
                }
                if (offset < hsz) throw new EndOfStreamException();
                return B;
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// The status is captured before the body is read, and read_out_stream chooses a full or
    /// truncated read from it.
    /// </summary>
    private static string read_string_stream(HttpWebRequest r, out HttpStatusCode status)
    {
      using (HttpWebResponse webResponse = (HttpWebResponse)r.GetResponse())
      {
        using (Stream R = webResponse.GetResponseStream())
        {
          using (StreamReader SR = new StreamReader(R, System.Text.Encoding.UTF8))
          {
            status = webResponse.StatusCode;
            return read_out_stream(status, SR);
          }
        }
      }
    }
    private static string read_out_stream(StreamReader SR)
    {
      StringBuilder SB = new StringBuilder();
      for (int I = 0; I < 100; I++)
      {
        string L = SR.ReadLine();
        if (null == L) break;
        SB.AppendLine(L);
      }
      return SB.ToString();
    }
    /// <summary>
    /// A 200 reply is read in full; any other status is cut to 100 lines, since it only feeds an
    /// exception message.
    /// </summary>
    private static string read_out_stream(HttpStatusCode status, StreamReader SR)
    {
      if (HttpStatusCode.OK != status)
      {
        return read_out_stream(SR);
      }
      else
      {
        return SR.ReadToEnd();
      }
    }
    /// <summary>
    /// Uploads procedure data: the query string starts with ctb_allow and the shared parameters
    /// follow, with the optional zip archive as the POST body. The reply is then decoded by
    /// UploadResponce.
    /// </summary>
    public UploadResponce Upload(UploadInfo u)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.Append(base_url).Append(@"/UploadProcedureInfo?ctb_allow=").Append(u.allow_ctb ? @"true" : @"false");
      buld_url_and_post_body_from_iu((UploadInfo_base)u, url_fmt);
      if (!string.IsNullOrEmpty(u.Content_hash))
      { // Content-dependent
        // The hash is appended without URL encoding, so it must consist of URL-safe characters.
        url_fmt.Append("&content-hash=").Append(u.Content_hash);
      }

      // With no archive, post_prepared sends an empty body, and this type marks the POST as
      // carrying no content.
      string mime_type = null == u.zipped_content ? @"application/null" : "application/zip";

      HttpStatusCode status;
      string body = post_prepared(url_fmt.ToString(), u.zipped_content, out status, mime_type, access_token);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not upload!", status, body);
      }
      try
      {
        return new UploadResponce(body);
      }
      catch (Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }
    }
    #endregion

    #region  Regular Call Exposure Result
    /// <summary>
    /// Common reply shape: interpret_response throws Failed_to_execute when ok is false, using
    /// message as the text.
    /// </summary>
    public class BaseResponse
    {
      public bool ok;
      public string message;
    }
    public class DeleteAssemblyResponse : BaseResponse
    {
      /// <summary>
      /// Returned by DeleteAssembly, which checks only ok and discards this flag.
      /// </summary>
      public bool id_Meeting_can_be_forgotten;
    }
    public class CreateAssemblyResponse : BaseResponse
    {
      public string id_Meeting;
    }
    #endregion

    #region Экспозиция

    /// <summary>
    /// Sends the assets as UTF-8 JSON. Unlike interpret_response, this method does not check ok, so
    /// a reply with ok false is returned to the caller as is.
    /// </summary>
    public BaseResponse StoreExposureAssets(string id_MProcedure, Имущество_для_экспозиции имущество)
    {
      StringBuilder url_fmt = new StringBuilder();
      // id_MProcedure is appended without encoding.
      url_fmt.Append(base_url).Append("/StoreExposureAssets?id_MProcedure=").Append(id_MProcedure);
      string mime_type = @"application/json; utf-8";
      JavaScriptSerializer js = new JavaScriptSerializer();
      string text = js.Serialize(имущество);
      byte[] P = System.Text.Encoding.UTF8.GetBytes(text);
      HttpStatusCode status;
      string body = post_prepared(url_fmt.ToString(), P, out status, mime_type, access_token);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not store!", status, body);
      }

      try
      {
        return js.Deserialize<BaseResponse>(body);
      }
      catch (System.Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }
    }

    /// <summary>
    /// Fetches asset digests in portions of at most max_portion_size (100 by default).
    /// after_ID_Object is sent only when non-empty, and the procedure is sent as the JSON body; the
    /// reply is parsed with Newtonsoft.Json.
    /// </summary>
    public Имущество_для_экспозиции_digest GetExposureAssetDigestsOrderedBy_ID_Object(Процедура_над_должником процедура_над_должником, string after_ID_Object = null, int max_portion_size = 100)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.Append(base_url).Append("/GetExposureAssetDigestsOrderedBy_ID_Object?max_portion_size=").Append(max_portion_size);
      if (!string.IsNullOrEmpty(after_ID_Object))
      {
        url_fmt.Append(@"&after_ID_Object=").Append(after_ID_Object);
      }

      string mime_type = @"application/json; utf-8";
      JavaScriptSerializer js = new JavaScriptSerializer();
      string text = js.Serialize(процедура_над_должником);
      byte[] P = System.Text.Encoding.UTF8.GetBytes(text);
      HttpStatusCode status;
      string body = post_prepared(url_fmt.ToString(), P, out status, mime_type, access_token);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not get exsposure!", status, body);
      }

      try
      {
        return Newtonsoft.Json.JsonConvert.DeserializeObject<Имущество_для_экспозиции_digest>(body);
      }
      catch (System.Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }
    }

    /// <summary>
    /// Posts the document's raw bytes as the body; only FileName is URL-encoded, ID_Object and
    /// id_MProcedure are not. A null or empty content is sent as an empty body.
    /// </summary>
    public void StoreExposureDocument(string id_MProcedure, Документ_для_экспозиции_на_загрузку документ)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.Append(base_url).Append("/StoreExposureDocument?id_MProcedure=").Append(id_MProcedure);
      url_fmt.Append("&ID_Object=").Append(документ.ID_Object);
      url_fmt.Append("&FileName=").Append(HttpUtility.UrlEncode(документ.filename));
      string mime_type = @"application/x-binary";
      HttpStatusCode status;
      string body = post_prepared(url_fmt.ToString(), документ.content, out status, mime_type, access_token);
      interpret_response(status, body, "StoreExposureDocument");
    }

    /// <summary>
    /// The file names go as a JSON array body, e.g. a list of "a.pdf" and "b.pdf" becomes
    /// ["a.pdf","b.pdf"]; interpret_response then requires both status 200 and ok true.
    /// </summary>
    public void DeleteExposureDocuments(string id_MProcedure, string ID_Object, List<string> filename_документов)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.Append(base_url).Append("/DeleteExposureDocuments?id_MProcedure=").Append(id_MProcedure);
      url_fmt.Append("&ID_Object=").Append(ID_Object);
      string mime_type = @"application/json; utf-8";
      JavaScriptSerializer js = new JavaScriptSerializer();
      string text = js.Serialize(filename_документов);
      byte[] P = System.Text.Encoding.UTF8.GetBytes(text);
      HttpStatusCode status;
      string body = post_prepared(url_fmt.ToString(), P, out status, mime_type, access_token);
      interpret_response(status, body, "DeleteExposureDocuments");
    }

    #endregion Экспозиция

    /// <summary>
    /// Reports use of a procedure. license is always sent; contract, snils, ogrn, inn and section
    /// are added only when non-empty, and none of them is URL-encoded. Only the status is checked,
    /// and the reply body is otherwise ignored.
    /// </summary>
    public void UsingProcedure(string inn, string ogrn, string snils, string ContractNumber, string license_token, string section)
    {
      StringBuilder fmt = new StringBuilder();
      fmt.Append(base_url).Append("/UsingProcedure?license=").Append(license_token);
      if (!string.IsNullOrEmpty(ContractNumber))
        fmt.Append("&contract=").Append(ContractNumber);
      if (!string.IsNullOrEmpty(snils))
        fmt.Append("&snils=").Append(snils);
      if (!string.IsNullOrEmpty(ogrn))
        fmt.Append("&ogrn=").Append(ogrn);
      if (!string.IsNullOrEmpty(inn))
        fmt.Append("&inn=").Append(inn);
      if (!string.IsNullOrEmpty(section))
        fmt.Append("&section=").Append(section);

      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(fmt.ToString());
      setup_proxy_if_needed(r);
      r.Method = "GET";

      if (!string.IsNullOrEmpty(access_token))
      {
        r.Headers.Add("gartaro-datamart-access-token", access_token);
      }

      HttpStatusCode status;
      string body = read_string_stream(r, out status);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Unsuccessefull sending UsingProcedure!", status, body);
      }
    }

    #region  Calc SubLevel
    /// <summary>
    /// Query input: both values are URL-encoded into GetSubLevelInformation.
    /// </summary>
    public class SubLevelInfo
    {
      public string addres;
      public string start_date;
    }

    /// <summary>
    /// Amounts are kept as the strings the server sends; no numeric parsing happens on this side.
    /// </summary>
    public class SubLevelBase
    {
      public string common_sum;
      public string employable_sum;
      public string infant_sum;
      public string pensioner_sum;
      public SubLevel_Reglament[] reglament;
    }
    public class SubLevelResponce : SubLevelBase
    {
      public string region;
      /// <summary>
      /// Parses the server's capitalized keys (Common, Employable, ...) and copies them into the
      /// lower-case public fields through the constructor.
      /// </summary>
      public static SubLevelResponce ParseSubLevelResponse(string response_body)
      {
        JavaScriptSerializer js = new JavaScriptSerializer();
        SubLevelInternalResponseBody rb;
        try
        {
          rb = js.Deserialize<SubLevelInternalResponseBody>(response_body);
        }
        catch (System.Exception e)
        {
          throw new System.Exception("can not deserialize json: " + response_body, e);
        }

        return new SubLevelResponce(rb);
      }

      /// <summary>
      /// Builds a map keyed by each entry's Region. Dictionary.Add throws when two entries share a
      /// Region or when a Region is null, so a reply listing the same region twice fails as a
      /// whole.
      /// </summary>
      public static System.Collections.Generic.IDictionary<string, SubLevelBase> ParseSubLevelsResponse(string response_body)
      {
        JavaScriptSerializer js = new JavaScriptSerializer();
        SubLevelInternalResponseBody[] rb_array;
        try
        {
          rb_array = js.Deserialize<SubLevelInternalResponseBody[]>(response_body);
        }
        catch (System.Exception e)
        {
          throw new System.Exception("can not deserialize json: " + response_body, e);
        }

        Dictionary<string, SubLevelBase> result = new Dictionary<string, SubLevelBase>();
        foreach (SubLevelInternalResponseBody rb in rb_array)
        {
          result.Add(rb.Region, new SubLevelResponce(rb));
        }

        return result;
      }

      public SubLevelResponce(SubLevelInternalResponseBody rb)
      {
        common_sum = rb.Common;
        employable_sum = rb.Employable;
        infant_sum = rb.Infant;
        pensioner_sum = rb.Pensioner;
        reglament = rb.Reglaments;
        region = rb.Region;
      }
    }

    public class SubLevel_Reglament
    {
      public string title;
      public string date;
      public string url;
    }

    public class Регламентирующий_документ
    {
      public string Текстом;
      public string Название_номер;
      public string Дата;
      public string URL;
    }

    /// <summary>
    /// Wire shape of one reply entry; property names must match the JSON keys.
    /// </summary>
    public class SubLevelInternalResponseBody
    {
      public string Common;
      public string Employable;
      public string Infant;
      public string Pensioner;
      public SubLevel_Reglament[] Reglaments;
      public string Region;
    }

    public SubLevelResponce GetSubLevel(SubLevelInfo s)
    {
      StringBuilder url_fmt = new StringBuilder();
      // Every parameter, including the first, starts with &, so the URL reads
      // "?&addres=...&date=...".
      url_fmt.Append(base_url).Append(@"/GetSubLevelInformation?");

      url_fmt.Append("&addres=").Append(HttpUtility.UrlEncode(s.addres));
      url_fmt.Append("&date=").Append(HttpUtility.UrlEncode(s.start_date));
      string url = url_fmt.ToString();
      HttpStatusCode status;
      string body = get_prepared(url, out status, access_token);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not get!", status, body);
      }

      try
      {
        return SubLevelResponce.ParseSubLevelResponse(body);
      }
      catch (Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }
    }

    /// <summary>
    /// Returns one reply per region for the given date, keyed by region name.
    /// </summary>
    public System.Collections.Generic.IDictionary<string, SubLevelBase> GetAllSubLevels(string start_date)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.Append(base_url).Append(@"/GetAllSubLevelsInformation?");

      url_fmt.Append("&date=").Append(HttpUtility.UrlEncode(start_date));
      string url = url_fmt.ToString();
      HttpStatusCode status;
      string body = get_prepared(url, out status, access_token);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not get!", status, body);
      }

      try
      {
        return SubLevelResponce.ParseSubLevelsResponse(body);
      }
      catch (Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }
    }

    #endregion Calc SubLevel

    #region Рабочики календари

    public class Регион
    {
      public string ОКАТО;
      public string Наименование;
    }
    /// <summary>
    /// One array of days per month, filled by name from the JSON keys.
    /// </summary>
    public class Дни_рабочего_календаря
    {
      public День_рабочего_календаря[] Январь;
      public День_рабочего_календаря[] Февраль;
      public День_рабочего_календаря[] Март;
      public День_рабочего_календаря[] Апрель;
      public День_рабочего_календаря[] Май;
      public День_рабочего_календаря[] Июнь;
      public День_рабочего_календаря[] Июль;
      public День_рабочего_календаря[] Август;
      public День_рабочего_календаря[] Сентябрь;
      public День_рабочего_календаря[] Октябрь;
      public День_рабочего_календаря[] Ноябрь;
      public День_рабочего_календаря[] Декабрь;
    }

    public class Рабочий_календарь
    {
      public int Год;
      public Регион Регион;
      public int Revision;
      public Дни_рабочего_календаря Дни_календаря;
    }

    public class День_рабочего_календаря
    {
      public string день;
      public string рабочий;
    }
    /// <summary>
    /// Downloads working calendars, optionally filtered. Each filter is appended with a trailing
    /// &amp;: revision 5 and year 10 give "?revision-greater-than=5&amp;year-greater-than=10&amp;",
    /// and with no filters the URL ends in "?".
    /// </summary>
    public Рабочий_календарь[] Получить_рабочие_календари(int? revision_greater_than = null, int? year_greater_than = null)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.AppendFormat(@"{0}/GetWcalendar?", base_url);
      if (revision_greater_than.HasValue)
      {
        url_fmt.AppendFormat(@"revision-greater-than={0}&", revision_greater_than);
      }
      if (year_greater_than.HasValue)
      {
        url_fmt.AppendFormat(@"year-greater-than={0}&", year_greater_than);
      }

      HttpWebRequest r = (HttpWebRequest)WebRequest.Create(url_fmt.ToString());
      setup_proxy_if_needed(r);
      r.Method = "GET";
      if (!string.IsNullOrEmpty(access_token))
      {
        r.Headers.Add("gartaro-datamart-access-token", access_token);
      }

      HttpStatusCode status;
      string json = read_string_stream(r, out status);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not GetWcalendar!", status, json);
      }

      JavaScriptSerializer js = new JavaScriptSerializer();
      // The calendar and its nested classes, with their Cyrillic member names, are parsed by
      // Newtonsoft.Json.
      return Newtonsoft.Json.JsonConvert.DeserializeObject<Рабочий_календарь[]>(json);
    }
    #endregion

    #region Exposure recipients
    /// <summary>
    /// Plain GET with the token; a non-200 status and a JSON parse failure both surface as
    /// Client.Exception, the latter with the parser error inside.
    /// </summary>
    public List<ExposureRecipientPro> GetExposureRecipientProList()
    {
      string url = base_url + "/GetExposureRecipientProList";
      HttpStatusCode status;
      string body = get_prepared(url, out status, access_token);
      if (HttpStatusCode.OK != status)
      {
        throw new Exception("Can not get!", status, body);
      }

      try
      {
        JavaScriptSerializer ser = new JavaScriptSerializer();
        return ser.Deserialize<List<ExposureRecipientPro>>(body);
      }
      catch (Exception e)
      {
        throw new Exception("Can not parse response!", status, body, e);
      }
    }
    #endregion

    #region Assembly

    public class Timespan
    {
      public string start;
      public string end;
    }

    public class ReviewData
    {
      public string date;
      public Timespan time = new Timespan();
      public string address;
    }

    public class Review
    {
      public ReviewData data = new ReviewData();
      public ReviewData result = new ReviewData();
    }

    /// <summary>
    /// Nested objects are created up front so CreateAssembly can read m.review.data.time and
    /// similar paths without null checks.
    /// </summary>
    public class MeetingInfo
    {
      public string date;
      public string time;
      public string procedure_type;
      public string case_number;
      public string debtor_address;
      public string manager_phone;
      public Review review = new Review();
      public Debtor debtor = new Debtor();
    }

    /// <summary>
    /// Sends the meeting as a form-encoded body with bracketed keys, which the server can read as
    /// nested arrays. The Cyrillic keys are appended as they are, and the body is converted to
    /// UTF-8 bytes, while every value is URL-encoded. The returned id comes from
    /// CreateAssemblyResponse after the ok check.
    /// </summary>
    public string CreateAssembly(MeetingInfo m)
    {
      string url = string.Format("{0}/CreateAssembly", base_url);

      StringBuilder post_body = new StringBuilder();
      Debtor d = m.debtor;
      post_body.Append(@"Meeting[Должник][Наименование]=").Append(HttpUtility.UrlEncode(d.name));
      post_body.Append(@"&Meeting[Должник][ИНН]=").Append(HttpUtility.UrlEncode(d.inn));
      post_body.Append(@"&Meeting[Должник][ОГРН]=").Append(HttpUtility.UrlEncode(d.ogrn));
      post_body.Append(@"&Meeting[Должник][СНИЛС]=").Append(HttpUtility.UrlEncode(d.snils));

      post_body.Append(@"&Meeting[Ознакомление][С_материалами][С_даты]=").Append(HttpUtility.UrlEncode(m.review.data.date));
      post_body.Append(@"&Meeting[Ознакомление][С_материалами][Время][Начало]=").Append(HttpUtility.UrlEncode(m.review.data.time.start));
      post_body.Append(@"&Meeting[Ознакомление][С_материалами][Время][Конец]=").Append(HttpUtility.UrlEncode(m.review.data.time.end));
      post_body.Append(@"&Meeting[Ознакомление][С_материалами][Адрес]=").Append(HttpUtility.UrlEncode(m.review.data.address));

      post_body.Append(@"&Meeting[Ознакомление][С_результатами][До_даты]=").Append(HttpUtility.UrlEncode(m.review.result.date));
      post_body.Append(@"&Meeting[Ознакомление][С_результатами][Время][Начало]=").Append(HttpUtility.UrlEncode(m.review.result.time.start));
      post_body.Append(@"&Meeting[Ознакомление][С_результатами][Время][Конец]=").Append(HttpUtility.UrlEncode(m.review.result.time.end));
      post_body.Append(@"&Meeting[Ознакомление][С_результатами][Адрес]=").Append(HttpUtility.UrlEncode(m.review.result.address));

      post_body.Append(@"&Meeting[Дата_заседания]=").Append(HttpUtility.UrlEncode(m.date));
      post_body.Append(@"&Meeting[Время_заседания]=").Append(HttpUtility.UrlEncode(m.time));

      post_body.Append(@"&procedure_type=").Append(HttpUtility.UrlEncode(m.procedure_type));
      post_body.Append(@"&case_number=").Append(HttpUtility.UrlEncode(m.case_number));
      post_body.Append(@"&debtor_address=").Append(HttpUtility.UrlEncode(m.debtor_address));
      post_body.Append(@"&manager_phone=").Append(HttpUtility.UrlEncode(m.manager_phone));

      string mime_type = @"application/x-www-form-urlencoded";
      HttpStatusCode status;
      string body = post_prepared(url, Encoding.UTF8.GetBytes(post_body.ToString()), out status, mime_type, access_token);
      var resp = interpret_response<CreateAssemblyResponse>(status, body, "CreateAssembly");
      return resp.id_Meeting;
    }

    /// <summary>
    /// Shared reply check: it requires status 200, parses the body as T and throws
    /// Failed_to_execute when ok is false. Parse errors of any type are caught here and wrapped
    /// with the caller's name.
    /// </summary>
    private T interpret_response<T>(HttpStatusCode status, string body, string caller_name) where T : BaseResponse
    {
      if (HttpStatusCode.OK != status)
      {
        throw new Exception(string.Format("Can not {0}!", caller_name), status, body);
      }
      JavaScriptSerializer ser = new JavaScriptSerializer();
      T resp = null;
      try
      {
        resp = ser.Deserialize<T>(body);
      }
      catch (System.Exception e)
      {
        throw new Exception(string.Format("can not parse response of {0}!", caller_name), status, body, e);
      }
      if (!resp.ok)
      {
        throw new Client.Failed_to_execute(resp);
      }
      return resp;
    }
    /// <summary>
    /// For calls that need only the ok check and no extra reply fields.
    /// </summary>
    private BaseResponse interpret_response(HttpStatusCode status, string body, string caller_name)
    {
      return interpret_response<BaseResponse>(status, body, caller_name);
    }

    /// <summary>
    /// Deletes by id with an empty POST body; id is appended without encoding, after "?&amp;" like
    /// the other builders. Only ok is checked.
    /// </summary>
    public void DeleteAssembly(string id)
    {
      StringBuilder url_fmt = new StringBuilder();
      url_fmt.Append(base_url).Append("/DeleteAssembly?");
      url_fmt.Append("&id=").Append(id);
      string mime_type = @"application/null";
      HttpStatusCode status;
      string body = post_prepared(url_fmt.ToString(), null, out status, mime_type, access_token);
      interpret_response<DeleteAssemblyResponse>(status, body, "DeleteAssembly");
    }

    #endregion Assembly

  }
}
