/*
 * Fluent helpers that fill a license_request and turn it into an encrypted string. A chain starts
 * from Create, then each With method trims its argument and stores it only when something is left.
 * Each With method returns the same instance, so calls can be chained. Encrypt comes last: it
 * serializes the request to JSON and passes the text to Util.EncriptString.
 */
using GARTARO.ServerLicense.Models;
using OBVEVO.Common;

namespace GARTARO.ServerLicense.Requests
{
    internal static class LicenseRequestExtensions
    {
        /// <summary>
        /// Not an extension method. A null argument yields a new empty request, and any other
        /// argument is returned unchanged.
        /// </summary>
        public static license_request Create(license_request request)
        {
            return request == null ? new license_request() : request;
        }

        /// <summary>
        /// Example: " 375291234567 " is stored as "375291234567". An empty or whitespace-only value
        /// leaves the existing phone untouched. A null value throws NullReferenceException at Trim.
        /// WithEmail, WithCode, WithSender, WithDatabaseId and WithDiagnosticInfo follow the same
        /// rule for their fields.
        /// </summary>
        public static license_request WithPhone(this license_request request, string value)
        {
            if (!string.IsNullOrEmpty(value.Trim()))
                request.phone = value.Trim();
            return request;
        }

        public static license_request WithEmail(this license_request request, string value)
        {
            if (!string.IsNullOrEmpty(value.Trim()))
                request.email = value.Trim();

            return request;
        }

        public static license_request WithCode(this license_request request, string value)
        {
            if (!string.IsNullOrEmpty(value.Trim()))
                request.code = value.Trim();
            return request;
        }

        public static license_request WithSender(this license_request request, string value)
        {
            if (!string.IsNullOrEmpty(value.Trim()))
                request.sender = value.Trim();

            return request;
        }

        public static license_request WithDatabaseId(this license_request request, string value)
        {
            if (!string.IsNullOrEmpty(value.Trim()))
                request.database_id = value.Trim();

            return request;
        }

        public static license_request WithDiagnosticInfo(this license_request request, string value)
        {
            if (!string.IsNullOrEmpty(value.Trim()))
                request.diagnostic_info = value.Trim();

            return request;
        }

        /// <summary>
        /// Fields must be set before this call, because the JSON is produced from the request's
        /// current state.
        /// </summary>
        public static string Encrypt(this license_request request)
        {
            var json = JsonFunctions.WriteToString(request);
            return Util.EncriptString(json);
        }
    }
}
