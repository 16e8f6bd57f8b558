/*
 * Obtains an OAuth2 access token by the authorization-code flow with PKCE, using an embedded
 * browser form. Запросить_авторизацию makes a verifier and its SHA-256 challenge. It opens
 * OAuthFormWebView at base_url_to_navigate plus the built query, and hands the form
 * try_parse_final_redirect_url_code as the callback that extracts a code from a redirect beginning
 * with redirect_url. The code and the same verifier are then posted to the token endpoint under a
 * Spinner, and the access_token from the reply is returned. Settings read in read_options replace
 * the built-in URLs in use_options.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Web;
using System.Windows.Forms;
using valvinia.rmyf;
using valvinia.wbi;
using log4net;

namespace valvinia.brilevan.auth
{
    public class Client : valvinia.Client, IClient
    {
        protected override string ServiceName()
        {
            return "Сервис авторизации brilevan";
        }
        public string api_postfix = "/protocol/openid-connect/";
        public string redirect_url = "https://sso.bank.example/auth/realms/dbo";//OAuth2 браузерной авторизации
        public string base_url_to_navigate = "https://sso.bank.example/auth/realms/dbo/protocol/openid-connect/auth?";//OAuth2 браузерной авторизации
        public string client_id = "YOUR_CLIENT_ID";

        /// <summary>
        /// Carries the values read from settings from read_options to use_options; the base options
        /// class carries the rest.
        /// </summary>
        protected class options : valvinia.Client.options
        {
            public string redirect_url;
            public string base_url_to_navigate;
            public bool Do_log_parse_redirected_url_process_enable = false;
        }

        /// <summary>
        /// Только при отладке кода !!!
        /// </summary>
        private bool Do_log_parse_redirected_url_process_enable = false;

        public bool trace_access_token = false;

        /// <summary>
        /// With no argument the base URL is the openid-connect endpoint path, ending in '/', to
        /// which "token" is appended for the token request.
        /// </summary>
        public Client(string base_url = null) : base(base_url ?? "https://sso.bank.example/auth/realms/dbo/protocol/openid-connect/")
        {
            if (string.IsNullOrEmpty(this.redirect_url)) this.redirect_url = this.base_url;
            if (string.IsNullOrEmpty(this.base_url_to_navigate)) this.base_url_to_navigate = this.base_url + "/protocol/openid-connect/auth?";
            // Both log delegates write through this class's logger.
            write_to_error_log = (txt) => { log.Error(txt); };
            write_to_verbose_log = (txt) => { log.Error(txt); };
        }
        private static ILog log = LogManager.GetLogger(typeof(Client));

        /// <summary>
        /// Setting keys are prefixed with the runtime type's full name. For this class the redirect
        /// key is "valvinia.brilevan.auth.Client.redirect-url", while a subclass reads keys under
        /// its own name. A missing key leaves the option null.
        /// </summary>
        protected override valvinia.Client.options read_options(System.Collections.Specialized.NameValueCollection settings, valvinia.Client.options boptions = null)
        {
            log.Debug("read_options");
            // A derived class may pass its own options subclass; otherwise one of this class's
            // options is created so the cast after the base call succeeds.
            if (boptions == null) boptions = new options();
            options loptions = (options)base.read_options(settings, boptions);

            {
                //раскладка по переменным
                string prefix = this.GetType().FullName;
                //URL сервиса
                string opt_name_redirect_url = prefix + ".redirect-url";
                string opt_name_base_url_to_navigate = prefix + ".base-url-to-navigate";
                loptions.redirect_url = settings[opt_name_redirect_url];
                loptions.base_url_to_navigate = settings[opt_name_base_url_to_navigate];
                string opt_name_Do_log_parse_redirected_url_process_enable = prefix + ".log-parse-redirected-url-process";
                // The flag is passed by ref, so its false default is the starting value if the
                // setting is absent.
                read_bool_option(settings, opt_name_Do_log_parse_redirected_url_process_enable, ref loptions.Do_log_parse_redirected_url_process_enable);
                log.Debug("opt_name_Do_log_parse_redirected_url_process_enable=" + opt_name_Do_log_parse_redirected_url_process_enable);
                log.Debug(string.Format("loptions.Do_log_parse_redirected_url_process_enable={0}", loptions.Do_log_parse_redirected_url_process_enable));
            }
            return loptions;
        }

        /// <summary>
        /// Only non-empty URL settings replace the current values. The parse-logging flag can only
        /// be switched on here, never back off.
        /// </summary>
        protected override void use_options(valvinia.Client.options boptions)
        {
            options loptions = (options)boptions;
            base.use_options(loptions);
            //использование
            if (!string.IsNullOrEmpty(loptions.redirect_url)) this.redirect_url = loptions.redirect_url;
            if (!string.IsNullOrEmpty(loptions.base_url_to_navigate)) this.base_url_to_navigate = loptions.base_url_to_navigate;
            //использование
            if (loptions.Do_log_parse_redirected_url_process_enable) this.Do_log_parse_redirected_url_process_enable = loptions.Do_log_parse_redirected_url_process_enable;
        }
        /// <summary>
        /// Post bodies of this client carry the authorization code and verifier, so they reach the
        /// base tracing only when trace_access_token is set.
        /// </summary>
        protected override void safe_trace_post_data(string data)
        {
            if (this.trace_access_token) base.safe_trace_post_data(data);
        }
        /// <summary>
        /// Replies carry the access token, so they are traced under the same switch as post data.
        /// </summary>
        protected override void safe_trace_result(string result)
        {
            if (this.trace_access_token) base.safe_trace_result(result);
        }

        //генератор code_challenge и verifier
        private static void Generate_code_challenge_verifier(out string code_challenge, out string verifier, int size = 32)
        {
            // Creates the PKCE pair from size random bytes. With 32 bytes the base64url verifier
            // is 43 characters, since the 44-character Base64 loses one '='. The challenge is the
            // base64url SHA-256 of the verifier's UTF-8 text, also 32 bytes and 43 characters.
            using (System.Security.Cryptography.RandomNumberGenerator rng = System.Security.Cryptography.RandomNumberGenerator.Create())
            {
                byte[] buffer = new byte[size];
                rng.GetBytes(buffer);
                verifier = Base64UrlEncode(buffer);
                var verifierBytes = System.Text.Encoding.UTF8.GetBytes(verifier);
                // The hash is taken over the encoded verifier text, not the raw bytes, as
                // code_challenge_method=S256 requires.
                var challengeBytes = System.Security.Cryptography.SHA256.Create().ComputeHash(verifierBytes);
                code_challenge = Base64UrlEncode(challengeBytes);
            }
        }

        /// <summary>
        /// Builds the query appended to base_url_to_navigate, which already ends in '?'. Only
        /// redirect_uri is URL-encoded; the other values go in as they stand.
        /// </summary>
        private string prepare_auth_url_args(string code_challenge)
        {
            string[] args = new string[] {
            "client_id=" + this.client_id,
            "redirect_uri=" + HttpUtility.UrlEncode(this.redirect_url),
            "state=" + "f7d89060-2fad-4727-9d89-678c0b3af8aa",
            "response_mode=form_post",
            "response_type=code",
            "scope=openid",
            "nonce="+ "6f0fa34d-5100-49d9-bfc4-88068889e75c",
            "code_challenge=" + code_challenge,
            "code_challenge_method=S256",
            };
            return string.Join("&", args);
        }

        /// <summary>
        /// Form body for the token request. client_id and redirect_uri must equal those sent with
        /// the authorization request, and code_verifier must be the one whose hash went out as
        /// code_challenge.
        /// </summary>
        private string prepare_token_post_body(string code, string code_verifier)
        {
            string[] args = new string[] { "code=" + code,
                "grant_type=authorization_code",
                "client_id=" + this.client_id,
                "redirect_uri=" + HttpUtility.UrlEncode(this.redirect_url),
                "code_verifier=" + code_verifier};
            return string.Join("&", args);
        }

        /// <summary>
        /// Switches Base64 to the URL-safe alphabet and drops padding. For example, bytes FB FF
        /// give "+/8=", which becomes "-_8".
        /// </summary>
        private static string Base64UrlEncode(byte[] data)
        {
            return Convert.ToBase64String(data)
                .Replace("+", "-")
                .Replace("/", "_")
                .TrimEnd('=');
        }
        /// <summary>
        /// Parses only the text after the first '#'; a URL with no fragment throws.
        /// </summary>
        public static Dictionary<string, string> ParseKeycloackRedirectURL(string redirected_url)
        {
            int fpos = redirected_url.IndexOf("#");
            if (-1 == fpos) throw new Exception("bad redirect_url");
            string uri_args = redirected_url.Substring(fpos + 1);
            return ObjectForScripting.ParseUrlArguments(uri_args);
        }

        /// <summary>
        /// The request runs inside spinner.cover, whose return value is the lambda's token. The
        /// status goes to CheckStatusOK before the JSON is deserialized, and a null reply or empty
        /// access_token throws.
        /// </summary>
        private string Авторизация_по_коду_авторизации(string код_авторизации, string code_verifier, Spinner spinner)
        {
            log.Debug("Авторизация_по_коду_авторизации {");
            // Appended with no separator, so base_url must end in '/', as the constructor's
            // default does.
            string url = base_url + "token";
            spinner.url = url;
            spinner.description = "Получение токена авторизации на Brilevan";
            string result = spinner.cover(() =>
            {
                string post_body = this.prepare_token_post_body(код_авторизации, code_verifier);
                HttpStatusCode statusCode;
                string text = this.HttpPost_text(url, post_body, out statusCode);
                CheckStatusOK(url, statusCode, text);
                token_response response;
                response = this.DeserializeResponse<token_response>(url, statusCode, text);
                if ((response == null) || string.IsNullOrEmpty(response.access_token)) throw new Exception("Не удалось получить токен авторизации!");
                return response.access_token;
            });
            log.Debug("Авторизация_по_коду_авторизации }");
            return result;
        }

        /// <summary>
        /// Logs only when the debug-only flag has been switched on through the options.
        /// </summary>
        private void log_parse_redirected_url_process(string txt)
        {
            if (Do_log_parse_redirected_url_process_enable) log.Debug(txt);
        }

        /// <summary>
        /// Accepts a URL only if it begins with redirect_url. Arguments are taken after '#', or
        /// after '?' when there is no '#', and success needs a "code" argument. For redirect_url +
        /// "#state=s&amp;code=abc", the text "state=s&amp;code=abc" is parsed and its code
        /// returned; any query before a '#' is not looked at.
        /// </summary>
        private bool try_parse_final_redirect_url_code(string redirected_url, out string код_авторизации)
        {
            код_авторизации = null;
            log_parse_redirected_url_process("try_parse_final_redirect_url_code { to: " + redirected_url);
            if (redirected_url.StartsWith(this.redirect_url))
            {
                log_parse_redirected_url_process("start with " + this.redirect_url);
                int fpos = redirected_url.IndexOf("#");
                if (-1 == fpos) fpos = redirected_url.IndexOf("?");
                log_parse_redirected_url_process(string.Format("args_pos : {0}", fpos));
                if (-1 != fpos)
                {
                    string uri_args = redirected_url.Substring(fpos + 1);

                    Dictionary<string, string> pars = ObjectForScripting.ParseUrlArguments(uri_args);
                    if (pars.TryGetValue("code", out код_авторизации))
                    {
                        log_parse_redirected_url_process("код_авторизации: " + код_авторизации);
                        log_parse_redirected_url_process("try_parse_final_redirect_url_code } return true");
                        return true;
                    }
                }
            }
            log_parse_redirected_url_process("try_parse_final_redirect_url_code } return false");
            return false;
        }

        /// <summary>
        /// Returns null if the form closes without yielding a code, otherwise the access token. The
        /// verifier made here feeds both the URL's challenge and the later token request, so both
        /// must come from the same call.
        /// </summary>
        public string Запросить_авторизацию(АУ ау, IWin32Window owner = null)
        {
            log.Debug("Запросить_авторизацию {");
            string code_challenge;
            string code_verifier;
            Generate_code_challenge_verifier(out code_challenge, out code_verifier);
            string код_авторизации = null;
            using (Spinner spinner = new Spinner() { owner = owner })
            {
                Action auth = () =>
                {
                    using (OAuthFormWebView frm = new OAuthFormWebView(ау))
                    {
                        frm.url_to_navigate = this.base_url_to_navigate + this.prepare_auth_url_args(code_challenge);
                        frm.redirect_url_prefix = this.redirect_url;
                        // The lambda captures код_авторизации, so a successful parse inside the
                        // form writes the code into this method's local.
                        frm.try_parse_final_redirect_url_code = (redirected_url) =>
                        {
                            return this.try_parse_final_redirect_url_code(redirected_url, out код_авторизации);
                        };
                        // Ties the spinner to the form once the form has loaded.
                        frm.Load += (sender, e) =>
                        {
                            spinner.prep_for(frm);
                        };
                        frm.ShowDialog(owner);
                    }
                };
                // With an owner, the dialog is run on the owner's thread through Invoke, so owner
                // must then be a Form or the cast throws.
                if (owner == null) auth();
                else
                {
                    Form frm = (Form)owner;
                    frm.Invoke(new MethodInvoker(() => auth()));
                }
                // Invoke and ShowDialog both block until the form closes, so the code is final
                // here; the same spinner then covers the token request.
                string result = (код_авторизации == null) ? null : Авторизация_по_коду_авторизации(код_авторизации, code_verifier, spinner);
                log.Debug("Запросить_авторизацию } returns " + ((код_авторизации == null) ? "null" : "access_token"));
                return result;
            }
        }

        /// <summary>
        /// Receives the token reply; only access_token is read from it.
        /// </summary>
        public class token_response
        {
            public string access_token;
        }

        public string Продлить_авторизацию(string токен_авторизации)
        {
            return "test_token";
        }
    }
}
