/*
 * Lets a module report exceptions and obtain a token and contract number.
 */
namespace valvinia.mod.rsem.bind_ama
{
    public interface IModuleRsemBridge
    {
        void SendExceptionInfo(string className, string message, string stackTrace);

        string GetToken();

        string GetContractNumber();
    }
}
