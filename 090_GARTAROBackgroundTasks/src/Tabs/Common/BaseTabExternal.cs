using GARTARO.BackgroundTasks.Interfaces;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Domain.Web;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.BackgroundTasks.Tabs.Common
{
    [ComVisible(true)]
    public abstract class BaseTabExternal : ITabInfo
    {
        #region consts

        private const string WEB_MAIN_FOLDER = "BackgroundTasks";
        private const string WEB_TABS_FOLDER = "tabs";
        private const string DEFAULT_EXTERNAL = "external";
        private const string DEFAULT_ORIGIN_URI_STR = "file://";

        #endregion

        #region fields api

        private readonly IEnumerable<Uri> _origins = new[] { new Uri(DEFAULT_ORIGIN_URI_STR) };

        private Form _form;
        public IWebScriptExecutor _executor;
        public IBackgroudTasksController _controller;

        #endregion

        #region IAUTabInfo

        public Form Form => _form;
        public IWebScriptExecutor WebScriptExecutor => _executor;
        public IBackgroudTasksController Controller => _controller;
        public string HostObjectName => DEFAULT_EXTERNAL;
        public Uri HtmlUri { private get; set; }
        /// <summary>
        /// Built on first read from WebFile under BackgroundTasks\tabs through PathHelper.GetPath,
        /// then reused; a value set through HtmlUri beforehand is used as it is.
        /// </summary>
        public Uri TabHtmlURI
        {
            get
            {
                if (HtmlUri == null)
                {
                    HtmlUri = new Uri(PathHelper.GetPath(Path.Combine(WEB_MAIN_FOLDER, WEB_TABS_FOLDER, WebFile)));
                }
                return HtmlUri;
            }
        }
        public IEnumerable<Uri> Origins => _origins;

        #endregion

        #region virtual methods

        public virtual string WebFile
        {
            get
            {
                return string.Empty;
            }
        }

        public virtual string TabTitle
        {
            get
            {
                return string.Empty;
            }
        }

        public virtual string IFrameName
        {
            get
            {
                return string.Empty;
            }
        }

        #endregion

        #region ITabInfo

        public void OnTabInit(
            IWebScriptExecutor scriptExecutor,
            Form form,
            IBackgroudTasksController controller)
        {
            _executor = scriptExecutor;
            _form = form;
            _controller = controller;
        }

        public void OnUpdateData()
        {
            // Calls the page's window.updateDataInTable; before OnTabInit the executor is null and
            // nothing runs.
            var scriptStr = JavascriptCodeHelper.GetJavascriptCode($"window.updateDataInTable");
            _executor?.ExecuteVoidScriptAsync(scriptStr);
        }

        #endregion

        #region helpers

        private void BrowserCallback(Task<string> t)
        {
            // A canceled or faulted task has no Result to read, so an empty string is passed
            // instead.
            BrowserCallback(t, t.IsCanceled || t.IsFaulted ? string.Empty : t.Result);
        }

        private void BrowserCallback(Task t)
        {
            BrowserCallback(t, string.Empty);
        }

        /// <summary>
        /// Needs OnTabInit to have set the executor, because it is used here without a null check.
        /// </summary>
        private void BrowserCallback(Task t, string result)
        {
            if (t.IsCanceled || t.IsFaulted)
            {
                _executor.InvokeExternalObjectFail(t, result);
            }
            else
            {
                _executor.InvokeExternalObjectSuccess(t, result);
            }
        }

        public string GetJson(object data)
        {
            if (data is string strData)
            {
                // A non-empty string is serialized as a JSON string literal, so abc becomes "abc"
                // with quotes; null and empty strings give an empty string.
                return !string.IsNullOrEmpty(strData) ? JsonConvert.SerializeObject(data) : string.Empty;
            }

            return data != null ? JsonConvert.SerializeObject(data) : string.Empty;
        }

        public string TaskRunWithCallback(Action act)
        {
            // Returns at once with the task's Id; the continuation runs after the action ends and
            // reports success with an empty result, or failure if the action threw or was
            // canceled.
            var task = Task.Run(act);
            task.ContinueWith(t =>
            {
                BrowserCallback(t);
            });
            return task.Id.ToString();
        }

        public string TaskRunWithCallback(Func<string> dataFunc)
        {
            // Because the task is a Task<string>, the continuation picks the overload that passes
            // the function's return value to the success callback.
            var task = Task.Run(dataFunc);
            task.ContinueWith(t =>
            {
                BrowserCallback(t);
            });

            return task.Id.ToString();
        }

        #endregion
    }
}
