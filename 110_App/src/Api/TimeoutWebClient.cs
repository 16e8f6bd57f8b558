/*
 * A WebClient whose requests each time out after 3000 milliseconds instead of the default.
 */
namespace Api {
    using System;
    using System.Net;

    public class TimeoutWebClient : WebClient {

        protected override WebRequest GetWebRequest(Uri webaddr) {
            WebRequest request = base.GetWebRequest(webaddr);
            request.Timeout = 3000;
            return request;
        }
    }
}
