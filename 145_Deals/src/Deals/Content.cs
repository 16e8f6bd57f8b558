/*
 * Loads a text file's contents into a page hosted by a WebBrowser and tracks which file is loaded.
 * FileModel holds the file name and raises a change event. Content sets that name to null when
 * clearing, or to the file path once the page has accepted the file's text. CreateOrEdit clears
 * the page for an empty or missing path; otherwise it reads the whole file and passes the text to
 * the page's SetControllerContent script function.
 */
using System.Windows.Forms;
using System.IO;
using System;
using System.Runtime.InteropServices;
using log4net;

namespace Deals
{
    public class FileModel
    {
        protected static ILog log = LogManager.GetLogger(typeof(FileModel));
        private string m_FileName;
        public event EventHandler CurrentFileNameChange;

        public string FileName
        {
            get { return m_FileName; }
            // Assigning the same name again returns early, so subscribers are notified only on
            // real changes; the handler is copied to a local before the null check and the call.
            protected set { if (m_FileName == value) return; m_FileName = value; EventHandler h = CurrentFileNameChange; if (h != null) h(this, EventArgs.Empty); }
        }
    }

    [ComVisible(true)]
    public class Content : FileModel, IModel
    {
        private WebBrowser _webBrowser;

        public Content(WebBrowser browser)
        {
            _webBrowser = browser;

        }

        public void CreateClear()
        {
            // Resetting the name first raises CurrentFileNameChange whenever a file had been
            // loaded, before the page itself is cleared.
            FileName = null;
            HtmlDocument doc = _webBrowser.Document;
            doc.InvokeScript("Clear_content");
            log.Debug(String.Format("Content cleaned"));
        }
       
        public void CreateOrEdit(string file_Name)
        {
            log.DebugFormat(string.Format("filename={0}", file_Name));

            // Null, empty or nonexistent paths fall back to clearing the page rather than loading
            // anything.
            if (string.IsNullOrEmpty(file_Name) || !File.Exists(file_Name))
            {

                CreateClear();
                log.DebugFormat(String.Format("file {0} is not exists", file_Name));
                return;
            }

            string content = File.ReadAllText(file_Name);

            try
            {

                SetUiContent(content);
                // The name is assigned only after the script call returns, so if SetUiContent
                // throws, the previous name stays and the error is logged, not rethrown.
                FileName = file_Name;
                log.Debug(String.Format("content from {0} file , compleetly loaded", file_Name, content));

            }
            catch (Exception e)
            {
                log.Error(String.Format("cant read file {0}. Exception : {1}", file_Name, e.Message));
            }
        }

        private void SetUiContent(string content)
        {
            HtmlDocument doc = _webBrowser.Document;
            // The whole file text goes to the page function as its single argument.
            doc.InvokeScript("SetControllerContent", new object[] { content });
        }
    }

    public interface IModel
    {
        void CreateClear();
        void CreateOrEdit(string file_Name);
    }
}
