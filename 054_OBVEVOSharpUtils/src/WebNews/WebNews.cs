/*
 * Fetches a news feed over HTTP, parses it into WebNew items and downloads its images. WebNewsInfo
 * supplies the URL and, in POST mode, the form fields and files; Connection performs the request,
 * through a proxy when asked. The XML is read strictly in order, and the message counter goes back
 * through the ref argument. Each listed image is saved in a temporary folder under the user's
 * application data. Init must run before Instance is used, since Instance is null until then.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;

using OBVEVO.Common.CS;

namespace OBVEVO.SharpUtils.WebNews
   {
   public class WebNews
      {
      private const string NEWS = "news";
      private const string IMAGE = "image";
      private const string IMAGES = "images";
      private const string MESSAGE = "message";
      private const string MESSAGES = "messages";
      private const string MESSAGE_NUM = "message_num";
      private const string BODY = "body";
      private const string TITLE = "title";
      private const string IMPORTANT = "important";
      private const string VOTING = "voting";
      private const string ACTIVE_TO = "active_to";

      private readonly WebNewsInfo m_WebNewsInfo;

      private static WebNews m_Instance;

      public WebNews(WebNewsInfo webNewsInfo)
         {
         m_WebNewsInfo = webNewsInfo;
         }

      public static WebNews Instance
         {
         get
            {
            return m_Instance;
            }
         private set
            {
            m_Instance = value;
            }
         }

      public static void Init(WebNewsInfo webNewsInfo)
         {
         Instance = new WebNews(webNewsInfo);
         }

      /// <summary>
      /// Expects news, then messages holding zero or more message elements, each with title, body,
      /// important, voting and active_to in that order. After messages come message_num, then
      /// images holding image elements. Elements out of this order make the reader throw.
      /// </summary>
      public IList CheckWebNews(bool useProxy, string proxyServer, int proxyPort, string proxyLogin, string proxyPassword, ref int lastNumber)
         {
         try
            {
            IList webNews = new ArrayList();

            string response = null;
            NameValueCollection postParams = null;
            string[] fileNames = null;

            if (m_WebNewsInfo.IsPOST)
               {
               postParams = m_WebNewsInfo.BuildPOSTNameValueCollection();
               fileNames = m_WebNewsInfo.Files;
               }

            WebProxy proxy = null;

            if (useProxy)
               {
               proxy = Connection.Instance.GetProxy(proxyServer, proxyPort, proxyLogin, proxyPassword);
               response = Connection.Instance.GetString(m_WebNewsInfo.ToString(), postParams, fileNames, proxy);
               }
            else
               {
               response = Connection.Instance.GetString(m_WebNewsInfo.ToString(), postParams, fileNames, null);
               }

            // An empty response returns an empty list and leaves lastNumber unchanged. A null
            // response fails in StringReader and is reported like any other error.
            if (response == string.Empty)
               {
               return webNews;
               }

            var reader = new XmlTextReader(new StringReader(response));
            // A response that contains a DTD is rejected by the reader.
            reader.DtdProcessing = DtdProcessing.Prohibit;

            reader.ReadStartElement(NEWS);

            reader.ReadStartElement(MESSAGES);

            // Читаем информацию по каждому сообщению.
            while (reader.IsStartElement())
               {
               // The loop stops at the first element that is not a message; the following
               // ReadEndElement then requires the closing messages tag.
               if (reader.LocalName != MESSAGE)
                  {
                  break;
                  }

               reader.ReadStartElement(MESSAGE);

               webNews.Add(
                  new WebNew(reader.ReadElementString(TITLE),
                             reader.ReadElementString(BODY),
                             reader.ReadElementString(IMPORTANT) == "true",
                             reader.ReadElementString(VOTING) == "true",
                             reader.ReadElementString(ACTIVE_TO))
                  );

               reader.ReadEndElement();
               }

            reader.ReadEndElement();

            // lastNumber is assigned only after every message has been parsed, so an earlier error
            // leaves the caller's value unchanged.
            lastNumber = StringUtil.ParseInt(reader.ReadElementString(MESSAGE_NUM));

            reader.ReadStartElement(IMAGES);

            IList imagePaths = new ArrayList();
            // Читаем информацию по каждой картинке.
            while (reader.IsStartElement())
               {
               if (reader.LocalName != IMAGE)
                  {
                  break;
                  }

               imagePaths.Add(reader.ReadElementString(IMAGE));
               }

            // Images are saved before the closing elements are read, so a malformed end of the
            // document still throws after the files were written.
            DownloadImages(imagePaths, proxy);

            reader.ReadEndElement();
            reader.ReadEndElement();

            return webNews;
            }
         catch
            {
            // Any failure, whether in the request, the parsing or the image saving, is replaced by
            // one exception with a fixed message.
            throw new Exception("Не удалось загрузить новости");
            }
         }

      private void DownloadImages(IList imagePaths, WebProxy proxy)
         {
         // All images go to one fixed subfolder of the roaming application data folder, which is
         // created if missing.
         string tmpFolder = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            @"VendorSoft\SRO\tmp");

         if (!Directory.Exists(tmpFolder))
            {
            Directory.CreateDirectory(tmpFolder);
            }

         // Для каждой картинки, скачиваем её и записываем в файл.
         foreach (string path in imagePaths)
            {
            // An image that comes back null is skipped.
            Image image = Connection.Instance.GetImage(path, proxy);

            if (image != null)
               {
               string imagePath = Path.GetFullPath(Path.Combine(tmpFolder, GetImageNameFromPath(path)));

               // The file is saved only if its resolved path lies directly in the tmp folder. A
               // name such as ".." resolves to the parent and is skipped, as is the empty name
               // from a path ending in a slash.
               if (string.Equals(Path.GetDirectoryName(imagePath), Path.GetFullPath(tmpFolder), StringComparison.OrdinalIgnoreCase))
                  {
                  image.Save(imagePath);
                  }
               }
            }
         }

      private string GetImageNameFromPath(string path)
         {
         return path.Substring(path.LastIndexOfAny(new[] { '/', '\\', ':' }) + 1);
         }
      }
   }
