/*
 * Holds a code string and a redirect URI as a plain read-write pair; the properties only read and
 * write their backing fields and do no validation.
 */
namespace AuthErrorModels
{
    internal class AuthorizationCode
    {
        private string _code;

        private string _redirect_uri;

        public string Code
        {
            get
            {
                return this._code;
            }
            set
            {
                this._code = value;
            }
        }

        public string RedirectURI
        {
            get
            {
                return this._redirect_uri;
            }
            set
            {
                this._redirect_uri = value;
            }
        }
    }
}
