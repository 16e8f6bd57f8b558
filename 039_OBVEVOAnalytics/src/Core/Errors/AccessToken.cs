/*
 * Holds a token record as plain read-write properties with no validation: access and refresh token
 * strings, expires_in, a created time, scope and token type. created is DateTime.MinValue until it
 * is set.
 */
namespace Core.Errors
{
    using System;

    internal class AccessToken
    {
        private string _access_token;

        private string _refresh_token;

        private int _expires_in;

        private DateTime _created;

        private string _scope;

        /// <summary>
        /// GoogleCalendarClient builds the authorization header as token_type, a space, then
        /// access_token. For example, token_type T with access_token A gives "T A", so both must be
        /// set before any request.
        /// </summary>
        private string _token_type;

        public string access_token
        {
            get
            {
                return this._access_token;
            }
            set
            {
                this._access_token = value;
            }
        }

        public string refresh_token
        {
            get
            {
                return this._refresh_token;
            }
            set
            {
                this._refresh_token = value;
            }
        }

        public int expires_in
        {
            get
            {
                return this._expires_in;
            }
            set
            {
                this._expires_in = value;
            }
        }

        public DateTime created
        {
            get
            {
                return this._created;
            }
            set
            {
                this._created = value;
            }
        }

        public string scope
        {
            get
            {
                return this._scope;
            }
            set
            {
                this._scope = value;
            }
        }

        public string token_type
        {
            get
            {
                return this._token_type;
            }
            set
            {
                this._token_type = value;
            }
        }
    }
}
