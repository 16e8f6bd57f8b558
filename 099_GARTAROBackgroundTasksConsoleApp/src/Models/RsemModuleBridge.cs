/*
 * Supplies the licence contract number from the reference data cache to the module bridge
 * interface; the other two members supply no data.
 */
using OBVEVO.Data;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Models
{
    class RsemModuleBridge : valvinia.mod.rsem.bind_ama.IModuleRsemBridge
    {
        public string GetContractNumber()
        {
            return ReferenceDataCache.LicenceContract;
        }

        public string GetToken()
        {
            return string.Empty;
        }

        public void SendExceptionInfo( string className, string message, string stackTrace )
        {
        }
    }
}
