/*
 * Builds absolute addresses on the analytics server by formatting a relative path template with
 * caller values and prefixing the configured base address. Each Get method formats one constant
 * template with string.Format and passes the result to ServerAddressPlusCustomPath, so every link
 * shares the single LinkUrl base. A template needs at least as many arguments as its highest
 * placeholder, or string.Format throws FormatException.
 */
using OBVEVO.Common;

namespace OBVEVO.Analytics.API
{
    public class APIStorageLinks
    {
        /// <summary>
        /// Read from settings once, when the class's static fields are initialized. Later changes
        /// to the setting are not seen unless this public field is reassigned.
        /// </summary>
        public static string LinkUrl = Settings.Instance.ALinkAnalytics;

        public const string LinkPersonal = "/user/personal/";
        /// <summary>
        /// The four search values are packed into one query parameter, separated by '|'.
        /// </summary>
        public const string LinkCardIndex = "/request/companies/?query={0}|{1}|{2}|{3}";
        public const string LinkCardIndexV2 = "/request/companies";
        public const string LinkRequestHistory = "/request/history";
        public const string LinkUserLogin = "/user/login/";
        public const string LinkUserRegistration = "/user/registration/";
        public const string ApiQuery = "/api/?data={0}&type={1}&datatype={2}&id={3}";
        public const string PathToGetAllRequests = "/api/getrequest/?code={0}";
        public const string PathToGetAllRequestsWithAccess = "/api/getrequest/?code={0}&access={1}";
        public const string PathCheckAuth = "/api/UserLogged/";
        public const string PathToGetEmail = "/api/useremail/";
        public const string PathToCurrentId = "/api/userid/";
        public const string PathToGetAllCodes = "/api/getcode/?code={0}&access={1}";
        public const string PathToGetRequestByCode = "/api/getone/?code={0}&data={1}";
        public const string PathToGetSearchRequest = "/api/searchrequest/?inn={0}&ogrn={1}&okpo={2}&fio={3}&title={4}&address={5}";
        public const string RegistrationData = "?USER_NAME={0}&USER_EMAIL={1}&USER_PHONE={2}";
        public const string PathToNewRequestLegalPerson = "/request/?request_ac=1";
        public const string linkToResultOfRequest = "/request/view/?id={0}&type={1}";
        public const string PathToSendByEmail = "/request/{0}/?action=send&type={1}";
        public const string PathDisconect = @"html/Disconnect/disconnect.html";
        public const string PathSaveAs = "/request/saveas?message={0}";

        public static string ServerAddressPlusCustomPath(string path)
        {
            // Plain concatenation with no separator or escaping: base "B" and path
            // "/request/history" give "B/request/history", so the slash must come from the path. A
            // null path yields only the base.
            return string.Format("{0}{1}", LinkUrl, path);
        }

        public static string GetLinkToLinkCardIndexV2()
        {
            return ServerAddressPlusCustomPath(LinkCardIndexV2);
        }
        
        public static string GetLinkRequestHistory()
        {
            return ServerAddressPlusCustomPath(LinkRequestHistory);
        }

        public static string GetLinkToLinkCardIndex(string inn, string title, string fio, string address)
        {
            // Values are inserted as given, without URL encoding, and a null argument becomes an
            // empty segment: ("1", null, "x", "y") gives query=1||x|y.
            string url = string.Format(LinkCardIndex, inn, title, fio, address);
            return ServerAddressPlusCustomPath(url);
        }

        public static string GetLinkToAllRequests(string email, string access)
        {
            string path = string.Empty;
            // A null or empty access selects the template without the access parameter; otherwise
            // both values are sent.
            if (string.IsNullOrEmpty(access))
            {
                path = string.Format(PathToGetAllRequests, email);
            }
            else
            {
                path = string.Format(PathToGetAllRequestsWithAccess, email, access);
            }
            return ServerAddressPlusCustomPath(path);
        }

        public static string GetLinkToResultOfRequest(string code, string type)
        {
            string path = string.Format(linkToResultOfRequest, code, type);
            return ServerAddressPlusCustomPath(path);
        }

        public static string GetLinkToAllCodes(string email, string access)
        {
            string path = string.Format(PathToGetAllCodes, email, access);
            return ServerAddressPlusCustomPath(path);
        }

        public static string GetLinkRequestByCode(string email, string code)
        {
            // The email argument fills the code= parameter, and the code argument fills data=.
            string path = string.Format(PathToGetRequestByCode, email, code);
            return ServerAddressPlusCustomPath(path);
        }

        public static string GetLinkToSendByEmail(string code, string type)
        {
            string path = string.Format(PathToSendByEmail, code, type);
            return ServerAddressPlusCustomPath(path);
        }

        public static string GetLinkToSaveRequestAs(string code)
        {
            // The code argument is placed in the message parameter.
            string path = string.Format(PathSaveAs, code);
            return ServerAddressPlusCustomPath(path);
        }
    }
}
