/*
 * Declares a client contract with one operation that takes six string arguments and returns
 * nothing.
 */
namespace valvinia.rams
{
    public interface IClient
    {
        void UsingProcedure(string inn, 
                    string ogrn, 
                    string snils, 
                    string ContractNumber, 
                    string license_token,
                    string section);
    }
}
