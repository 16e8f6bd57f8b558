/*
 * Declares three calls that read person parameters, recompute a value after a worker category
 * change, and react to a report checkbox.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.FA
{
    public interface IExternalPersonParamsFinanaliz
    {
        string GetFAPersonParamsExternal();

        string GetLivingWageAfterChangeWorkerCategory(string workerCategory);

        void OnCheckNotIncludedReport();
    }
}
