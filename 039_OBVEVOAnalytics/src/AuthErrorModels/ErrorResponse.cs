/*
 * Carries one API error as a numeric code, a message and a list of ErrorDetail entries.
 * GoogleCalendarClient decides refresh, retry or failure from code plus the reason of errors[0]
 * only.
 */
namespace AuthErrorModels
{
    using Core.Errors;

    internal class ErrorResponse
    {
        private ErrorDetail[] _errors;

        private int _code;

        /// <summary>
        /// TryParseErrorObject returns an ErrorResponse only when this message is non-empty, so any
        /// error the client acts on has a message.
        /// </summary>
        private string _message;

        public ErrorDetail[] errors
        {
            get
            {
                return this._errors;
            }
            set
            {
                this._errors = value;
            }
        }

        public int code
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
