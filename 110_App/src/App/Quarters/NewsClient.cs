/*
 * Fetches news messages from a server, parses the XML reply into NewsItem objects and saves the
 * images the reply lists into a folder under the user's application data. One instance is created
 * by Initialize and read through GetInstance, which stays null until that call. FetchNews sends
 * the ApiRequest through RequestServicesProvider, either as a plain URL or, in secure mode, with
 * form fields and files. When a proxy is used, the same proxy object also serves the image
 * downloads.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Net;
using System.Xml;
using App.CreditorDemands;
using App.Resources;

namespace App.Quarters
{
	public class NewsClient
	{
		private const string cNodeNews = "news";
		private const string cAttributeNewsImage = "image";
		private const string cNodeImages = "images";
		private const string cNodeMessage = "message";
		private const string cNodeMessages = "messages";
		private const string cAttributeMessageNum = "message_num";
		private const string cNodeMessageBody = "body";
		private const string cNodeMessageTitle = "title";
		private const string cAttributeMessageImportant = "important";
		private const string cAttributeMessageVoting = "voting";
		private const string cNodeMessageActiveTo = "active_to";

		private readonly ApiRequest _newsRequest;
		private static NewsClient _instance;

		public static NewsClient GetInstance
		{
			get { return _instance; }
			private set { _instance = value; }
		}

		public static void Initialize(ApiRequest request)
		{
			GetInstance = new NewsClient(request);
		}

		public NewsClient(ApiRequest request)
		{
			_newsRequest = request;
		}

		public IList FetchNews(bool useProxy, string proxyHost, int proxyPort, string proxyUserName, string proxyPassword, ref int messageNumber)
		{
			try
			{
				IList news = new ArrayList();
				string xmlNews = null;
				NameValueCollection formParams = null;
				string[] fileNames = null;
				// In secure mode the parameters and files go as form data, and ToString then
				// builds a URL without the parameters.
				if (_newsRequest.IsSecure)
				{
					formParams = _newsRequest.ToNameValueCollection();
					fileNames = _newsRequest.Files;
				}

				WebProxy proxy = null;
				if (useProxy)
				{
					proxy = RequestServicesProvider.Provider.CreateNewWebProxy(proxyHost, proxyPort, proxyUserName, proxyPassword);
					xmlNews = RequestServicesProvider.Provider.SendRequest(_newsRequest.ToString(), formParams, fileNames, proxy);
				}
				else
					xmlNews = RequestServicesProvider.Provider.SendRequest(_newsRequest.ToString(), formParams, fileNames, null);

				// An empty reply returns an empty list and leaves messageNumber unchanged. A null
				// reply is not equal to string.Empty, so it fails in the StringReader and surfaces
				// as the exception below.
				if (xmlNews == string.Empty)
					return news;

				XmlTextReader nodeReader = new XmlTextReader(new StringReader(xmlNews));
				// External resources such as DTDs are not resolved while parsing.
				nodeReader.XmlResolver = null;
				nodeReader.ReadStartElement(StringTable.BNq());
				nodeReader.ReadStartElement(StringTable.BNR());
				// The reply is read strictly forward: a root start tag, a list start tag, then one
				// element per message for as long as the next node read carries the item name.
				while (nodeReader.Read() && nodeReader.LocalName == StringTable.BNr())
				{
					nodeReader.ReadStartElement(StringTable.BNr());
					// The five child elements are read in the constructor's order (title, body,
					// important, voting, active-to), and ReadElementString throws if a name
					// differs. Each flag is true only when its text equals StringTable.o().
					news.Add(new NewsItem(nodeReader.ReadElementString(StringTable.cs()), nodeReader.ReadElementString(StringTable.BNS()), nodeReader.ReadElementString(StringTable.BNs()) == StringTable.o(), nodeReader.ReadElementString(StringTable.BNT()) == StringTable.o(), nodeReader.ReadElementString(StringTable.BNt())));
					nodeReader.ReadEndElement();
				}
				nodeReader.ReadEndElement();

				// The message number follows the list and is written back through the ref
				// parameter before the images are handled.
				messageNumber = ConversionHelper.ParseInt(nodeReader.ReadElementString(StringTable.BNU()));
				nodeReader.ReadStartElement(StringTable.BNu());
				IList imageFiles = new ArrayList();

				while (nodeReader.Read() && nodeReader.LocalName == StringTable.BNV())
				{
					imageFiles.Add(nodeReader.ReadElementString(StringTable.BNV()));
				}

				// Images are saved before the closing tags are checked, so a malformed end of the
				// reply still leaves the downloaded files on disk, even though the call then
				// throws.
				DownloadImages(imageFiles, proxy);
				nodeReader.ReadEndElement();
				nodeReader.ReadEndElement();

				return news;
			}
			catch
			{
				// Every failure, whether from the network or from the XML, becomes one exception
				// with the BNv message; the original exception is not attached.
				throw new Exception(StringTable.BNv());
			}
		}

		/// <summary>
		/// Creates the target folder if needed and saves each listed image under its last name
		/// segment. Any name that would resolve outside that folder is skipped.
		/// </summary>
		private void DownloadImages(IList imageFiles, WebProxy proxy)
		{
			string tmpPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.BNW());
			if (!Directory.Exists(tmpPath))
			{
				Directory.CreateDirectory(tmpPath);
			}

			// The trailing separator stops the prefix test below from matching a sibling folder:
			// with a folder of C:\data\img, the path C:\data\img2\x is rejected.
			string baseFolder = Path.GetFullPath(tmpPath);
			if (!baseFolder.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal))
			{
				baseFolder += Path.DirectorySeparatorChar;
			}

			foreach (string image in imageFiles)
			{
				// GetImageName keeps the text after the last Cw() string, and GetFileName then
				// strips any directory parts left before the path is resolved.
				string localImagePath = Path.GetFullPath(Path.Combine(tmpPath, Path.GetFileName(GetImageName(image))));
				if (!localImagePath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase))
				{
					continue;
				}

				// A null download is skipped; any other result must be an Image, or the cast
				// throws.
				object bitmap = RequestServicesProvider.Provider.DownloadFile(image, proxy);
				if (bitmap != null)
				{
					((Image)bitmap).Save(localImagePath);
				}
			}
		}

		private string GetImageName(string imageLocation)
		{
			// If Cw() does not occur, LastIndexOf gives -1, the start becomes 0 and the whole
			// location is returned.
			return imageLocation.Substring(imageLocation.LastIndexOf(StringTable.Cw(), StringComparison.Ordinal) + 1);
		}
	}
}
