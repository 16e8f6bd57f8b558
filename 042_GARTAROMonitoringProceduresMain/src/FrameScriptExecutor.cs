/*
 * Runs script inside one WebView2 frame for a tab. The void method calls InvokeVoidScript without
 * waiting, while ExecuteScriptAsync returns the frame's result task.
 */
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.WebView2Adapter;
using System.Threading.Tasks;

namespace GARTARO.MonitoringProcedures.Main
{
    public class FrameScriptExecutor : IWebScriptExecutor
    {
        private FrameWorker _frameWorker;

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
    }
}
