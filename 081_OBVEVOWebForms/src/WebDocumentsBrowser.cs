/*
 * Document-printing form that loads a local HTML application and serves it data and actions
 * through the inherited scripting bridge. The full constructor parses the caller's JSON content,
 * looks up the procedure id for the manager procedure and defers navigation to the Load event. The
 * page then calls GetContent or GetCustomContent for data, and PrintDocuments or OpenWithMSWord to
 * write finished HTML to a temp file and hand it to the caller's delegates. Only the full
 * constructor sets the delegates, content and ids and schedules the page load.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Interop;
using OBVEVO.Model;
using OBVEVO.Model.Assembly;
using OBVEVO.Model.Assembly.Interfaces;
using OBVEVO.Model.Assembly.JsonFactory;
using log4net;
using Newtonsoft.Json;
using OBVEVO.UIBase.Lookup;
using OBVEVO.UIBase.Lookup.StandartLookup;
using System.Text.RegularExpressions;

namespace OBVEVO.WebForms
{
    /// <summary>
    /// Браузер для создания документов
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class WebDocumentsBrowser : WebBrowserFormBase, IWebDocumentsExternal
    {

        /// <summary>
        /// Kept separate from the base class logger, so entries carry this type's name.
        /// </summary>
        private readonly ILog _log = LogManager.GetLogger(typeof(WebDocumentsBrowser));

        public WebDocumentsBrowser(string documentID)
        {
            // A malformed id string throws FormatException here.
            _documentID = new Guid(documentID);
        }

        public WebDocumentsBrowser(String documentID, Guid managerProcedureID,
            string content,HtmlToWord htmlToWordFunc, PrintHtmlWordDocument printHtmlWordFunc, OpenWordDocument openWordDocumentFunc)
        {
            _documentID = new Guid(documentID);
            _htmlToWordFunc = htmlToWordFunc;
            _printHtmlWordFunc = printHtmlWordFunc;
            _openWordDocumentFunc = openWordDocumentFunc;
            _managerProcedureID = managerProcedureID;
            // Uses the first row returned for the manager procedure. An empty result makes this
            // indexing throw, and construction fails.
            _procedureID =
                ManagerProcedureBO.GetByManProcId(_managerProcedureID).ManagerProcedure[0].procedure_id;

            var serializer = new JavaScriptSerializer();
            // Kept as a generic object graph so it can be serialized again as nested JSON rather
            // than as a string.
            _content = serializer.DeserializeObject(content);
            InitializeComponent();
            WebBrowser.ObjectForScripting = this;
            // Overrides the base constructor's suppression, so script errors from the page are
            // shown.
            WebBrowser.ScriptErrorsSuppressed = false;
            // Navigation runs in the Load event, when the form is first shown, not during
            // construction.
            Load += LoadIndexPage;
        }

        private Guid _documentID;

        private readonly object _content;

        private readonly Guid _managerProcedureID;

        private readonly Guid _procedureID;

        public string GetDocumentID()
        {
            return _documentID.ToString();
        }

        public string GetProcedureID()
        {
            return _procedureID.ToString();;
        }

        public int GetCountBuildingObject()
        {
            return BuildingBO.GetByManProc(_managerProcedureID).Building.Count;
        }

        public string GetContent()
        {
            IContentCollector contentCollector = new ContentCollector(_managerProcedureID);
            // The second key is emitted exactly as spelled here, and the page must read that same
            // key.
            var m = new { document = _content, сommon = contentCollector.GetContent()};
            return JsonConvert.SerializeObject(m);
        }


        public string GetCustomContent(string contentSource, string args)
        {
            IContentCollector contentCollector = null;

            IDictionary<string, string> arguments = new Dictionary<string, string>();
            // Empty or null args leave an empty dictionary for the collector.
            if (!string.IsNullOrEmpty(args))
            {
                var serializer = new JavaScriptSerializer();
                arguments = serializer.Deserialize<System.Collections.Generic.IDictionary<string, string>>(args);
            }

            // Only notifyPack builds a collector. bulletinPack, voteList and any other value
            // return {"document":{}}, since an empty object serializes as {}.
            switch (contentSource)
            {
                case "notifyPack":
                    contentCollector = new NotifyPackContentCollector(arguments);
                    break;
                case "bulletinPack":
                    break;
                case "voteList":
                    break;
            }
            return JsonConvert.SerializeObject(new { document = (contentCollector != null ? contentCollector.GetContent() : new object()) });
        }

        public string SelectWithLookup()
        {
            FormLookup lookupToPrintDocument = new FormLookup(
                new LookupSettings("Выбор контрагента",
                new LookupFilter[] { LSuiteFilters.ContactsAndChildren },
                TypeLookup.Lookup));
            if (lookupToPrintDocument.ShowDialog() == DialogResult.OK)
            {
                // The selected rows are cast to contact rows and returned as a JSON array.
                // Cancelling returns an empty string.
                IEnumerable<ContactDS.ContactRow> selectedRows = lookupToPrintDocument.MyState.get_SelectRows(true).Cast<ContactDS.ContactRow>();
                return new JavaScriptSerializer().Serialize(selectedRows);
            }
            return string.Empty;
        }


        #region Пути к файлам
        /// <summary>
        /// Directory of the executing assembly, used as the root for the bundled HTML pages.
        /// </summary>
        public static string ApplicationPath { get { return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location); } }

        /// <summary>
        /// Путь к файлам для сообщений
        /// </summary>
        public static string WebDocIndexPath
        {

            get { return Path.Combine(ApplicationPath, "html/Forms/Documents"); }
        }
        #endregion


        public void InitializeComponent()
        {
            this.SuspendLayout();
            ClientSize = new Size(1200, 665);
            MinimumSize = new Size(1024, 665);
            Dock = DockStyle.Fill;
            Name = "FastDoc";
            Text = "Печать документов";
            StartPosition = FormStartPosition.CenterScreen;
            //
            // FastDoc
            //
            this.ResumeLayout(false);
        }
        public void LoadIndexPage(object sender, EventArgs e)
        {
            // Absolute file URI of index.html inside html/Forms/Documents under the application
            // directory.
            var tt = Path.Combine(WebDocIndexPath, "index.html");
            WebBrowser.Navigate(new Uri(tt, UriKind.Absolute));            
        }

        private readonly HtmlToWord _htmlToWordFunc;
        readonly PrintHtmlWordDocument _printHtmlWordFunc;
        readonly OpenWordDocument _openWordDocumentFunc;

        /// <summary>
        /// Takes the path of the written HTML file and returns the path of the converted document,
        /// which OpenWithMSWord then opens.
        /// </summary>
        public delegate string HtmlToWord(string fileName);
        public delegate void OpenWordDocument(string fileName);
        public delegate void PrintHtmlWordDocument(string fileName);

        /// <summary>
        /// Отправка полученного документа в MS Word
        /// </summary>
        public void PrintDocuments(string content)
        {
            // The name is fixed, so every print overwrites the same temp file before the print
            // delegate reads it.
            string documentName = "Название_документа_";
            string htmlFile = Path.Combine(Path.GetTempPath(), string.Format("{0}.html", documentName));

            using (StreamWriter sw = new StreamWriter(htmlFile, false, System.Text.Encoding.UTF8))
            {
                sw.Write(content);
            }

            _printHtmlWordFunc.Invoke(htmlFile);
        }

        /// <summary>
        /// Отправка полученного документа в MS Word
        /// </summary>
        public void OpenWithMSWord(string content)
        {
            string a = new JavaScriptSerializer().Serialize(_content);
            // Passes the stored content through the serializer and back to get a key-value view.
            // This requires the constructor content to have been a JSON object.
            var dictSerializedMainContent = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(a);


            #region Формирование имени файла
            // The prefix depends on the assembly type read from idСобрания and, for creditors and
            // workers, on whether видСобрания is заочное. With no id or another type it stays
            // empty.
            string fileName = ""; //начало имени
            if (dictSerializedMainContent.ContainsKey("idСобрания"))
            {
                AssemblyType assemblyType = AssemblyBO.GetAssemblyType(new Guid(dictSerializedMainContent["idСобрания"].ToString()));
                if (assemblyType == AssemblyType.Creditors)
                {
                    if (dictSerializedMainContent.ContainsKey("видСобрания") && dictSerializedMainContent["видСобрания"].ToString() == "заочное")
                    {
                        fileName = "заочного_собрания_кредиторов_для";
                    }
                    else
                    {
                        fileName = "собрания_кредиторов_для";
                    }
                }
                if (assemblyType == AssemblyType.Committee)
                {
                    fileName = "заседания_комитета_кредиторов_для";
                }
                if (assemblyType == AssemblyType.Workers)
                {
                    if (dictSerializedMainContent.ContainsKey("видСобрания") && dictSerializedMainContent["видСобрания"].ToString() == "заочное")
                    {
                        fileName = "заочного_собрания_работников_для";
                    }
                    else
                    {
                        fileName = "собрания_работников_для";
                    }
                }
                if(assemblyType == AssemblyType.Builders)
                {
                    fileName = "собрания_дольщиков_для";
                }                
            }
            //дата собрания
            string assemblyDatestr = DateTime.Now.ToString("dd.MM.yyyy");
            if (dictSerializedMainContent.ContainsKey("датаСобрания"))
            {
                // Parsed with Convert.ToDateTime under the current culture and reformatted.
                // Without датаСобрания, today's date is used.
                assemblyDatestr = Convert.ToDateTime(dictSerializedMainContent["датаСобрания"].ToString()).ToString("dd.MM.yyyy");
            }

            //текущий способ закупки
            string description = ManagerProcedureBO.GetByManProcId(_managerProcedureID).ManagerProcedure[0].d_name;


            //формирование имени файла
            string tempFileName = string.Format("Пакет_бюллетеней_{0}_{1}_{2}_№_{3}.html",
                fileName,
                Regex.Replace(description, "[\":':«:»\\\\///?*<>]", ""),
                assemblyDatestr,
                DateTime.UtcNow.Ticks);
            // Quotes, colons, guillemets, slashes, ?, * and angle brackets are first removed from
            // the description, and then every whitespace run in the name becomes an underscore.
            // Example: prefix собрания_кредиторов_для and description Тест «А» 1 give
            // Пакет_бюллетеней_собрания_кредиторов_для_Тест_А_1_<дата>_№_<ticks>.html. An empty
            // prefix leaves a double underscore, and the UTC tick count keeps names distinct
            // between calls.
            tempFileName = Regex.Replace(tempFileName, @"\s+", "_");
            #endregion

            string htmlFile = Path.Combine(Path.GetTempPath(), tempFileName);

            using (StreamWriter sw = new StreamWriter(htmlFile, false, System.Text.Encoding.UTF8))
            {
                sw.Write(content);
            }

            // The path returned by the converter, not the HTML path, is the one that gets opened.
            string docFile = _htmlToWordFunc.Invoke(htmlFile);

            _openWordDocumentFunc.Invoke(docFile);
        }

        /// <summary>
        /// Отправляет данные запроса страницы на заданный адрес и возвращает ответ сервера
        /// </summary>
        public string GetResponse(string url, string requestData)
        {
            // Posts requestData as a form-urlencoded body in UTF-8 and returns the response text.
            using (var client = new WebClient { Encoding = Encoding.UTF8 })
            {
                // Proxy settings come from the same Settings values that the base class's GET
                // helper uses.
                if (Settings.Instance.AUseProxy)
                    client.Proxy = new WebProxy(Settings.Instance.AProxyServer, Settings.Instance.AProxyPort);
                client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                try
                {
                    return client.UploadString(url, requestData);
                }
                catch (WebException exception)
                {
                    // Only WebException is caught: it is logged with the URL, and the page gets a
                    // fixed error text. Other exceptions propagate to the caller.
                    _log.Error(url, exception);
                    return "Ошибка доступа к удаленному серверу";
                }
            }
        }

        public void CloseDialog()
        {
            // Cancel tells the caller of ShowDialog that the dialog closed without a result.
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }
    }
}
