/*
 * Hosts the citizen bankruptcy petition page in an embedded browser and gives it methods to load,
 * save, print and import petition data as JSON. The ComVisible attribute makes the public methods
 * callable through COM, for example from a hosted page's script. A petition file passed to the
 * constructor is read into _json (XML files are converted to JSON first), checked when the form
 * loads, and served back through LoadJson. The import, file and print actions are gated on
 * _supportIsActive, and import and print run as ThreadProc jobs behind a modal FormProgress
 * dialog. A successful import stores its procedure in TargetManProc, which turns the close into
 * DialogResult.OK.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS.Sys;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.Model;
using Interop.Datamart;
using OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization;
using OBVEVO.WebForms.Helpers;

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormBankruptcyPetitionPhysical : WebBrowserFormBase
    {
        public delegate void CallSupportForm(FormBankruptcyPetitionPhysical sender);

        /// <summary>
        /// Null until an import succeeds, then set to the procedure the importer reports. A
        /// non-null value when the form closes makes the closing handler set DialogResult.OK.
        /// </summary>
        public ManagerProcedureDS.ManagerProcedureRow TargetManProc;
        private readonly ManagerProcedureDS.ManagerProcedureRow _currentManProc;
        /// <summary>
        /// True after a successful import, so the next ExportToAMA call asks the user before
        /// importing again.
        /// </summary>
        private bool _repeatIports;
        private readonly bool _supportIsActive;
        private readonly bool _isUseNewUpdateMethod;
        private readonly CallSupportForm _callSupportForm;
        private PrintPetition.PrintMethod _printMethod;
        private PrintPetition.OpenDocMethod _openDocMethod;
        /// <summary>
        /// The procedure lookup runs twice. If it finds no row, _currentManProc stays null, and
        /// ExportToAMA and the Get*Info methods then throw when they dereference it.
        /// </summary>
        public FormBankruptcyPetitionPhysical(Guid manProcId, PrintPetition.PrintMethod printMethod, PrintPetition.OpenDocMethod openDocMethod, bool supportIsActive, CallSupportForm callSupportForm, bool isUseNewUpdateMethod)
        {
            InitializeComponent();
            if (ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.Count > 0)
                _currentManProc = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
            // Keeps script errors in the hosted page from opening browser error dialogs.
            WebBrowser.ScriptErrorsSuppressed = true;
            _supportIsActive = supportIsActive;
            _printMethod = printMethod;
            _openDocMethod = openDocMethod;
            _callSupportForm = callSupportForm;
            _isUseNewUpdateMethod = isUseNewUpdateMethod;
        }

        public FormBankruptcyPetitionPhysical(Guid manProcId, String fileName, PrintPetition.PrintMethod printMethod, PrintPetition.OpenDocMethod openDocMethod, bool supportIsActive, CallSupportForm callSupportForm, bool isUseNewUpdateMethod) :
            this(manProcId, printMethod, openDocMethod, supportIsActive, callSupportForm, isUseNewUpdateMethod)
        {

            // Runs before Load, so the converted content is in _json when the load handler checks
            // it. Read or XML errors from ReadAndConvertFile leave this constructor uncaught.
            string _content = ReadAndConvertFile(fileName);
            _json = _content;
        }

        public override string GetFormName()
        {
            return "BankruptcyPetitionPhysical";
        }


        public override void CloseForm()
        {
            Close();
        }



        private readonly ILog _log = LogManager.GetLogger(typeof(FormBankruptcyPetitionPhysical));

        //Инициализация компонентов
        private void InitializeComponent()
        {
            Text = "Заявление о банкротстве гражданина";
            Width = 1050;
            Height = 685;
            MinimumSize = new Size(500, 500);
            Load += new EventHandler(BankruptcyPetitionPhysical_Load);
            Closing += FormBankruptcyPetitionPhysical_Closing;
        }

        void FormBankruptcyPetitionPhysical_Closing(object sender, CancelEventArgs e)
        {
            // A true answer from the prompt cancels the close, which leaves the form open so the
            // user can save first. Only a close that goes ahead can set the dialog result.
            e.Cancel = Alert.YesNo(this, "Перед закрытием страницы рекомендуем выполнить выгрузку данных в файл");
            if (TargetManProc != null && !e.Cancel)
            {
                //Забираем результат...
                DialogResult = DialogResult.OK;
            }
        }

        void BankruptcyPetitionPhysical_Load(object sender, EventArgs e)
        {

            // An empty _json means nothing was preloaded and is not checked. Content that fails to
            // parse is dropped, so LoadJson returns an empty string.
            if (!string.IsNullOrEmpty(_json) && !CheckJson(_json))
            {
                OBVEVO.Common.Alert.Info(this, "Неверный формат файла");
                _json = string.Empty;
            }
            var uri = new Uri(PathHelper.BankruptcyPetitionPhysicalPath, UriKind.Absolute);
            _log.Debug("NavigateTo: " + uri);
            WebBrowser.Navigate(uri);
            SetContextMenuItemForInputElement();

        }

        //Проверка Json
        private bool CheckJson(string json)
        {
            try
            {
                // DeserializeObject throws on malformed JSON. The exception is logged and turned
                // into false, and the parsed object is thrown away.
                var js = new JavaScriptSerializer();
                js.DeserializeObject(json);
                return true;
            }
            catch (Exception exception)
            {
                _log.Error(exception);
                return false;
            }
        }


        public void ExportToAMA(string json)
        {

            // When support is inactive, the callback (if any) gets this form and nothing is
            // imported. ExportToFile and ImportFromFile use the same gate.
            if (!_supportIsActive)
            {
                if (_callSupportForm != null)
                    _callSupportForm(this);
                return;
            }

            if (_repeatIports == false)
            {
                var mgr = new Import();
                mgr.IsUseNewUpdateMethod = _isUseNewUpdateMethod;
                var dlg = new FormProgress("Импорт данных в LORDATEC", mgr);
                // RunImport may start a background run, signalled by State.StartProcess. The modal
                // progress dialog then blocks until that run ends, and its final state is checked
                // afterwards.
                mgr.RunImport(json, _currentManProc.manproc_id);
                if (mgr.ProcArgs.State == State.StartProcess)
                {
                    dlg.ShowDialog();
                    dlg.Dispose();
                    if (mgr.ProcArgs.State == State.ErrorProcess)
                    {
                        // A failed run with no target procedure and no exception is reported as an
                        // INN mismatch with the current debtor. A failed run that matches neither
                        // branch falls through to the IsSuccessful check below.
                        if (mgr.TargetManProc == null && mgr.ImportException == null)
                        {
                            Alert.Warning(this, "ИНН в заявлении о банкротстве гражданина не совпадает с ИНН текущего должника. Необходимо установить текущей процедуру, в которую собираетесь импортировать данные");
                            return;
                        }
                        if (mgr.ImportException != null)
                        {
                            Alert.Error("Ошибка импорта в LORDATEC", mgr.ImportException);
                            return;
                        }
                    }
                    else if (mgr.ProcArgs.State == State.CancelProcess)
                        return;
                }
                // Checks run in order: a failed import shows the importer's log, then an import
                // with nothing to bring in gets a warning. Only after both pass are the statistic
                // sent, the repeat flag set and TargetManProc stored.
                if (!mgr.IsSuccessful)
                {
                    Alert.Warning(this, mgr.LogWork);
                    return;
                }
                if (mgr.IsNoDataToImport)
                {
                    Alert.Warning(this, "Нет данных для импорта");
                    return;
                }
                Alert.Info(this, "Импорт успешно завершен" + Environment.NewLine + mgr.LogWork);
                DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.SB_ExportToAMA);
                _repeatIports = true;
                TargetManProc = mgr.TargetManProc;

            }
            else
            {
                // Answering yes clears the flag and calls this method again, which runs one more
                // full import. The recursion goes only one level deep because the flag is now
                // false.
                if (Alert.YesNo(this, "Вы уже выполнили импорт, импортировать снова ?"))
                {
                    _repeatIports = false;
                    ExportToAMA(json);
                }
            }
        }

        public void ExportToFile(string json)
        {
            if (!_supportIsActive)
            {
                if (_callSupportForm != null)
                    _callSupportForm(this);
                return;
            }
            var sfd = new SaveFileDialog()
            {
                DefaultExt = "asb",
                Filter = "(*.asb)|*.asb",
                RestoreDirectory = true,
                Title = "Сохранить в файле",
                InitialDirectory =
                    Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                FileName = "export"
            };
            if (sfd.ShowDialog(this) == DialogResult.OK)
                using (StreamWriter sw = System.IO.File.CreateText(sfd.FileName))
                {
                    try
                    {
                        sw.Write(json);
                        DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.SB_ExportToFile);
                    }
                    catch (Exception)
                    {
                        Alert.Warning(this, "Ошибка сохранения данных в файл");
                    }
                }
        }

        /// <summary>
        /// Returns the petition as JSON, or an empty string when support is inactive, the dialog is
        /// cancelled, or a caught error occurs.
        /// </summary>
        public string ImportFromFile()
        {
            if (!_supportIsActive)
            {
                if (_callSupportForm != null)
                    _callSupportForm(this);
                return string.Empty;
            }
            using (var ofd = new OpenFileDialog())
            {
                ofd.Filter = "(*.asb)|*.asb";
                ofd.CheckFileExists = true;
                ofd.DefaultExt = "asb";
                ofd.RestoreDirectory = true;
                ofd.Multiselect = false;
                ofd.Title = "Загрузить из файла";
                if (ofd.ShowDialog(this) == DialogResult.OK)
                    try
                    {
                        // The statistic is sent as soon as a file is chosen, even if reading it
                        // then fails.
                        DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.SB_ImportFromFile);
                        // Read, access and XML parsing errors are caught; conversion errors from
                        // ReadAndConvertFile propagate to the caller.
                        return ReadAndConvertFile(ofd.FileName);
                    }
                    catch (IOException exception)
                    {
                        Alert.Error("При загрузке данных из файла произошла ошибка", exception);
                    }
                    catch (XmlException exception)
                    {
                        Alert.Error("При загрузке данных из файла произошла ошибка", exception);
                    }
                    catch (UnauthorizedAccessException exception)
                    {
                        Alert.Error("При загрузке данных из файла произошла ошибка", exception);
                    }
            }
            return string.Empty;
        }

        /// <summary>
        /// Files whose text starts with '&lt;' are treated as XML: parsed, mapped to BankruptcyData
        /// and re-serialized with Json.NET. For example, "&lt;Root&gt;…" goes through the
        /// converter, while "{…}" or text with leading whitespace is returned unchanged by a second
        /// read. A malformed XML file makes LoadXml throw XmlException.
        /// </summary>
        public string ReadAndConvertFile(string fileName)
        {

            string _content = File.ReadAllText(fileName);
            if (_content.StartsWith("<"))
            {
                XmlDocument _xDoc = new XmlDocument();
                _xDoc.LoadXml(_content);
                ConverterFromXMLModel converter = new ConverterFromXMLModel();
                BankruptcyData importObj = converter.GetAndParseDataFromFile(fileName, _xDoc);
                return JsonConvert.SerializeObject(converter.GetDataBankrotFromXML(importObj));
            }
            return File.ReadAllText(fileName);
        }

        #region myInimplementacii
        /// <summary>
        /// Preloaded petition JSON. It stays empty with the first constructor, or after the load
        /// handler rejects the content.
        /// </summary>
        private string _json = string.Empty;

        public void PrintBankruptcyPetition(string content)
        {
            var printPetition = new PrintPetition(_printMethod, _openDocMethod);
            printPetition.Print(content);
            // The progress dialog and the print statistic appear only when Print has started its
            // background run.
            if (printPetition.ProcArgs.State == State.StartProcess)
            {
                var dlg = new FormProgress("Печать заявления о банкротстве", printPetition);
                dlg.ShowDialog();
                dlg.Dispose();
                DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.SB_PrintPetition);
            }
        }

        public string LoadJson()
        {
            return _json;
        }

        public void SendToArbitr(string json)
        {
            Alert.Info(this, "Данный функционал находится в разработке!");
        }

        public string GetSROInfo()
        {

            // Takes the first manager row without checking the count, so a missing manager throws.
            // The SRO address comes from the structured JSON column when present, otherwise from
            // the plain text column.
            ManagerDS.ManagerRow man = ManagerBO.GetById(_currentManProc.manager_id).Manager[0];


            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(new
            {
                sro_name = man.memberof,
                appointe_name = man.sro_inn,
                sro_ogrn = man.sro_ogrn,
                sro_address = man.Issro_address_jsonNull() == false ? new ExtendedAddress(man.sro_address_json).ToReadblestring() : man.sro_address

            });

        }

        public string GetDebtorOtherInfo()
        {
            // Takes the first debtor row without checking the count, so a missing debtor throws.
            DeptorDS.DeptorRow deptor = DeptorBO.GetById(_currentManProc.deptor_id).Deptor[0];
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(new
            {
                email = deptor.email,
                fax = deptor.fax,
                phone = deptor.phone
            });
        }

        public string GetArbitrationCourtInfo()
        {
            // The court name comes from the linked contact row's lastname field.
            ContactDS.ContactRow contact = ContactBO.GetById(_currentManProc.contact_id).Contact[0];
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(new
            {
                court_name =  contact.lastname
            });
        }
        #endregion
    }

    /// <summary>
    /// Runs printing on a worker thread, with ThreadProc progress arguments that FormProgress
    /// watches.
    /// </summary>
    public class PrintPetition : ThreadProc
    {
        /// <summary>
        /// The file name the print method returns is what OpenDocMethod is given to open.
        /// </summary>
        public delegate string PrintMethod(string fileName);
        public delegate void OpenDocMethod(string fileName);

        private readonly PrintMethod _printMethod;
        private readonly OpenDocMethod _openDocMethod;
        private string _content;

        public PrintPetition(PrintMethod method, OpenDocMethod openDocMethod)
        {
            _printMethod = method;
            _openDocMethod = openDocMethod;
        }

        public void Print(string content)
        {
            ProcArgs.UseReversInc = true;
            ProcArgs.UseAutoInc = true;
            // Progress uses 20 steps. RunPrint moves it to 10 (about half) after printing and to
            // 19 after opening, then marks the run as ended. It cannot be cancelled because
            // RunPrint has no cancel checks.
            ProcArgs.Count = 20;
            ProcArgs.Position = 0;
            ProcArgs.CanCanceled = false;
            // The content is stored before the thread starts, so RunPrint reads the value set by
            // this call.
            _content = content;
            CurrentThread = new Thread(RunPrint);
            Start();
        }

        private void RunPrint()
        {
            if (_printMethod == null)
                return;
            // The content is written as UTF-8 bytes to a file by Util.FlushContentToFile. That
            // file's path goes to the print method, and the name it returns is opened next.
            string fileName = _printMethod(Util.FlushContentToFile(Encoding.UTF8.GetBytes(_content), ""));
            ProcArgs.Position = 10;
            if (_openDocMethod != null)
                _openDocMethod(fileName);
            ProcArgs.Position = 19;
            ProcArgs.State = State.EndProcess;
        }
    }
}
