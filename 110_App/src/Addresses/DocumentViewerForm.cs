/*
 * Shows a local HTML report page and acts as that page's scripting object, answering its calls
 * with JSON and turning its output into files. The full constructor takes a document id, an owner
 * id, a JSON parameter set and three callbacks, looks up a linked id for the owner, and navigates
 * to the page when the form loads. The page reads ids, counts, parameters and report values
 * through the getters, and may open a contact search. It sends rendered content back in two ways:
 * SetMode writes it to a temp file for the open callback. SetLabel writes it under a generated
 * name, passes that path to the save callback and forwards the answer to the result callback.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using App.Appointments;
using App.Core;
using App.Import;
using App.Resources;
using App.Search;
using App.Views;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Dialogs2;
using log4net;
using Newtonsoft.Json;

namespace Addresses
{
    [ComVisible(true)]
    public partial class DocumentViewerForm : BrowserFormBase, IConfigurable
    {
        private readonly ILog log = LogManager.GetLogger(typeof (DocumentViewerForm));
        private Guid documentId;
        private readonly object parameters;
        private readonly Guid ownerId;
        private readonly Guid linkedId;
        private readonly DocumentViewerForm.SavePathProvider savePathProvider;
        private readonly DocumentViewerForm.OpenFileCallback openFile;
        private readonly DocumentViewerForm.ResultCallback resultCallback;

        /// <summary>
        /// Only parses the id and does not configure the window, hook the Load event or set any
        /// callback; new Guid throws FormatException on a malformed string.
        /// </summary>
        public DocumentViewerForm(string documentId) => this.documentId = new Guid(documentId);

        public DocumentViewerForm(string documentId, Guid ownerId, string parametersJson, DocumentViewerForm.SavePathProvider savePathProvider, DocumentViewerForm.OpenFileCallback openFile, DocumentViewerForm.ResultCallback resultCallback)
        {
            this.documentId = new Guid(documentId);
            this.savePathProvider = savePathProvider;
            this.openFile = openFile;
            this.resultCallback = resultCallback;
            this.ownerId = ownerId;
            // The linked id is taken from the first entry of the procedure loaded for the owner.
            this.linkedId = ProcedureService.LoadByIdentifier(this.ownerId).A[0].a;
            // Kept as the loosely typed tree that DeserializeObject returns, so it can be
            // serialized again unchanged in GetMode and SetLabel.
            this.parameters = (object) new JavaScriptSerializer().DeserializeObject(parametersJson);
            this.ConfigureWindow();
            this.Browser.ObjectForScripting = (object) this;
            this.Browser.ScriptErrorsSuppressed = false;
            // Navigation waits for the Load event, so the page opens only when the form is first
            // being shown.
            this.Load += new EventHandler(this.LoadPage);
        }

        public string GetLabel() => this.documentId.ToString();

        public string GetPrefix() => this.linkedId.ToString();

        public int Count() => EntryStore.LoadByKey(this.ownerId).A.G;

        public string GetMode()
        {
            IValueBox report = (IValueBox) new DebtorManagerReport(this.ownerId);
            // Pairs the stored parameters with the owner's report value in one JSON object with
            // First and Second members.
            return JsonConvert.SerializeObject((object) new { First = this.parameters, Second = report.GetValue() });
        }

        public string Combine(string reportName, string parametersJson)
        {
            IValueBox report = (IValueBox) null;
            System.Collections.Generic.IDictionary<string, string> dictionary = (System.Collections.Generic.IDictionary<string, string>) new System.Collections.Generic.Dictionary<string, string>();
            // An empty or null parametersJson leaves an empty dictionary instead of being parsed.
            if (!string.IsNullOrEmpty(parametersJson))
                dictionary = new JavaScriptSerializer().Deserialize<System.Collections.Generic.IDictionary<string, string>>(parametersJson);
            // Only this one report name builds a report; any other name yields {"Value":{}}.
            if (reportName == StringTable.EtY())
                report = (IValueBox) new ParameterizedReport(dictionary);
            return JsonConvert.SerializeObject((object) new { Value = report != null ? report.GetValue() : (object) new { } });
        }

        public string GetSuffix()
        {
            SearchForm searchForm = new SearchForm(new ColumnSpec(StringTable.dvu(), new ListSource[1]
            {
                SourceRegistry.DefaultSource
            }, RecordState.Clean));
            // Returns an empty string when the search is closed without OK, so the page can tell a
            // cancel from a selection.
            if (searchForm.ShowDialog() != DialogResult.OK)
                return string.Empty;
            IEnumerable<BankContactCollection.ContactRow> contacts = (IEnumerable<BankContactCollection.ContactRow>) searchForm.CurrentPresenter().A(true);
            return new JavaScriptSerializer().Serialize((object) contacts);
        }

        [CompilerGenerated]
        public static new string HookContextMenu() => Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

        [CompilerGenerated]
        public static string DataPath() => Path.Combine(DocumentViewerForm.HookContextMenu(), StringTable.Etz());

        public void ConfigureWindow()
        {
            this.SuspendLayout();
            this.ClientSize = new Size(1200, 665);
            this.MinimumSize = new Size(1024, 665);
            this.Dock = DockStyle.Fill;
            this.Name = StringTable.EUA();
            this.Text = StringTable.EUa();
            this.StartPosition = FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
        }

        public void LoadPage(object sender, EventArgs e)
        {
            // The page is a file under DataPath, opened through an absolute URI.
            string str = Path.Combine(DocumentViewerForm.DataPath(), StringTable.bix());
            this.Browser.Navigate(new Uri(str, UriKind.Absolute));
        }

        public void SetMode(string content)
        {
            string name = StringTable.EUB();
            // The temp file name is fixed and the writer overwrites rather than appends, so each
            // call replaces the previous content before the open callback receives the path.
            string path = Path.Combine(Path.GetTempPath(), string.Format(StringTable.EUb(), (object) name));
            using (StreamWriter streamWriter = new StreamWriter(path, false, Encoding.UTF8))
                streamWriter.Write(content);
            this.openFile(path);
        }

        public void SetLabel(string content)
        {
            // Serializing and parsing again turns the loose parameters into a string-keyed
            // dictionary for the key checks below; this throws if the parameters were not a JSON
            // object.
            string json = new JavaScriptSerializer().Serialize(this.parameters);
            Dictionary<string, object> dictionary = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(json);
            string str1 = StringTable.ao();
            ProcedureStage stage;
            // The file-name prefix depends on the bulletin stage. For Stage0 and Stage3 it also
            // depends on whether another key holds one particular value, and any other stage, or a
            // missing key, keeps the default prefix.
            if (dictionary.ContainsKey(StringTable.cVk()))
            {
                stage = BulletinRepository.GetBulletinType(new Guid(dictionary[StringTable.cVk()].ToString()));
                if (stage == ProcedureStage.Stage0)
                {
                    if (dictionary.ContainsKey(StringTable.EUC()) && dictionary[StringTable.EUC()].ToString() == StringTable.EKW())
                        str1 = StringTable.EUc();
                    else
                        str1 = StringTable.EUD();
                }
                else if (stage == ProcedureStage.Stage2)
                    str1 = StringTable.EUd();
                else if (stage == ProcedureStage.Stage3)
                {
                    if (dictionary.ContainsKey(StringTable.EUC()) && dictionary[StringTable.EUC()].ToString() == StringTable.EKW())
                        str1 = StringTable.EUE();
                    else
                        str1 = StringTable.EUe();
                }
                else if (stage == ProcedureStage.Stage4)
                    str1 = StringTable.EUF();
            }
            DateTime now = DateTime.Now;
            string dateText = now.ToString(StringTable.ci());
            // The date part defaults to now but is replaced by a date given in the parameters,
            // parsed with Convert.ToDateTime under the current culture.
            if (dictionary.ContainsKey(StringTable.dhr()))
            {
                now = Convert.ToDateTime(dictionary[StringTable.dhr()].ToString());
                dateText = now.ToString(StringTable.ci());
            }
            string str2 = ProcedureService.LoadByIdentifier(this.ownerId).A[0].e;
            string format1 = StringTable.EUf();
            object[] objArray = new object[4];
            objArray[0] = (object) str1;
            // A field of the owner's procedure is cleaned with a pattern before it goes into the
            // name.
            objArray[1] = (object) Regex.Replace(str2, StringTable.EUG(), StringTable.ao());
            objArray[2] = (object) dateText;
            int index = 3;
            // UTC ticks as the last part make names differ between calls even when the prefix, the
            // procedure text and the date match.
            now = DateTime.UtcNow;
            long ticks = now.Ticks;
            objArray[index] = (object) ticks.ToString();
            string input = string.Format(format1, objArray);
            // A second pattern runs over the whole assembled name before it is joined to the temp
            // folder.
            string str3 = Regex.Replace(input, StringTable.Bnp(), StringTable.x());
            string path1 = Path.Combine(Path.GetTempPath(), str3);
            using (StreamWriter streamWriter = new StreamWriter(path1, false, Encoding.UTF8))
                streamWriter.Write(content);
            // The save callback receives the temp path, and its return value is passed on
            // unchanged to the result callback.
            string result = this.savePathProvider(path1);
            this.resultCallback(result);
        }

        public void Toggle()
        {
            // Lets the page close the form with a Cancel result.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Each delegate takes one string: the temp path for SavePathProvider and OpenFileCallback,
        /// and the save result for ResultCallback.
        /// </summary>
        public delegate string SavePathProvider(string p0);

        public delegate void ResultCallback(string p0);

        public delegate void OpenFileCallback(string p0);
    }
}
