/*
 * Serves as the page-facing host object for a creditor-claim tab shown in an embedded browser. The
 * host first calls OnTabInit with the script executor, the owning form and the settings, and the
 * page then calls the public methods with JSON strings. Each call runs its work on a thread-pool
 * task and returns that task's id at once. When the task ends, BrowserCallback runs a script
 * calling window.externalObj.success or window.externalObj.fail with the id and a JSON result or
 * exception text. Queries are decoded into QueryInfo, get the current settings merged into their
 * filter, and are answered through CreditorClaimTabController, while dialogs go through the
 * bridge.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.MonitoringProcedures.CreditorClaim.Controllers;
using GARTARO.MonitoringProcedures.CreditorClaim.Interfaces;
using GARTARO.MonitoringProcedures.CreditorClaim.Models;
using GARTARO.MonitoringProcedures.Seed;
using OBVEVO.WebForms.Helpers;
using GARTARO.WebView2Adapter;
using Interop.Datamart;
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorClaim;

namespace GARTARO.MonitoringProcedures.CreditorClaim
{
    /// <summary>
    /// COM visibility lets the browser expose this object to page script, under the name that
    /// HostObjectName returns.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CreditorClaimTabExternal : ITabInfo
    {
        public const string WEB_FORM_NAME = "creditorClaim.index.html";
        public const string WEB_FORM_FOLDER = @"MonitoringProcedures\tabs\creditorClaimTab";
        private const string ORIGIN_URI_STR = "file://";
        private readonly IBridgeCreditorClaimTab _bridge;
        private readonly IEnumerable<Uri> _origins = new[] { new Uri(ORIGIN_URI_STR) };
        /// <summary>
        /// _executor, _settings and _form stay null until OnTabInit runs, so every page call and
        /// OnUpdateSettings depends on OnTabInit having run first.
        /// </summary>
        private IWebScriptExecutor _executor = null;
        private IMonitoringProceduresSettings _settings = null;
        private Form _form = null;
        /// <summary>
        /// Resolved once from WEB_FORM_FOLDER and WEB_FORM_NAME through PathHelper. The getter is
        /// private, so outside code reads it through TabHtmlURI.
        /// </summary>
        public Uri HtmlUri { private get; set; } = new Uri(PathHelper.GetPath(Path.Combine(WEB_FORM_FOLDER, WEB_FORM_NAME)));
        /// <summary>
        /// Holds the last query answered by GetData, including its rows. GetData replaces it from a
        /// worker thread.
        /// </summary>
        public QueryInfo QueryModel { get; set; } = new QueryInfo();

        public CreditorClaimTabExternal(IBridgeCreditorClaimTab bridge)
        {
            _bridge = bridge;
        }
        public string TabName => "Заявленные требования";
        public string IFrameName => "creditorclaim-frame";
        public string HostObjectName => "external";
        public Uri TabHtmlURI => HtmlUri;
        public IEnumerable<Uri> Origins => _origins;

        /// <summary>
        /// Stores the settings before calling UpdateFilterBySettings, because that merge reads
        /// _settings. It then sends the tab-open statistic through the bridge.
        /// </summary>
        public void OnTabInit(IWebScriptExecutor scriptExecutor, Form formMonitoringProcedures, IMonitoringProceduresSettings settings)
        {
            _executor = scriptExecutor;
            _form = formMonitoringProcedures;
            _settings = settings;
            UpdateFilterBySettings();
            _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresCreditorClaimTabOpen.ToString());
        }

        /// <summary>
        /// After merging the new settings into QueryModel's filter, asks the page to reload by
        /// calling window.refreshTable. The script call is not awaited.
        /// </summary>
        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            _settings = settings;
            UpdateFilterBySettings();
            var script = JavascriptCodeHelper.GetJavascriptCode("window.refreshTable");
            _executor.ExecuteVoidScriptAsync(script);
        }

        private void UpdateFilterBySettings() => QueryModel.FilterModel.Merge<CreditorClaimFilterModel>(_settings);

        /// <summary>
        /// Starts dataFunc on the thread pool and returns the task id as a string right away. The
        /// page keeps that id to match the later success or fail call that BrowserCallback makes
        /// from the continuation.
        /// </summary>
        private string TaskRunWithCallback(Func<string> dataFunc)
        {
            var task = Task.Run<string>(dataFunc);
            task.ContinueWith(t => BrowserCallback(t));
            return task.Id.ToString();
        }

        /// <summary>
        /// Works like the Func overload, but for work with no result, so a finished run reports an
        /// empty string as its result.
        /// </summary>
        private string TaskRunWithCallback(Action act)
        {
            var task = Task.Run(act);
            task.ContinueWith(t => BrowserCallback(t));
            return task.Id.ToString();
        }
        /// <summary>
        /// Reads Result only after a run to completion, because reading it on a faulted task would
        /// throw again. Every other state passes an empty string.
        /// </summary>
        private void BrowserCallback(Task<string> t) => BrowserCallback(t, t.Status == TaskStatus.RanToCompletion ? t.Result : string.Empty);
        private void BrowserCallback(Task t) => BrowserCallback(t, string.Empty);

        private void BrowserCallback(Task t, string result)
        {
            if (t.IsCanceled || t.IsFaulted)
            {
                // For a faulted task the text is the first inner exception of the
                // AggregateException, including its stack trace. A canceled task reports empty
                // text.
                string exception = (t.IsFaulted) ? t.Exception.InnerException.ToString() : string.Empty;
                var scriptFail = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString(), exception);
                _executor.ExecuteVoidScriptAsync(scriptFail);
                return;
            }
            // The result is the JSON built by the work function, or empty for Action work.
            var scriptSuccess = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), result);
            _executor.ExecuteVoidScriptAsync(scriptSuccess);
        }

        /// <summary>
        /// The page later receives the whole QueryInfo back, with ItemsTotalCount and TabItems
        /// filled by the controller for the same filter and sort.
        /// </summary>
        public string GetData(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    var query = JsonConvert.DeserializeObject<QueryInfo>(json);
                    // The current settings are merged into each incoming filter before querying.
                    // This is the same merge that UpdateFilterBySettings applies to QueryModel.
                    query.FilterModel.Merge<CreditorClaimFilterModel>(_settings);
                    query.ItemsTotalCount = CreditorClaimTabController.GetItemsTotalCountByFilter(query);
                    query.TabItems = CreditorClaimTabController.GetDataByFilter(query);
                    // Stored only after both controller calls succeed. If either one throws,
                    // QueryModel keeps the previous query and the page gets fail.
                    QueryModel = query;
                    return JsonConvert.SerializeObject(query);
                }
            );
        }

        /// <summary>
        /// The callback result is a bare JSON number, the count the controller returns for the
        /// merged filter.
        /// </summary>
        public string CountAboutReceiving(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    var query = JsonConvert.DeserializeObject<QueryInfo>(json);
                    query.FilterModel.Merge<CreditorClaimFilterModel>(_settings);
                    var count = CreditorClaimTabController.GetCountAboutReceiving(query);
                    return JsonConvert.SerializeObject(count);
                }
            );
        }

        /// <summary>
        /// Follows the same flow as CountAboutReceiving, but returns the inclusion count.
        /// </summary>
        public string CountAboutInclusion(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    var query = JsonConvert.DeserializeObject<QueryInfo>(json);
                    query.FilterModel.Merge<CreditorClaimFilterModel>(_settings);
                    var count = CreditorClaimTabController.GetCountAboutInclusion(query);
                    return JsonConvert.SerializeObject(count);
                }
            );
        }

        /// <summary>
        /// The statistic is sent before the JSON is read, so it is recorded even if decoding fails.
        /// </summary>
        public string OpenClaimProps(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresCreditorClaimOpenClaimProps.ToString());
                    var item = JsonConvert.DeserializeObject<TabItemInfo>(json);
                    // The dialog runs on the form's UI thread through Invoke, which blocks this
                    // worker until the dialog returns. The page gets JSON true or false.
                    var isUpdated = (bool)_form.Invoke(new Func<bool>(() => _bridge.OpenClaimProps(item, _form)));
                    return JsonConvert.SerializeObject(isUpdated);
                }
            );
        }

        /// <summary>
        /// Works like OpenClaimProps, but sends the whole merged query, so the bridge acts on the
        /// filtered set rather than on one row.
        /// </summary>
        public string AboutReceiving(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresCreditorClaimAboutReceiving.ToString());
                    var query = JsonConvert.DeserializeObject<QueryInfo>(json);
                    query.FilterModel.Merge<CreditorClaimFilterModel>(_settings);
                    var isUpdated = (bool)_form.Invoke(new Func<bool>(() => _bridge.AboutReceiving(query, _form)));
                    return JsonConvert.SerializeObject(isUpdated);
                }
            );
        }

        public string OpenRevocationMark(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresCreditorClaimOpenRevocationMark.ToString());
                    var item = JsonConvert.DeserializeObject<TabItemInfo>(json);
                    var selectedId = _bridge.OpenRevocationMark(item.Claim.ClaimId, _form);
                    // If nothing is chosen, or the chosen value equals the current one, the result
                    // is an empty string. Example: if ClaimReviewSent already equals the chosen
                    // value, the result is ""; a different value returns the row JSON with
                    // ClaimReviewSent replaced.
                    if (selectedId == null || selectedId == item.Claim.ClaimReviewSent) return string.Empty;
                    item.Claim.ClaimReviewSent = selectedId.Value;
                    return JsonConvert.SerializeObject(item);
                }
            );
        }

        /// <summary>
        /// Follows the same flow as AboutReceiving, but for inclusion.
        /// </summary>
        public string AboutInclusion(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresCreditorClaimAboutInclusion.ToString());
                    var query = JsonConvert.DeserializeObject<QueryInfo>(json);
                    query.FilterModel.Merge<CreditorClaimFilterModel>(_settings);
                    var isUpdated = (bool)_form.Invoke(new Func<bool>(() => _bridge.AboutInclusion(query, _form)));
                    return JsonConvert.SerializeObject(isUpdated);
                }
            );
        }

        public string DeniedInclusionInRegister(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    _bridge.DoSendStatistic(DMStatisticSections.MonitoringProceduresCreditorClaimDeniedInclusionInRegister.ToString());
                    var item = JsonConvert.DeserializeObject<TabItemInfo>(json);
                    // The register change is written only when the confirmation returns true.
                    // Either way, the page gets that answer as JSON true or false.
                    var res = _bridge.OkCancel(CreditorClaimTabController.GetDeniedInclusionInRegisterText(), _form);
                    if (res) CreditorClaimTabController.SetDeniedInclusionInRegister(item.Claim.ClaimId);
                    return JsonConvert.SerializeObject(res);
                }
            );
        }

        /// <summary>
        /// Uses the Action overload, so a successful call reports an empty result once the dialog
        /// opened through Invoke returns.
        /// </summary>
        public string OpenCreditorSelectForEfsrb(string json)
        {
            return TaskRunWithCallback
            (
                () =>
                {
                    _form.Invoke(new Action(() => _bridge.OpenCreditorSelectForEfsrb(_form)));
                }
            );
        }

    }
}
