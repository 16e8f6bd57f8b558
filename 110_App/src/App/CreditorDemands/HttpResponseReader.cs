/*
 * Extension methods that read an HTTP response body as UTF-8 text. A WebException that carries a
 * response is turned into HttpStatusException with its status code and body, while one without a
 * response is rethrown unchanged.
 */
using System.Net;
using System.Net.Sockets;
using System.IO;
using System.Text;


namespace App.CreditorDemands
{
	public static class HttpResponseReader
	{
		public static string GetResponseStr (this HttpWebRequest request, out HttpStatusCode responseCode)
		{
			try {
				using (var httpResponse = request.GetResponse () as HttpWebResponse) {
					responseCode = httpResponse.StatusCode;
					return httpResponse.GetResponseStr ();
				}
			} catch (WebException e) {
				var errorResponse = e.Response as HttpWebResponse;
				if (errorResponse == null)
					throw;
				// The error body goes through the same reader, so it is also capped at 100 lines.
				throw new HttpStatusException (e.Message, errorResponse.StatusCode, errorResponse.GetResponseStr ());
			}
		}

		public static string GetResponseStr (this HttpWebResponse httpResponse)
		{
			HttpStatusCode code;
			return httpResponse.GetResponseStr (out code);
		}

		public static string GetResponseStr (this HttpWebResponse httpResponse, out HttpStatusCode httpCode)
		{
			using (var receiveStream = httpResponse.GetResponseStream ()) {
				using (var readStream = new StreamReader (receiveStream, Encoding.UTF8)) {
					httpCode = httpResponse.StatusCode;//отдельная перемення для того чтобы получить http код во внешнем мире.
					return GetResponseStr (httpCode, readStream);
				}
			}
		}

		/// <summary>
		/// Only 200 OK counts as success; any other code, including other 2xx codes, takes the
		/// error path.
		/// </summary>
		public static string GetResponseStr (HttpStatusCode statusCode, StreamReader readStream)
		{
			if (HttpStatusCode.OK == statusCode)
				return readStream.ReadToEnd ();

			//не нравится - убирай этот блок, но по-хорошему - ошибку сгенерить извне надо, так как с HttpWebStatus иногда ошибка приходит.
			var errorResult = new StringBuilder ();
			// Error text is capped at 100 lines, each ending with Environment.NewLine.
			for (var i = 0; i < 100; i++) {
				var errorStr = readStream.ReadLine ();
				if (errorStr == null)
					break;
				errorResult.AppendLine (errorStr);
			}
			return errorResult.ToString ();
		}
	}
}
