/*
 * Reads HTTP responses as UTF-8 text. The request overload returns the body and the status. A
 * WebException that carries a response is turned into a BadResponseException with that response's
 * status and body text. A 200 status yields the whole body, and any other status yields at most
 * its first 100 lines.
 */
using System.IO;
using System.Net;
using System.Text;
using OBVEVO.DataExchange.Exceptions;

namespace OBVEVO.DataExchange
{
    public static class HTTPResponseReader
    {
        public static string ReadResponse(HttpWebRequest request, out HttpStatusCode status)
        {

            try
            {
                using (var response = request.GetResponse() as HttpWebResponse)
                {
                    status = response.StatusCode;
                    return ReadResponse(response);
                }
            }
            catch (WebException ex)
            {
                var webResponse = ex.Response as HttpWebResponse;
                // When there is no response, such as on a connection failure, the original
                // exception is rethrown unchanged.
                if (webResponse == null)
                    throw;
                // The error body goes through the same reader, so it is capped at 100 lines.
                var responseMessage = ReadResponse(webResponse);
                throw new BadResponseException(ex.Message, webResponse.StatusCode, responseMessage);
            }

            
        }

        public static string ReadResponse(HttpWebResponse response)
        {
            HttpStatusCode status;
            return ReadResponse(response, out status);
        }
        public static string ReadResponse(HttpWebResponse response, out HttpStatusCode status)
        {
            using (Stream stream = response.GetResponseStream())
            {
                using (var readStream = new StreamReader(stream, Encoding.UTF8))
                {
                    status = response.StatusCode;

                    return ReadResponseText(status, readStream);
                }
            }
        }

        public static string ReadResponseText(HttpStatusCode status, StreamReader readStream) {

            // Only status 200 reads the whole body; 201 or 204 bodies are also cut to 100 lines,
            // with their line endings replaced by AppendLine's.
            if (HttpStatusCode.OK == status)
            {
                return readStream.ReadToEnd();
            }
            StringBuilder builder = new StringBuilder();
            for (int i = 0; i < 100; i++)
            {
                string line = readStream.ReadLine();
                if (line == null)
                {
                    break;
                }

                builder.AppendLine(line);
            }
            return builder.ToString();
        }

    }


}
