/*
 * Declares one call reporting a procedure's use with identifying and section strings.
 */
namespace valvinia.rams
{
    public interface IClient
    {
        void UsingProcedure(string inn, string ogrn, string snils, string ContractNumber, string license_token, string section);
    }
}
