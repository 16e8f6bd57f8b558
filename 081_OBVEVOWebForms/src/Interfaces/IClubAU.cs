/*
 * Declares a contract with a credentials method, taking name, password and two flags, plus a
 * parameterless callback.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IClubAU
    {
        void SaveAuthData(string userName, string password, bool rememberMe, bool saveToAMA);
        void ExternalAuthIsSuccess();
    }
}
