/*
 * Provides a browser tab whose page talks to a module object built around the database connection.
 * The constructor gives the module the connection string, callbacks to the message provider and
 * the datamart bridge, and a filter object that this class keeps updating. The tab address comes
 * from the module, is moved onto a configured root address, and gets the token and manager tax
 * numbers as query parameters. Page scripts call ajax, which runs the module request on a
 * background task and answers through a named page callback. OnTabInit must run before any ajax
 * call, because it supplies the script executor.
 */
using GARTARO.Documents.Core;
using GARTARO.MonitoringProcedures.KommersantMessages;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.WebView2Adapter;
using valvinia.mod;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.RSKS
{

    [ComVisible(true)]
    public class KommersPubTabExternal : ITabInfo
    {
        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(KommersPubTabExternal));
        private readonly string _token;
        private readonly string _managerInn;
        private readonly IKommersantMessagesBridge _kommersantMessagesBridge;
        private readonly string _RSKS_baseUrl = null;
        private IWebScriptExecutor _executor = null;
        /// <summary>
        /// Static, so ajax requests from every instance of this class are handled one at a time.
        /// </summary>
        private static readonly object ajaxLockObj = new object();

        /// <summary>
        /// The module receives this same instance in the constructor, so later changes made by
        /// SetProcedureFilter reach the module without rebuilding it.
        /// </summary>
        private ProcedureFilter _procedureFilter = new ProcedureFilter();
        private gartaro.mod.rsks.Module _module;
        /// <summary>
        /// Only SetProcedureFilter assigns this, so it holds the enum's default value until
        /// OnTabInit runs.
        /// </summary>
        private GartaroEditions _amaEdition;

        public KommersPubTabExternal(string token, string managerInn, string RSKS_baseUrl, IKommersantMessagesBridge kommersantMessagesBridge,
            IKommersPubBridge bridge,
            IKommersantMessageProvider kommersantMessageProvider,  
            IDbConnection dbConnection)
        {
            _module = new gartaro.mod.rsks.Module(dbConnection.ConnectionString,
                    (manProcId, procedureTypeId) => kommersantMessageProvider.FormulateDefaultMessage(manProcId, procedureTypeId),
                    _procedureFilter,
                    ds => kommersantMessagesBridge.SendStatisticToDatamart(ds),
                    new valvinia.mod.soldebex.binded.DocumentGenerator()
                );

            // Trailing slashes are removed, and a null root becomes empty, which makes TabHtmlURI
            // return the module's address unchanged.
            _RSKS_baseUrl = (RSKS_baseUrl ?? string.Empty).TrimEnd('/');
            _token = token;
            _managerInn = managerInn;
            _kommersantMessagesBridge = kommersantMessagesBridge;
        }

        public string TabName => "Ъ-публикатор";
        public string IFrameName => "mockama";
        public string HostObjectName => "mockama";
		private IEnumerable<Uri> _origins = null;

		public Uri TabHtmlURI
		{
			get
			{
				// A procedure object holding only the manager's tax number is enough for the
				// module to produce the start address.
				var row = new Процедура() { АУ = new АУ() { ИНН = _managerInn } };
				var initial_URI = _module.browser_window_URL(row);
				if (string.IsNullOrEmpty(_RSKS_baseUrl))
					return new Uri(initial_URI);
				var uri_root = new Uri(_RSKS_baseUrl);
				var ub = new UriBuilder(initial_URI)
				{
					Scheme = uri_root.Scheme,
					Host = uri_root.Host,
					Path = uri_root.LocalPath,
					Port = uri_root.Port,
				};
				var managers_inns = new[] { _managerInn };
				// In the Enterprise edition with no manager filter, the address lists the tax numbers
				// of all managers, skipping empty ones, rather than only the current one.
				if (_amaEdition == GartaroEditions.Enterprise && !_procedureFilter.FilterByManagerId.HasValue)
				{
					managers_inns = ManagerBO.GetAllManagersInns().Where(i => !string.IsNullOrEmpty(i)).ToArray();
				}
				AddQueryParam(ub, "token", _token);
				AddQueryParam(ub, "managers_inns", string.Join(",", managers_inns));
				return new Uri(ub.ToString());
			}
		}

		/// <summary>
		/// The UriBuilder.Query getter includes the leading '?', so it is cut off before appending;
		/// for example, "?a=1" plus token=x becomes "a=1&amp;token=x".
		/// </summary>
		private void AddQueryParam(UriBuilder uriBuilder, string key, string value)
		{
			if (string.IsNullOrEmpty(uriBuilder.Query))
			{
				uriBuilder.Query = $"{key}={value}";
			}
			else
				uriBuilder.Query = uriBuilder.Query.Substring(1) + $"&{key}={value}";
		}

		/// <summary>
		/// Returns at once, and the work runs on a thread pool task. The key is passed back to the
		/// callback so the page can match each reply to its request.
		/// </summary>
		public void ajax(string key, string httpMethod, string url, string post_data, string callback_global_javascript_function_name)
		{
			Task.Run(() =>
			{
				lock (ajaxLockObj)
				{
					try
					{
						var content_data = _module.browser_external_ajax(httpMethod, url, post_data);

						var js = new JavaScriptSerializer();
						var code = JavascriptCodeHelper.GetJavascriptCode(callback_global_javascript_function_name, 200, js.Serialize(content_data) ?? "", key);
						// Blocking here while holding the lock means the next request starts only
						// after this callback has been sent to the page.
						_executor.ExecuteScriptAsync(code).GetAwaiter().GetResult();
					}
					catch (Exception ex)
					{
						// Any failure still answers the page, with status 500 and a body of
						// success=false plus the exception message, so the page's request does not
						// go unanswered.
						_log.Error("Раздел Ъ_публикатор RSKS - Ошибка при обработке запроса, url=" + url, ex);
						var js = new JavaScriptSerializer();
						var data500 = js.Serialize(new
						{
							success = false,
							message = ex.Message
						});
						var code = JavascriptCodeHelper.GetJavascriptCode(callback_global_javascript_function_name, 500, data500, key);
						_executor.ExecuteScriptAsync(code).GetAwaiter().GetResult();
					}
				}
			});
		}

		public IEnumerable<Uri> Origins
		{
			get
			{
				// Built from TabHtmlURI on first read and then cached, so later changes to the
				// edition or filter do not change the origins.
				if (_origins == null)
				{
					_origins = new List<Uri>
					{
						TabHtmlURI,
					};
				}
				return _origins;
			}
		}

		public void OnTabInit(IWebScriptExecutor scriptExecutor, Form formMonitoringProcedures, IMonitoringProceduresSettings settings)
		{
			// Until this runs, _executor is unset, and ajax has no way to answer the page.
			_executor = scriptExecutor;
			SetProcedureFilter(settings);
			_kommersantMessagesBridge.SendStatisticToDatamart(453);
		}

        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            SetProcedureFilter(settings);
        }

        /// <summary>
        /// TabHtmlURI reads the edition and the manager filter on every access, so the address
        /// follows the latest settings.
        /// </summary>
        private void SetProcedureFilter(IMonitoringProceduresSettings settings)
        {
            _amaEdition = settings.GartaroEdition;
            _procedureFilter.FilterByManagerId = settings.FilterByManagerId;
            _procedureFilter.FilterByProcedureTypeId = settings.FilterByProcedureTypeId;
            _procedureFilter.LoadProceduresByClosed = MapProcedurCloseType(settings.LoadProceduresByClosed);
        }

        /// <summary>
        /// Any value other than OnlyOpen or OnlyClosed maps to All.
        /// </summary>
        private static valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes MapProcedurCloseType(ProceduresCloseTypes proceduresCloseTypes)
        {
            if (proceduresCloseTypes == ProceduresCloseTypes.OnlyOpen)
                return valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes.OnlyOpen;
            if (proceduresCloseTypes == ProceduresCloseTypes.OnlyClosed)
                return valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes.OnlyClosed;
            return valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes.All;
        }
    }

    public interface IKommersPubBridge
    {
        Guid GetCurrentUserId();
        bool IsEnterprise();
        string GetToken();
    }

    /// <summary>
    /// A plain holder whose values are set only by SetProcedureFilter and read by the module.
    /// </summary>
    class ProcedureFilter : valvinia.mod.soldebex.bind_gartaro.IProcedureFilter
    {
        public Guid? FilterByManagerId { get; set; }
        public Guid? FilterByProcedureTypeId { get; set; }
        public valvinia.mod.soldebex.bind_gartaro.ProceduresCloseTypes LoadProceduresByClosed { get; set; }
    }
}
