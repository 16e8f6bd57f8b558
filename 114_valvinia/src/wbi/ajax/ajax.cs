/*
 * Holds an ajax request's method, URL and body, together with exceptions that carry an HTTP status
 * code; BadRequestException fixes that code at 400.
 */
using System;

namespace valvinia.wbi.ajax
{
    public class parameters
    {
        public string http_method;
        public string url;
        public object post_data;
    }

    public class BadStatusException : Exception
    {
        public int status;

        public BadStatusException(int status, string msg) : base(msg) { this.status = status; }
    }

    public class BadRequestException : BadStatusException
    {
        public BadRequestException(string txt) : base(400, txt) { }
    }
}
