/*
 * Fetches a report from the configured service over HTTP and, if the reply passes a content check,
 * writes it to a numbered, timestamped file in a subfolder of the given base folder and opens it.
 * SaveReport stores the two query values in static fields, then DownloadToFile calls
 * DownloadReport, which builds the request URL from those fields. A WebException is caught and
 * leaves the reply empty, and that reply still goes through the content check. Other failures are
 * rethrown as a new Exception with the original as its inner exception.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Resources;

namespace AmaCore
{
	[ComVisible(true)]
	public class ReportSaver
	{
		/// <summary>
		/// These carry the query values from SaveReport to DownloadReport, so they hold whatever
		/// the most recent call stored.
		/// </summary>
		private static string firstQueryValue;
		private static string secondQueryValue;
		private static readonly string ClientTag = StringTable.CachedString1335();
		private static ILog Log = LogManager.GetLogger(typeof(ReportSaver));

		public ReportSaver()
		{
		}
		
		public static bool SaveReport(string firstValue, string secondValue, string baseFolder, string reportName)
		{
			firstQueryValue = firstValue;
			secondQueryValue = secondValue;
			string reportsFolder = Path.Combine(baseFolder, StringTable.CachedString1336());
			if (!Directory.Exists(reportsFolder))
			{
				Directory.CreateDirectory(reportsFolder);
			}
			string safeName = CommonHelpers.SanitizeFileName(reportName).Replace('%', '_');
			DateTime now = DateAndTime.Now;
			string stamp = now.ToString(StringTable.CachedString1337());
			// The counter is the number of files matching the pattern plus one; with four matching
			// files the new name is numbered 5.
			int existingCount = Directory.GetFiles(reportsFolder, StringTable.CachedString1338()).Length;
			string folder = reportsFolder;
			string[] nameParts = new string[5]
			{
				checked(existingCount + 1).ToString(StringTable.CachedString1339()),
				StringTable.CachedString1340(),
				safeName,
				StringTable.CachedString47(),
				stamp
			};
			string filePath = Path.Combine(folder, string.Concat(nameParts));
			filePath += StringTable.CachedString1341();
			bool saved;
			// Returns false without opening anything when the reply is rejected; exceptions from
			// downloading, writing or opening reach the caller.
			if (!DownloadToFile(filePath))
			{
				saved = false;
			}
			else
			{
				OpenFile(filePath);
				saved = true;
			}
			return saved;
		}

		private static string DownloadReport()
		{
			string content = string.Empty;
			try
			{
				StringBuilder url = new StringBuilder();
				url.AppendFormat(StringTable.CachedString1342(), AppConfig.GetInstance().ServiceAddress(), ClientTag);
				url.Append(StringTable.CachedString1343());
				if (!string.IsNullOrEmpty(firstQueryValue))
				{
					url.AppendFormat(StringTable.CachedString1344(), firstQueryValue);
				}
				if (!string.IsNullOrEmpty(secondQueryValue))
				{
					// The separator is added only when both values are present, so a lone second
					// value follows the fixed prefix directly.
					if (!string.IsNullOrEmpty(firstQueryValue))
					{
						url.Append(StringTable.CachedString1345());
					}
					url.AppendFormat(StringTable.CachedString1346(), secondQueryValue);
				}
				url.Append(StringTable.CachedString1347());
				try
				{
					HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url.ToString());
					request.Method = StringTable.CachedString94();
					request.ContentType = StringTable.CachedString1348();
					WebResponse response = request.GetResponse();
					using (StreamReader reader = new StreamReader(response.GetResponseStream()))
					{
						content = reader.ReadToEnd();
					}
				}
				catch (WebException webException)
				{
					ProjectData.SetProjectError(webException);
					WebException error = webException;
					if (error.Status == WebExceptionStatus.ProtocolError)
					{
						HttpWebResponse errorResponse = (HttpWebResponse)error.Response;
						Log.ErrorFormat(StringTable.CachedString1349(), (int)errorResponse.StatusCode, errorResponse.StatusCode);
					}
					ProjectData.ClearProjectError();
				}
			}
			catch (Exception exception)
			{
				ProjectData.SetProjectError(exception);
				Exception error = exception;
				throw new Exception(StringTable.CachedString1350(), error);
			}
			return content;
		}

		private static bool DownloadToFile(string filePath)
		{
			string content;
			bool written;
			try
			{
				content = DownloadReport();
				// The reply is rejected and logged when it equals one fixed string or lacks a
				// required marker string.
				if (Operators.CompareString(content, StringTable.CachedString1351(), false) == 0 || !content.Contains(StringTable.CachedString1352()))
				{
					Log.InfoFormat(StringTable.CachedString1353(), content);
					written = false;
				}
				else
				{
					// FileMode.Create overwrites any existing file of the same name.
					FileStream stream = new FileStream(filePath, FileMode.Create, FileAccess.Write);
					using (StreamWriter writer = new StreamWriter(stream))
					{
						writer.Write(content);
					}
					stream.Close();
					written = true;
				}
			}
			catch (Exception exception)
			{
				ProjectData.SetProjectError(exception);
				Exception error = exception;
				throw new Exception(StringTable.CachedString1354(), error);
			}
			return written;
		}

		private static void OpenFile(string filePath)
		{
			try
			{
				// Starting the file path itself asks the shell to open the file with its
				// associated program; any failure is rethrown wrapped.
				Process.Start(filePath);
			}
			catch (Exception exception)
			{
				ProjectData.SetProjectError(exception);
				Exception error = exception;
				throw new Exception(StringTable.CachedString1355(), error);
			}
		}
	}
}
