/*
 * Holds one entry of an API error's errors list: a domain, a reason code and a message. The client
 * reads only reason, of the first entry, and compares it with authError, rateLimitExceeded,
 * userRateLimitExceeded and quotaExceeded to choose between refresh, retry and failure.
 */
namespace Core.Errors
{
    internal class ErrorDetail
    {
        private string _domain;

        private string _reason;

        private string _message;

        public string domain
        {
            get
            {
                return this._domain;
            }
            set
            {
                this._domain = value;
            }
        }

        public string reason
        {
            get
            {
                return this._reason;
            }
            set
            {
                this._reason = value;
            }
        }

        public string message
        {
            get
            {
                return this._message;
            }
            set
            {
                this._message = value;
            }
        }
    }
}
