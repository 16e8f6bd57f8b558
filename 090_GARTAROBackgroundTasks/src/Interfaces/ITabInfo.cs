/*
 * Describes a tab whose page comes from a web file or URI and talks to the host through a named
 * COM-visible host object. OnTabInit hands the tab its script executor, form and controller, and
 * OnUpdateData asks it to refresh. IWebScriptExecutor runs JavaScript either without waiting or
 * returning a string result.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.BackgroundTasks.Interfaces
{
    /// <summary>
    /// Need ComVisible for HostObject
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public interface ITabInfo
    {
        Form Form { get; }
        IWebScriptExecutor WebScriptExecutor { get; }
        IBackgroudTasksController Controller { get; }

        string TabTitle { get; }
        string IFrameName { get; }
        string WebFile { get; }
        string HostObjectName { get; }
        Uri TabHtmlURI { get; }
        IEnumerable<Uri> Origins { get; }

        void OnTabInit(IWebScriptExecutor scriptExecutor, Form form, IBackgroudTasksController controller);
        void OnUpdateData();
    }

    public interface IWebScriptExecutor
    {
        void ExecuteVoidScriptAsync(string javascript);
        Task<string> ExecuteScriptAsync(string javascript);

        /// <summary>
        /// These two methods report the outcome of a host-object call, passing the call's task and
        /// a result string for success or failure.
        /// </summary>
        void InvokeExternalObjectSuccess(Task t, string result);
        void InvokeExternalObjectFail(Task t, string result);
    }
}
