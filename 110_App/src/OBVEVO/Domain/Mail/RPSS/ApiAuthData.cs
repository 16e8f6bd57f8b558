/*
 * Holds an ID and a token as two plain settable strings, with no validation.
 */
namespace OBVEVO.Domain.Mail.RPSS
{
    public class ApiAuthData
    {
        public string ID { get; set; }
        public string Token { get; set; }
    }
}
