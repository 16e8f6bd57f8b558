/*
 * Reads HTTP response bodies as UTF-8 text and turns failed requests into BadResponseException.
 * The request overload calls GetResponse and sends both success and error replies through the
 * response overloads, which all end in ReadResponseText; that returns the full body only for
 * status 200 and at most 100 lines otherwise.
 */
using OBVEVO.CaseBook.Exceptions;
using System.IO;
using System.Net;
using System.Text;

namespace OBVEVO.CaseBook
{
    public static class HTTPResponseReader
    {
        public static string ReadResponse(HttpWebRequest request, out HttpStatusCode status)
        {
            try
            {
                // HttpWebRequest throws WebException for error status codes, so this path sees
                // only replies it treats as success.
                using (var response = request.GetResponse() as HttpWebResponse)
                {
                    status = response.StatusCode;
                    return ReadResponse(response);
                }
            }
            catch (WebException exception)
            {
                // Response is null for errors without an HTTP reply such as timeouts or DNS
                // failures, and then there is no body or status to read.
                var response = exception.Response as HttpWebResponse;
                if (response == null)
                {
                    // With no reply, the status passed is default(HttpStatusCode), which is 0, and
                    // the exception message goes in the last argument rather than the first.
                    throw new BadResponseException(string.Empty, default(HttpStatusCode), exception.Message);
                }
                var answerText = ReadResponse(response);
                throw new BadResponseException(exception.Message, response.StatusCode, answerText);
            }
        }
        public static string ReadResponse(HttpWebResponse response)
        {
            HttpStatusCode status;
            return ReadResponse(response, out status);
        }
        
        
        public static string ReadResponse(HttpWebResponse response, out HttpStatusCode status)
        {
            using (var responseStream = response.GetResponseStream())
            {
                using (var readStream = new StreamReader(responseStream, Encoding.UTF8))
                {
                    status = response.StatusCode;
                    return ReadResponseText(status, readStream);
                }
            }
        }

        public static string ReadResponseText(HttpStatusCode status, StreamReader readStream)
        {
            // Only exactly 200 reads everything; 201 or 204 also take the line-limited branch, so
            // a 250-line body yields its first 100 lines, each ending with a newline.
            if (HttpStatusCode.OK == status)
            {
                return readStream.ReadToEnd();
            }
            else
            {
                var stringResult = new StringBuilder();
                for (int i = 0; i < 100; i++)
                {
                    var row = readStream.ReadLine();
                    if (row == null)
                    {
                        break;
                    }
                    stringResult.AppendLine(row);
                }
                return stringResult.ToString();
            }
        }
    }
}
