/*
 * Orders account statements from a remote service, polls each ordered statement by id, and
 * confirms receipt with a DELETE to the same address. Every public call runs through
 * UsingAccessToken, which gets a bearer token from auth_client when none is held, creates a fresh
 * messageId, installs the header callback, performs the request and then clears messageId. Tokens
 * are cached per manager ИНН, and assigning ау swaps in that manager's cached token. Requests are
 * XML-serialized skb wire objects, and responses must come back with status 200 before they are
 * deserialized against a list of candidate wire types.
 */
using System;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;

using log4net;
using iu=valvinia.brilevan;

namespace valvinia.brilevan
{
    public class Client: valvinia.Client, IClient
    {
        /// <summary>
        /// Candidate wire types handed to the deserializer for an order response. The skb variants
        /// differ only in the root element name and the account item element name, so the client
        /// accepts any of these layouts.
        /// </summary>
        public static readonly Type[] order_response_type_variants=new[]{
            typeof(На_заказ)
            ,typeof(skb.На_заказ1)
            ,typeof(skb.На_заказ2)
        };

        public static readonly Type[] get_response_type_variants=new[]{
            typeof(О_выписке)
            ,typeof(skb.О_выписке1)
        };

        public static readonly Type[] got_response_type_variants=new[]{
            typeof(На_получение)
            ,typeof(skb.На_получение1)
        };
        protected override string ServiceName()
        {
            return "Сервис получения выписок brilevan";
        }

        public System.Windows.Forms.IWin32Window owner = null;

        /// <summary>
        /// Cached token and its timestamp for one manager, keyed by inn in managers.
        /// </summary>
        private class manager_access
        {
            internal string token;
            internal string token_time;
            internal string inn;
        }

        /// <summary>
        /// Keyed by АУ.ИНН. Authorize adds an entry for a new ИНН and overwrites the token of an
        /// existing one.
        /// </summary>
        Dictionary<string, manager_access> managers = new Dictionary<string, manager_access>();



        АУ _АУ = null;

        public iu.АУ ау
        {
            get { return _АУ; }
            // A null manager, or one with no cached entry, clears the token so that the next call
            // re-authorizes through SafeAuthorize. A known ИНН restores its cached token without
            // contacting auth_client.
            set {
                manager_access m;
                if(value==null || !managers.TryGetValue(value.ИНН, out m))
                {
                    access_token = null;
                    access_token_time = null;
                }
                else 
                {
                    access_token = m.token;
                    access_token_time = m.token_time;
                }
                _АУ = value;
            }
        }

        public string access_token { get; set; }
        public string access_token_time { get; set; }
        public bool trace_access_token = false;

        public iu.auth.IClient auth_client { get; set; }


        public string messageId { get; private set; }

        /// <summary>
        /// When base_url is null, the built-in default address is used. Both error and verbose
        /// output go to log.Error.
        /// </summary>
        public Client(string base_url = null) : base(base_url ?? "https://corpapi-auth.sovcombank.ru/services/rest/pau-gate-service/v1/")
        {
            write_to_error_log = (txt) => {
                log.Error(txt);
            };

            write_to_verbose_log = (txt) => {
                log.Error(txt);
            };
        }

        /// <summary>
        /// Replaces the shared PrepareHeaders callback. The callback reads access_token when the
        /// headers are written, while amessageId is fixed when the callback is built.
        /// </summary>
        private void prepare_headers(string amessageId)
        {
            PrepareHeaders = (headers) =>
            {
                headers.Add($"Authorization: Bearer " + access_token);
                headers.Add($"messageId: " + amessageId);
            };
        }

        /// <summary>
        /// Asks auth_client for a token for the current manager, passing owner as the dialog
        /// parent. Then it stores the token and an "dd.MM.yyyy H:mm:ss" timestamp under _АУ.ИНН, so
        /// ау must be set first. A null token is cached too, and in that case the method returns
        /// false.
        /// </summary>
        bool Authorize()
        {
            access_token =  auth_client.Запросить_авторизацию(ау, owner);
            access_token_time = valvinia.bend.safe.DateTime.Now.ToString("dd.MM.yyyy H:mm:ss");
            manager_access m;
            if (!managers.TryGetValue(_АУ.ИНН, out m))
            {
                m = new manager_access() { inn = _АУ.ИНН };
                managers.Add(m.inn, m);
            }

            m.token = access_token;
            m.token_time = access_token_time;
            return access_token != null;
        }

        /// <summary>
        /// Re-authorizes only when no token is held. access_token_time is not consulted, so the
        /// token's age does not trigger a refresh.
        /// </summary>
        bool SafeAuthorize()
        {
            if(access_token == null) return Authorize();
            return true;
        }



        public class AuthorizationWasNotCompletedException : Exception
        {
            public AuthorizationWasNotCompletedException(string message) : base(message)
            {
            }

            public AuthorizationWasNotCompletedException(string message, Exception innerException) : base(message, innerException)
            {
            }
        }

        /// <summary>
        /// Throws AuthorizationWasNotCompletedException when no token can be obtained. Otherwise
        /// each call gets a GUID with its hyphens removed, which is 32 hex characters, as its
        /// messageId. messageId is reset in finally, so logged() reports it only while a request is
        /// in flight, including when f throws.
        /// </summary>
        TResponse UsingAccessToken<TResponse>(Func<TResponse> f)
        {
            if (!SafeAuthorize()) throw new AuthorizationWasNotCompletedException("Авторизация не была выполнена!");
            messageId = Guid.NewGuid().ToString().Replace("-","");
            try
            {
                prepare_headers(messageId);
                return f();
            }
            finally
            {
                messageId = null;
            }
        }

        protected override void trace_request(HttpWebRequest request)
        {
            base.trace_request(request);
            // The Authorization header appears in traces only when trace_access_token is true, and
            // messageId always does.
            trace_headers(request, trace_access_token? new []{ "messageId", "Authorization" } : new []{ "messageId" });
        }

        /// <summary>
        /// After base logging, adds the current messageId when one is set and reports an error
        /// event through регистрация, if a handler is assigned.
        /// </summary>
        protected override System.Exception logged(System.Exception ex)
        {
            ex=base.logged(ex);
            if(messageId!=null) write_to_error_log?.Invoke($"    messageId:{messageId}");
            регистрация?.Invoke(mod.rmyf.Событие_для_статистического_учёта.error);
            return ex;
        }

        /// <summary>
        /// Write-only hook. Callers assign a handler that receives the statistics events raised by
        /// each request and by logged().
        /// </summary>
        public Action<mod.rmyf.Событие_для_статистического_учёта> регистрация{
            private get;
            set;
        }

        /// <summary>
        /// Заказ выписки
        /// </summary>
        public На_заказ Заказать_выписки(Заказ заказ)
        {
            return UsingAccessToken(()=>{
                var url = $@"{base_url}arbitration/orderStatements";
                // Only the per-debtor orders are copied into the wire request, because Заказ1
                // carries no manager element.
                var skbЗаказ = valvinia.format.CopyFrom<Заказ>.To<valvinia.brilevan.skb.Заказ1>(заказ);
                регистрация?.Invoke(mod.rmyf.Событие_для_статистического_учёта.Получить_выписку_первый_запрос);
                var response = HttpPost_obj_xml_BaseProcessResponse<На_заказ>(url, order_response_type_variants, skbЗаказ);
                // When a failed response carries an empty account list, the list is set to null.
                // For example, успешно=false with a zero-length Счета gives Счета == null, so
                // callers see the same result as when the list was absent.
                if(!response.успешно && response.Счета!=null && response.Счета.Count ==0)
                {
                    response.Счета=null;
                }
                return response;
            });
        }

        /// <summary>
        /// запрос выписки
        /// </summary>
        public О_выписке Получить_выписку(string id)
        {
            return UsingAccessToken(() => {
                var url = $@"{base_url}arbitration/orderStatements/{id}";
                регистрация?.Invoke(mod.rmyf.Событие_для_статистического_учёта.Получить_выписку_запрос_далее);
                return HttpGet_BaseProcessXmlResponse<О_выписке>(url, get_response_type_variants);
            });
        }

        /// <summary>
        /// сообщение подтверждения
        /// </summary>
        public На_получение Сообщить_об_успешном_получении(string id)
        {
            return UsingAccessToken(() => {
                var url = $@"{base_url}arbitration/orderStatements/{id}";
                регистрация?.Invoke(mod.rmyf.Событие_для_статистического_учёта.Получить_выписку_запрос_сообщить_об_успешном_получении);
                // Sets the verb to DELETE before using the GET helper, so the receipt confirmation
                // hits the same URL as the poll with a different method.
                Method = $"DELETE";
                return HttpGet_BaseProcessXmlResponse<На_получение>(url, got_response_type_variants);
            });
        }

        /// <summary>
        /// проверка доступности сервиса
        /// </summary>
        public string ping()
        {
            // The health check also goes through UsingAccessToken, so it needs a token and sends
            // both headers.
            return UsingAccessToken(() =>
            {
                var url = $@"{base_url}actuator/health";
                return HttpGet_text(url);
            });
        }





        /// <summary>
        /// Uses the service's Пояснение text as the exception message and keeps the parsed response
        /// for callers.
        /// </summary>
        public class Failed_to_execute: Client.HttpResponseException
        {
            public На_вызов_функции response;

            public Failed_to_execute(На_вызов_функции response, string url, HttpStatusCode status, string response_body) : base(response.Пояснение, url, status, response_body)
            {
                this.response = response;
            }
        }

        public class Flag_ok_of_parsed_response_is_not_true_Exception : Failed_to_execute
        {
            public Flag_ok_of_parsed_response_is_not_true_Exception(На_вызов_функции response, string url, HttpStatusCode status, string response_body) : base(response, url, status, response_body)
            {
            }
        }

        /// <summary>
        /// A plain StringWriter reports UTF-16, which XmlSerializer would write into the XML
        /// declaration. Overriding Encoding makes the declaration say UTF-8.
        /// </summary>
        private class Utf8StringWriter : StringWriter
        {
            public override Encoding Encoding => Encoding.UTF8;
        }

        /// <summary>
        /// Any exception thrown by the variant-based deserializer is wrapped in
        /// Can_not_parse_response_Exception together with the url, status and raw body, logged, and
        /// rethrown.
        /// </summary>
        protected T DeserializeXmlResponse<T>(string url, HttpStatusCode status, string response_body, Type[] response_variants)
            where T : new()
        {
            T response;
            try
            {
                response = format.CopyTo<T>.Deserialize(response_body, response_variants);                
            }
            catch (Exception excepton)
            {
                throw logged(new Client.Can_not_parse_response_Exception(url, status, response_body, excepton));
            }
            return response;
        }


        protected T BaseProcessXmlResponse<T>(string url, HttpStatusCode status, string response_body, Type[] response_variants)
            where T : new()
        {
            // Any status other than 200, including other 2xx codes, throws before the body is
            // parsed.
            if (status!=HttpStatusCode.OK) throw logged(new HttpStatusCode_not_OK_Exception(url, status, response_body));
            return DeserializeXmlResponse<T>(url,status,response_body,response_variants);
        }

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Client));
        /// <summary>
        /// Sets the XML content type, serializes the object by its runtime type rather than by T,
        /// and posts the text.
        /// </summary>
        protected T HttpPost_obj_xml_BaseProcessResponse<T>(string url, Type[] response_variants, object obj_to_xml)
            where T : new()
        {
            ContentType = "application/xml; utf-8";

            var requestSerializer = new XmlSerializer(obj_to_xml.GetType());

            string requestString;
            using (var stringWriter = new Utf8StringWriter())
            {
                requestSerializer.Serialize(stringWriter, obj_to_xml);
                requestString = stringWriter.GetStringBuilder().ToString();
            }

            return HttpPost_text_BaseProcessXmlResponse<T>(url, requestString, response_variants);
        }

        /// <summary>
        /// POST pipeline: send the text, then check the status and deserialize through
        /// BaseProcessXmlResponse.
        /// </summary>
        protected T HttpPost_text_BaseProcessXmlResponse<T>(string url, string data, Type[] response_variants)
            where T : new()
        {
            HttpStatusCode status;

            var response_body = HttpPost_text(url, data, out status);

            return BaseProcessXmlResponse<T>(url, status, response_body, response_variants);
        }

        /// <summary>
        /// GET pipeline, also used for the DELETE confirmation after Method has been changed.
        /// </summary>
        protected T HttpGet_BaseProcessXmlResponse<T>(string url, Type[] response_variants)
            where T : new()
        {
            HttpStatusCode status;

            var response_body = HttpGet(url, out status);

            return BaseProcessXmlResponse<T>(url, status, response_body, response_variants);
        }
    }

    /// <summary>
    /// Internal order model: a manager plus a list of per-debtor orders.
    /// </summary>
    [XmlRoot(ElementName =@"Заказ_выписок_из_истории_движений_денежных_средств_на_счетах")]
    public class Заказ{
        [XmlElement(ElementName = "Арбитражный_управляющий" )]
        public АУ АУ;

        [XmlArray(ElementName = "Заказы_выписок_по_должникам")]
        [XmlArrayItem(ElementName =@"Заказ_выписок_по_должнику" )]
        public List<Заказ_по_должнику> По_должникам;
    }

    public class АУ
    {
        [XmlAttribute(AttributeName=@"Фамилия")]
        public string Фамилия;
        [XmlAttribute(AttributeName=@"Имя")]
        public string Имя; 
        [XmlAttribute(AttributeName=@"Отчество")]
        public string Отчество; 
        [XmlAttribute(AttributeName=@"ИНН")]
        public string ИНН; 
    }

    public class Должник
    {
        /// <summary>
        /// XmlSerializer leaves out the тип attribute when it equals the declared default физлицо.
        /// </summary>
        [XmlAttribute(AttributeName = @"тип")]
        [DefaultValue(Тип_лица.физлицо)]
        public Тип_лица Тип;

        [XmlAttribute(AttributeName = @"ИНН")]
        public string ИНН;

        [XmlAttribute(AttributeName = @"ОГРН")]
        public string ОГРН;

        [XmlAttribute(AttributeName = @"Фамилия")]
        public string Фамилия;

        [XmlAttribute(AttributeName = @"Имя")]
        public string Имя; 

        [XmlAttribute(AttributeName = @"Отчество")]
        public string Отчество;

        [XmlAttribute(AttributeName = @"СНИЛС")]
        public string СНИЛС; 
    }

    public class Период
    {
        [XmlAttribute(AttributeName = @"Дата_начала")]
        public string Дата_начала;

        [XmlAttribute(AttributeName = @"Дата_конца")]
        public string Дата_конца;
    }

    public class Счёт
    {
        [XmlAttribute(AttributeName= @"Номер")]
        public string Номер;
    }

    public class Заказ_по_должнику
    {
        public Должник Должник;
        public Период Период;
        public List<Счёт> Счета;
    }

    /// <summary>
    /// An account entry in an order response, carrying a per-account error text and the request id
    /// used for later polling.
    /// </summary>
    public class На_заказ_по_счёту:Счёт
    {
        [XmlAttribute(AttributeName = @"ошибка")]
        public string ошибка;
    
        [XmlAttribute(AttributeName = @"id")]
        public string id;
    }

    /// <summary>
    /// Common result base type: a success flag plus an optional explanation, which is null when
    /// there is nothing to report.
    /// </summary>
    public class На_вызов_функции
    {
        [XmlAttribute(AttributeName = @"успешно")]
        public bool успешно;

        [DefaultValue(null)]
        public string Пояснение;
    }

    [XmlRoot(ElementName =@"Ответ_на_заказ_выписок" )]
    public class На_заказ : На_вызов_функции
    {
        [DefaultValue(null)]
        [XmlArray(ElementName="Счета",IsNullable=false)]
        [XmlArrayItem(ElementName =@"Счёт" )]
        public List<На_заказ_по_счёту> Счета;
    }

    /// <summary>
    /// Adds the request id shared by the poll result and the receipt confirmation.
    /// </summary>
    public class Про_выписку: На_вызов_функции
    {
        [XmlAttribute(AttributeName = @"id")]
        public string id;
    }

    [XmlRoot(ElementName = @"Выписка_из_истории_движений_денежных_средств_на_счете")]
    public class О_выписке : Про_выписку
    {
        [XmlAttribute(AttributeName = @"состояние")]
        public string состояние;

        [DefaultValue(null)]
        [XmlElement( ElementName= @"Счёт")]
        public Счёт Банковский_счёт;

        public string Выписка;
    }

    [XmlRoot(ElementName = @"Ответ_на_отметку_о_получении_выписки_из_истории_движений_денежных_средств_на_счете")]
    public class На_получение : Про_выписку
    {
    }
}
