// Sends a diagnostic report (the error details and the collected files) to the support address.
namespace OBVEVO.Support {
	using System;
	using System.IO;
	using System.Net;
	using System.Text;

	public static class DiagnosticAPI {
		/// <summary>The address the report is posted to.</summary>
		public static string URLToUploadDiagnostic { get; set; }

		/// <summary>
		/// Posts the details as form fields and each file as a file part of one multipart request.
		/// Throws when the address is empty or the server refuses the report.
		/// </summary>
		public static void Send(DiagnosticExtraInfo info) {
			if (string.IsNullOrEmpty(URLToUploadDiagnostic)) throw new InvalidOperationException("URLToUploadDiagnostic is not set");
			string boundary = "----" + Guid.NewGuid().ToString("N");
			var request = (HttpWebRequest)WebRequest.Create(URLToUploadDiagnostic);
			request.Method = "POST";
			request.ContentType = "multipart/form-data; boundary=" + boundary;
			using (Stream body = request.GetRequestStream()) {
				WriteField(body, boundary, "User", info.User);
				WriteField(body, boundary, "Product", info.Product);
				WriteField(body, boundary, "ProductVersion", info.ProductVersion);
				WriteField(body, boundary, "Exception_ClassName", info.Exception_ClassName);
				WriteField(body, boundary, "Exception_Message", info.Exception_Message);
				WriteField(body, boundary, "Exception_StackTrace", info.Exception_StackTrace);
				WriteField(body, boundary, "Module", info.Module);
				WriteField(body, boundary, "ContractNumber", info.ContractNumber);
				foreach (string path in info.Files) {
					Write(body, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"file\"; filename=\"" + Path.GetFileName(path) + "\"\r\nContent-Type: application/octet-stream\r\n\r\n");
					using (FileStream file = File.OpenRead(path)) file.CopyTo(body);
					Write(body, "\r\n");
				}
				Write(body, "--" + boundary + "--\r\n");
			}
			using (request.GetResponse()) { }
		}

		private static void WriteField(Stream body, string boundary, string name, string value) {
			Write(body, "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + name + "\"\r\n\r\n" + (value ?? string.Empty) + "\r\n");
		}

		private static void Write(Stream body, string text) {
			byte[] bytes = Encoding.UTF8.GetBytes(text);
			body.Write(bytes, 0, bytes.Length);
		}
	}
}
