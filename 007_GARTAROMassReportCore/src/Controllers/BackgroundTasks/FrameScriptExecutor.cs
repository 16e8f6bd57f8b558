/*
 * Adapts a FrameWorker to the IWebScriptExecutor interface by passing script text straight to it.
 * The two callback helpers build a call to window.externalObj.success or window.externalObj.fail
 * and run it without awaiting. Each call passes the task's Id and a text payload.
 */
using System.Threading.Tasks;
using GARTARO.BackgroundTasks.Interfaces;
using GARTARO.WebView2Adapter;

namespace GARTARO.MassReport.Core.Controllers.BackgroundTasks;

public class FrameScriptExecutor:IWebScriptExecutor
{
    private readonly FrameWorker _frameWorker;

    public FrameScriptExecutor(FrameWorker frameWorker)
    {
        _frameWorker = frameWorker;
    }
    public void ExecuteVoidScriptAsync(string javascript)
    {
        _frameWorker.InvokeVoidScript(javascript);
    }

    public Task<string> ExecuteScriptAsync(string javascript)
    {
       return _frameWorker.InvokeScript(javascript);
    }

    public void InvokeExternalObjectSuccess(Task t, string result)
    {
        var javascript = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), result);
        ExecuteVoidScriptAsync(javascript);
    }

    public void InvokeExternalObjectFail(Task t, string result)
    {
        // For a faulted task the payload is the inner exception's ToString. A task that is not
        // faulted, or has no inner exception, sends an empty string.
        var exception = t.IsFaulted ? (t.Exception?.InnerException?.ToString() ?? string.Empty) : string.Empty;
        var javascript = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString(), exception);
        ExecuteVoidScriptAsync(javascript);
    }
}
