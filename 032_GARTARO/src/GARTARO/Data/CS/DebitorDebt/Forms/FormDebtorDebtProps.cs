/*
 * Shows and edits a single debtor-debt record inside a dialog that hosts a web page, and exposes
 * COM-visible public methods that return JSON or display text to that page. The constructor loads
 * the record into m_ds/m_row and keeps a detached copy in m_SaveRow. Each editor method opens a
 * modal sub-form, writes its OK result into m_row, and persists it through the private Update,
 * which logs the difference from that copy and then refreshes the copy. Attached files are copied
 * into the record's folder as soon as they are added; deletions are applied on save, and new
 * copies are removed if the user discards changes on close. Receivable analysis is fetched on a
 * BackgroundWorker, and the JSON result is pushed back to the page together with the callback id
 * the request returned.
 */
using GARTARO.Common.CS;
using GARTARO.Data.CS.ActionLog.Controllers;
using GARTARO.Data.CS.AttachedFile;
using GARTARO.Data.CS.DebitorDebt.Model;
using GARTARO.Domain;
using GARTARO.Domain.DebtorDebt;
using GARTARO.UserPermission;
using AccountActions;
using App.Contacts;
using DataAccess;
using gartaro.datamart;
using Interop.Datamart;
using Interop.Instruction;
using Interop.Mimelio.DebtorAnalytics;
using Interop.Mimelio.DebtorAnalytics.Model;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common.CS.UI.DocumentPreview;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Logs;
using OBVEVO.FM;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.BankruptyDebt;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using TaskStatus = GARTARO.Domain.TaskStatus;
using DMStatisticSections = Interop.Datamart.DMStatisticSections;

namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    /// <summary>
    /// Свойства дебиторской задолженности
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormDebtorDebtProps : WebBrowserFormBase, IExternalBankruptyDebt, IUserPermissionChecker
    {
        /// <summary>
        /// Shared class-level logger; the error handlers below write to it instead of rethrowing,
        /// except bw_RunWorkerCompleted.
        /// </summary>
        private static readonly ILog m_log = LogManager.GetLogger(typeof(FormDebtorDebtProps));
        /// <summary>
        /// License token taken from the bridge in the constructor, returned by GetToken and passed
        /// to the analytics API in bw_DoWork.
        /// </summary>
        private readonly string m_token;
        private readonly bool m_HasSupportLicense;
        /// <summary>
        /// Worker for the most recent GetReceivableAnalyse call; each call replaces it, and
        /// OnFormClosing cancels whichever one is current.
        /// </summary>
        private BackgroundWorker bw;
        private readonly Guid m_userId;
        private readonly Guid m_manProcId;
        private readonly Guid m_procedureTypeId;
        private readonly Guid m_debtorDebtId;
        /// <summary>
        /// Dataset holding m_row; Update persists it by default, and OpenDebtorDebts can replace it
        /// with the register form's dataset.
        /// </summary>
        private DeptorsDebtDS m_ds;

        /// <summary>
        /// Row that every editor method reads and writes; the Update() calls without arguments
        /// persist this row.
        /// </summary>
        private DeptorsDebtDS.DeptorsDebtRow m_row; // Текущий дебитор
        /// <summary>
        /// Detached row, never added to its table, holding the values last persisted; Update passes
        /// it to the action log as the "before" state, then overwrites it with the new values.
        /// </summary>
        private DeptorsDebtDS.DeptorsDebtRow m_SaveRow; // Шаблон обновлённого дебитора, для логгирования изменений
        private readonly IDebtorDebtBridge m_DebtorDebtBridge;
        private bool m_isPhys;
        /// <summary>
        /// Passed unchanged to every sub-editor form; set once in the constructor from the
        /// procedure type and its parent type.
        /// </summary>
        private bool m_isBankrupt;
        private PhotoBO m_PhotoBo;
        /// <summary>
        /// Horizontal DPI measured in ScaleControl during load; stays 0 until then, so SelectItem
        /// picks the larger thumbnail size if it is called earlier.
        /// </summary>
        private float m_Dpi;
        /// <summary>
        /// Exposure settings cached after the first ShowRecepientsForm call, so the bridge is
        /// queried only once per form instance.
        /// </summary>
        private Exposure_settings _settings;
        private DebtorDebtRecord _debitorDebtModel;
        /// <summary>
        /// File chosen in DoPrintFile, kept in a field because the OnPrintPage handler has no other
        /// way to learn which image to draw.
        /// </summary>
        public FileInfo fileInfo;
        /// <summary>
        /// Preview control for pdf/doc/docx files; SelectItem adds it to Controls only when needed
        /// and removes the image preview in exchange.
        /// </summary>
        private readonly PreviewHandlerHost previewHandlerHost = new PreviewHandlerHost();
        /// <summary>
        /// Thumbnail preview for every other file type; SelectItem and previewHandlerHost swap
        /// places in Controls so that only one is shown.
        /// </summary>
        private readonly PictureBox newPreview = new PictureBox();
        /// <summary>
        /// Every callback id handed out by GetReceivableAnalyse is appended here.
        /// </summary>
        private readonly IList<Guid> _callbackIds = new List<Guid>();
        private readonly ISaleObjectKMBridge m_SaleObjectKMBridge;
        private readonly JavaScriptSerializer javaScriptSerializer = new JavaScriptSerializer();
        private delegate void ScriptCallback(Guid callbackId, string data);
        /// <summary>
        /// Assigned inside bw_DoWork and invoked from bw_RunWorkerCompleted; it is null until the
        /// first worker has started running.
        /// </summary>
        private ScriptCallback handlerGetDataDelegate;
        /// <summary>
        /// In-memory list of attached files sent to the page; filled by LoadFileList, extended by
        /// DoAddImage, and serialized as the fileList of the model.
        /// </summary>
        List<FileItem> currentFileList = new List<FileItem>();

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Runs the designer setup first, then overrides ClientSize for the current DPI; the public
        /// constructor chains here before loading any data.
        /// </summary>
        private FormDebtorDebtProps()
        {
            InitializeComponent();
            CustomInitializeComponent();
        }

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="manProcId">Идентивикатор процедуры банкротства</param>
        /// <param name="debtorDebtId">Идентификатор дебитора</param>
        /// <param name="procedureTypeId">Тип процедуры</param>
        /// <param name="userId">Идентифкатор пользователя</param>
        /// <param name="debtorDebtBridge">мост лицензии</param>
        public FormDebtorDebtProps(Guid manProcId, Guid debtorDebtId, Guid procedureTypeId, Guid userId, IDebtorDebtBridge debtorDebtBridge, ISaleObjectKMBridge saleObjectKMBridge) : this()
        {
            // The license token and support flag are copied now; other bridge flags, such as
            // HasMimelioSubscribe, are read from the bridge each time they are used.
            m_token = debtorDebtBridge.LicenseToken;
            m_HasSupportLicense = debtorDebtBridge.HasSupportLicense;

            m_debtorDebtId = debtorDebtId;
            m_manProcId = manProcId;
            m_procedureTypeId = procedureTypeId;
            m_userId = userId;

            // Index 0 is read without a count check here and for the debtor below, so the
            // procedure and its debtor must exist.
            ManagerProcedureDS dsManagerProcedure =
                ManagerProcedureBO.GetByManProcId(manProcId);
            // Guid.Empty stands for "no parent"; it equals none of the procedure-type GUIDs
            // compared below, so only the procedure's own type then decides.
            Guid parent_id = Guid.Empty;
            if (!dsManagerProcedure.ManagerProcedure[0].Isp_parent_idNull())
                parent_id = dsManagerProcedure.ManagerProcedure[0].p_parent_id;
            // True when this procedure is one of three listed types, or when its parent is one of
            // five listed types; for example, a procedure whose parent is CompetitiveProceedings
            // counts as bankrupt even though its own type is not checked against that value.
            m_isBankrupt = m_procedureTypeId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) ||
                           m_procedureTypeId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) ||
                           m_procedureTypeId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) ||
                           parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) ||
                           parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) ||
                           parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) ||
                           parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)) ||
                           parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor));
            DeptorDS dsDeptor = DeptorBO.GetById(dsManagerProcedure.ManagerProcedure[0].deptor_id);
            m_isPhys = DeptorBO.IsPhysical(dsDeptor.Deptor[0]);

            // The debt record must exist: row 0 is taken without a count check.
            m_ds = DeptorDebtsBO.GetByID(m_debtorDebtId, null);

            m_row = m_ds.DeptorsDebt[0];
            // NewDeptorsDebtRow creates the row without adding it to the table, so the snapshot
            // never gets persisted; the ItemArray clone copies the current column values into it.
            m_SaveRow = m_ds.DeptorsDebt.NewDeptorsDebtRow();
            m_SaveRow.ItemArray = m_row.ItemArray.Clone() as object[];

            m_DebtorDebtBridge = debtorDebtBridge;
            m_SaleObjectKMBridge = saleObjectKMBridge;
            m_PhotoBo = new PhotoBO(m_debtorDebtId, m_manProcId);

            // Runs before the form is shown, so the file list is already in place when the page
            // first asks for the model.
            LoadFileList();

            SetChildFormStyle();
        }

        /// <summary>
        /// Sets the base position and size of both preview controls, the same 524x524 square at
        /// (320,90); the two never appear together because SelectItem swaps them.
        /// </summary>
        private void SetChildFormStyle()
        {
            var width = 524;
            var height = 524;

            previewHandlerHost.Location = new System.Drawing.Point(320, 90);
            previewHandlerHost.Name = "previewHandlerHost";
            previewHandlerHost.Size = new System.Drawing.Size(width, height);
            previewHandlerHost.TabIndex = 1;

            newPreview.Location = new System.Drawing.Point(320, 90);
            newPreview.Name = "newPreview";
            newPreview.Size = new System.Drawing.Size(width, height);
            newPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            newPreview.TabIndex = 0;
            newPreview.TabStop = false;
            newPreview.BackColor = Color.Transparent;
        }

        /// <summary>
        /// Масштабирование вкладки
        /// </summary>
        private void ScaleControl()
        {
            // Measures the screen DPI and, when it differs from 96, scales the form by DPI/96 by
            // hand with AutoScaleMode turned off. The preview controls are not yet in Controls at
            // this point, so Scale leaves them alone and the fixed DPI branches below move or
            // shrink them instead. Example: at 144 DPI the factor is 1.5, and the preview moves
            // from (320,90) to (450,140) and shrinks from 524 to 424 square.
            float scaleFactor = 1;
            const float dpi = 96;
            // ReSharper disable once RedundantNameQualifier
            using (System.Drawing.Graphics g = CreateGraphics())
            {
                m_Dpi = g.DpiX;
                scaleFactor = g.DpiX / dpi;
            }

            // At exactly 96 DPI the factor is 1, and neither the form nor the previews are
            // changed.
            if (scaleFactor == 1)
                return;

            // Automatic DPI scaling is turned off before the manual Scale so the two are not
            // applied together.
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            Scale(new SizeF(scaleFactor, scaleFactor));

            // Only 120, 144 and 168 DPI get preview adjustments; any other non-96 value scales the
            // form but leaves the previews at their base geometry.
            if (m_Dpi == 120)
            {
                previewHandlerHost.Location = new Point(previewHandlerHost.Location.X + 50, previewHandlerHost.Location.Y);
                newPreview.Location = new Point(newPreview.Location.X + 50, newPreview.Location.Y);
                return;
            }

            if (m_Dpi == 144)
            {
                previewHandlerHost.Location = new Point(previewHandlerHost.Location.X + 130, previewHandlerHost.Location.Y + 50);
                newPreview.Location = new Point(newPreview.Location.X + 130, newPreview.Location.Y + 50);
                previewHandlerHost.Size = previewHandlerHost.Size - new Size(100, 100);
                newPreview.Size = newPreview.Size - new Size(100, 100);
                return;
            }

            if (m_Dpi == 168)
            {
                previewHandlerHost.Location = new Point(previewHandlerHost.Location.X + 150, previewHandlerHost.Location.Y + 60);
                newPreview.Location = new Point(newPreview.Location.X + 150, newPreview.Location.Y + 60);
                previewHandlerHost.Size = previewHandlerHost.Size - new Size(100, 100);
                newPreview.Size = newPreview.Size - new Size(100, 100);
            }
        }

        /// <summary>
        /// Sets the startup ClientSize from a base of 935x735, shrunk when DPI is above 96 by
        /// dividing by DPI and multiplying by 98. Example at 120 DPI: 735/120*98 = 600.25 gives
        /// height 600, and 935/120*98 = 763.58 gives width 764. At 96 DPI or below the base size is
        /// kept as is.
        /// </summary>
        private void CustomInitializeComponent()
        {
            int w = 935;
            int h = 735;

            using (Graphics g = CreateGraphics())
            {
                int dpi = Convert.ToInt32(g.DpiX);
                if (dpi > 96)
                {
                    double _h = (Convert.ToDouble(h) / dpi) * 98;
                    double _w = (Convert.ToDouble(w) / dpi) * 98;

                    h = Convert.ToInt32(_h);
                    w = Convert.ToInt32(_w);
                }
            }

            ClientSize = new System.Drawing.Size(w, h);

        }

        /// <summary>
        /// Order matters here: the preview geometry is reset to its base values first, so the
        /// offsets ScaleControl adds start from that base.
        /// </summary>
        private void OnLoad(object sender, EventArgs e)
        {
            SetChildFormStyle();

            // Loads the hosting page; the page later calls back into this form's public methods.
            WebBrowser.Navigate(PathHelper.FormDebtorDebtProps);
            SetContextMenuItemForInputElement();

            SendScreenToGoogleAnalitycs(Text);

            ScaleControl();
        }

        /// <summary>
        /// Загрузка списка приложенных файлов
        /// </summary>
        private void LoadFileList()
        {
            // Fills currentFileList with every attached file except .bnd, .mdb and .db, all marked
            // as not new. The extension check is case-sensitive, and any exception ends the loop
            // silently, which leaves the list with whatever was added so far.
            try
            {
                for (int i = 0; i <= m_PhotoBo.GetItemsCount() - 1; i++)
                {
                    string fileName = m_PhotoBo.GetItemNameById(i);
                    string extension = Path.GetExtension(fileName);
                    if (extension != ".bnd" && extension != ".mdb" && extension != ".db")
                        currentFileList.Add(new FileItem(fileName, false));
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Выбор элемента из контрола  лревьюера
        /// </summary>
        public void SelectItem(string fileName)
        {
            // An empty name does nothing, and the current preview stays as it is.
            if (fileName != string.Empty)
            {
                // pdf, docx and doc go to the preview handler host; any other extension, including
                // upper-case variants of these, is shown as a shell thumbnail.
                if (Path.GetExtension(fileName) == ".pdf" || Path.GetExtension(fileName) == ".docx" || Path.GetExtension(fileName) == ".doc")
                {
                    Controls.Remove(newPreview);
                    Controls.Add(previewHandlerHost);
                    // Child index 0 puts the preview in front of the browser control it overlaps.
                    Controls.SetChildIndex(previewHandlerHost, 0);

                    var fullpath = Path.Combine(m_PhotoBo.RootFolder, fileName);
                    previewHandlerHost.Open(fullpath);
                }
                else
                {
                    Controls.Remove(previewHandlerHost);
                    Controls.Add(newPreview);
                    Controls.SetChildIndex(newPreview, 0);

                    // The thumbnail is requested at 512 px below 150 DPI and at 256 px otherwise,
                    // so on a scaled form the image stays within the shrunken preview area.
                    int thumbnailSize = m_Dpi < 150 ? 512 : 256;

                    var interopBitmap = WindowsThumbnailProvider.GetThumbnail(
                        Path.Combine(m_PhotoBo.RootFolder, fileName),
                        thumbnailSize,
                        thumbnailSize,
                        ThumbnailOptions.None
                    );

                    newPreview.Image = (Image)interopBitmap;
                }
            }
        }

        /// <summary>
        /// Удаление предпросмотра
        /// </summary>
        public void DeletePreview()
        {
            // Removes both preview controls; removing one that is not in Controls has no effect.
            Controls.Remove(newPreview);
            Controls.Remove(previewHandlerHost);
        }

        /// <summary>
        /// Удалить файл
        /// </summary>
        public bool DoDeleteImage(string fileName)
        {
            // Only asks the user to confirm and deletes nothing. The page marks the file, and
            // SaveChangeFileList removes the marked files from disk on save. An empty or null name
            // returns false without asking.
            if (!string.IsNullOrEmpty(fileName))
                return OBVEVO.Common.Alert.YesNoWarning(this, "Вы действительно хотите удалить этот файл?");

            return false;
        }

        /// <summary>
        /// Загрузка нового изображения
        /// </summary>
        public string DoAddImage()
        {
            // Lets the user pick files, copies each new one straight into the record's photo
            // folder, and returns a JSON array of only the items added by this call. A name
            // already in currentFileList (exact, case-sensitive match) is skipped with a notice.
            // If copying fails partway, the exception is logged, and the files copied before it
            // are still added and returned.
            List<FileItem> newFiles = new List<FileItem>();
            try
            {
                using (OpenFileDialog openFileDialog = new OpenFileDialog())
                {
                    openFileDialog.Filter = @"Файлы рисунков (*.BMP;*.JPG;*.JPEG;*.PNG;*.GIF;*.TIFF;*.TGA;*.PDF;*.DOCX;*.DOC;)|*.BMP;*.JPG;*.JPEG;*.PNG;*.GIF;*.TIFF;*.TGA;*.PDF;*.DOCX;*.DOC;";
                    openFileDialog.Multiselect = true;
                    if (openFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        var folderPath = AttachedFileHelper.GetCurrentFilesPath(m_manProcId, m_debtorDebtId, AttachedFilePath.Photo);

                        foreach (string _fileName in openFileDialog.FileNames)
                        {
                            var _file = new FileInfo(_fileName);

                            if (currentFileList.FindIndex(f => f.Name == _file.Name) == -1)
                            {
                                // Добавляем в список только если уникальный, информацию о файле сохраняем только после сохранения карточки
                                FileItem file = new FileItem(_file.Name, true);

                                // The copy happens now, before the record is saved; that is why
                                // ClearChangedList must delete Create-status files when the user
                                // discards changes.
                                _file.CopyTo(Path.Combine(folderPath, _file.Name));

                                newFiles.Add(file);
                            }
                            else
                            {
                                OBVEVO.Common.Alert.Info(this, String.Format("Файл с именем \"{0}\" уже существует!", _fileName));
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                m_log.ErrorFormat("Ошибка при попытке добавить приложенный файл:", ex);
            }

            // The shared list is extended only after the loop, so a failed call adds the
            // successful copies and nothing else.
            if (newFiles.Any())
                currentFileList.AddRange(newFiles);

            return JsonConvert.SerializeObject(newFiles);
        }
        /// <summary>
        /// Печать файла
        /// </summary>
        public void DoPrintFile(string fileName)
        {
            // Prints an attached file after a printer dialog. Image extensions listed in
            // AttachedFileInfo are drawn on one page through PrintDocument; any other type is
            // passed to the shell "PrintTo" verb with the chosen printer name. A missing file
            // returns before any dialog is shown, and errors are logged, not raised.
            try
            {
                // Stored in the field because OnPrintPage reads it during Print.
                fileInfo = new FileInfo(Path.Combine(m_PhotoBo.RootFolder, fileName));
                if (!fileInfo.Exists)
                    return;

                using (PrintDialog printDialog = new PrintDialog())
                {
                    if (printDialog.ShowDialog() == DialogResult.OK)
                    {
                        // The extension is lower-cased before the lookup, so ".JPG" and ".jpg"
                        // take the same path.
                        if (AttachedFileInfo.ImageFileExtensions.Contains(fileInfo.Extension.ToLower()))
                        {
                            printDialog.Document = new PrintDocument { PrinterSettings = printDialog.PrinterSettings };
                            printDialog.Document.PrintPage += OnPrintPage;
                            printDialog.Document.Print();
                            // Print runs synchronously, so removing the handler right after it
                            // keeps handlers from piling up on later prints.
                            printDialog.Document.PrintPage -= OnPrintPage;
                        }
                        else
                        {
                            // The printer name goes into the arguments wrapped in doubled quotes
                            // so that names with spaces arrive as one argument.
                            ProcessStartInfo printProcessInfo = new ProcessStartInfo(fileInfo.FullName)
                            {
                                Arguments = $"\"\"{printDialog.PrinterSettings.PrinterName}\"\"",
                                CreateNoWindow = true,
                                WindowStyle = ProcessWindowStyle.Hidden,
                                UseShellExecute = true,
                                Verb = "PrintTo"
                            };
                            Process.Start(printProcessInfo);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                m_log.ErrorFormat("Ошибка при попытке напечатать файл:", e);
            }


        }

        private void OnPrintPage(object sender, PrintPageEventArgs ev)
        {
            // Draws the image at its native size from the page's top-left corner; no fitting or
            // extra pages are done.
            ev.Graphics.DrawImage(Image.FromFile(fileInfo.FullName), new Point());
        }

        /// <summary>
        /// Отображение расположения папки
        /// </summary>
        public void OpenFolder(string fileName)
        {
            // Opens the record's attachment folder in the shell, or opens Explorer with a given
            // file selected. If the folder returned by GetRootFolder does not exist, nothing
            // happens.
            var filePath = string.Empty;
            var _path = m_PhotoBo.GetRootFolder();
            if (!string.IsNullOrEmpty(fileName))
            {
                filePath = Path.Combine(m_PhotoBo.RootFolder, fileName);
            }
            if (Directory.Exists(_path))
            {
                if (string.IsNullOrEmpty(filePath))
                {
                    Process.Start(_path);
                }
                else
                {
                    Process.Start("explorer", "/select, \"" + filePath + "\"");
                }
            }
        }

        /// <summary>
        /// Supplies the license token held since construction to the WebBrowserFormBase machinery.
        /// </summary>
        public override string GetToken()
        {
            return m_token;
        }

        /// <summary>
        /// Starts the analysis fetch on a new BackgroundWorker and returns a fresh callback id at
        /// once; the page later receives the result through window.externalObj.success with that
        /// id. The worker gets this form's debt id, not the data argument.
        /// </summary>
        public string GetReceivableAnalyse(string data)
        {
            Guid callBackId = Guid.NewGuid();
            _callbackIds.Add(callBackId);

            bw = new BackgroundWorker();
            //создаем новый экземпляр BackgroundWorker
            bw.WorkerSupportsCancellation = true;
            //разрешаем возможность остановки асинхронной операции
            bw.DoWork += bw_DoWork;
            //добавляем метод обработки события выполнения операции в бэкграунд
            bw.RunWorkerCompleted += bw_RunWorkerCompleted;
            //добавляем метод обработки события выполнения операции не в бэкграунд

            var arg = new AnalyseCallbackArgs();
            arg.Data = m_debtorDebtId.ToString();
            arg.CallbackId = callBackId;
            // The worker was just created, so IsBusy is false here and the work always starts.
            if (!bw.IsBusy)
                bw.RunWorkerAsync(arg);

            return callBackId.ToString();
        }

        /// <summary>
        /// обработка асинхронного метода для GetReceivableAnalyse
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="workerEventArgs"></param>
        private void bw_DoWork(object sender, DoWorkEventArgs workerEventArgs)
        {
            // Runs on the worker thread. It begins with the API's empty placeholder data, replaces
            // it with the real analysis only when both the support license and HasMimelioSubscribe
            // are present, and fills blank fields with defaults. Any exception inside the try
            // still produces a Result carrying the callback id and the current data, so the page
            // gets an answer. Cancellation is checked before and after the remote call and before
            // the result is set.
            handlerGetDataDelegate = new ScriptCallback(OnDataReceived);
            var args = (AnalyseCallbackArgs)workerEventArgs.Argument;

            var analyticApi = new DebtorAnalyticsAPI(OBVEVO.Common.Settings.Instance.ALinkAnalytics, "", m_token, null);

            DebtAnalyticData data = analyticApi.GetEmptyDebtAnalyticData();
            try
            {
                var debtor_debt_id = args.Data;

                if (bw.CancellationPending)
                {
                    workerEventArgs.Cancel = true;
                    return;
                }

                if (m_DebtorDebtBridge.HasSupportLicense && m_DebtorDebtBridge.HasMimelioSubscribe)
                {
                    // The debt id travels as a string in the argument struct and is parsed back to
                    // a Guid here.
                    data = analyticApi.GetReceivableAnalyseById(new Guid(debtor_debt_id));
                }

                if (bw.CancellationPending)
                {
                    workerEventArgs.Cancel = true;
                    return;
                }

                // Blank URL and price become empty strings, and a blank description gets a fixed
                // "no data yet" message, so the page always receives strings instead of nulls.
                if (String.IsNullOrEmpty(data.MimelioUrl)) data.MimelioUrl = string.Empty;

                if (String.IsNullOrEmpty(data.ShortDescription)) data.ShortDescription = "Нет данных о дебиторской задолженности или анализ дебиторской задолженности еще не готов";

                if (String.IsNullOrEmpty(data.MimelioPrice)) data.MimelioPrice = string.Empty;

                if (bw.CancellationPending)
                {
                    workerEventArgs.Cancel = true;
                    return;
                }

                workerEventArgs.Result = new AnalyseCallbackArgs(args.CallbackId, JsonConvert.SerializeObject(data));
            }
            catch (WebException ex)
            {
                // A protocol error whose HTTP response is 404 is still answered but not logged;
                // every other WebException is logged.
                bool logIt = true;
                if (ex.Status == WebExceptionStatus.ProtocolError && ex.Response != null)
                {
                    HttpWebResponse resp = ex.Response as HttpWebResponse;
                    if (resp != null && resp.StatusCode == HttpStatusCode.NotFound)
                    {
                        // 404 не логируем - для продавца бывает много запросов по которым
                        // еще нет анализа
                        logIt = false;
                    }
                }
                if (logIt)
                {
                    m_log.ErrorFormat("Ошибка при получении данных об анализе дебиторской задолженности: {0}", ex);
                }
                workerEventArgs.Result = new AnalyseCallbackArgs(args.CallbackId, JsonConvert.SerializeObject(data));
            }
            catch (Exception ex)
            {
                m_log.ErrorFormat("Ошибка при получении данных об анализе дебиторской задолженности: {0}", ex);

                workerEventArgs.Result = new AnalyseCallbackArgs(args.CallbackId, JsonConvert.SerializeObject(data));
            }
        }

        /// <summary>
        /// Передача значений в js-скрипт
        /// </summary>
        /// <param name="callbackId">Идентификатор обратного вызова</param>
        /// <param name="data">данные в формате json</param>
        private void OnDataReceived(Guid callbackId, string data)
        {
            // Marshals to the UI thread when needed by re-invoking itself through the delegate,
            // then calls window.externalObj.success(callbackId, data) in the hosted page.
            if (WebBrowser.InvokeRequired)
            {
                Invoke(handlerGetDataDelegate, callbackId, data);
            }
            else
            {
                BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", new object[] { callbackId, data });
            }
        }

        /// <summary>
        /// Runs on the UI thread after bw_DoWork. It skips delivery if the run was cancelled or
        /// cancellation is pending on either the finishing worker or the current bw, which may
        /// already be a newer worker. After a delivered result it unsubscribes itself from that
        /// worker. Exceptions are logged and rethrown.
        /// </summary>
        private void bw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs workerEventsArgs)
        {
            try
            {
                var worker = (BackgroundWorker)sender;
                if (!(workerEventsArgs.Cancelled || worker.CancellationPending || (bw != null && bw.CancellationPending)))
                {
                    var o = (AnalyseCallbackArgs)workerEventsArgs.Result;
                    handlerGetDataDelegate.Invoke(o.CallbackId, o.Data);

                    if (worker != null)
                        worker.RunWorkerCompleted -= bw_RunWorkerCompleted;
                }

            }
            catch (Exception ex)
            {
                m_log.ErrorFormat("Ошибка при получении данных об анализе дебиторской задолжнности: {0}", ex);
                throw ex;
            }
        }




        /// <summary>
        /// Получить модель дебиторской задолженности
        /// </summary>
        public string GetDebitorDebtModel()
        {
            // Builds the JSON model the page shows, entirely from m_row, currentFileList, the
            // bridge flags and income transactions. Nullable text columns become "" and nullable
            // sums become 0. Each stored sub-form JSON (claim, court, writs, bankruptcy, sale) is
            // turned into a one-line summary only when it is non-empty. The model is also kept in
            // _debitorDebtModel.
            _debitorDebtModel = new DebtorDebtRecord();

            _debitorDebtModel.id = m_row.ID;
            _debitorDebtModel.number = m_row.DebtNumber;

            // Дебитор
            _debitorDebtModel.debitor = new DebitorInfo();

            _debitorDebtModel.debitor.name = m_row.DebitorName;
            _debitorDebtModel.debitor.address = m_row.DebitorAddress;
            _debitorDebtModel.debitor.inn = m_row.inn;
            _debitorDebtModel.debitor.ogrn = m_row.debitor_ogrn;

            _debitorDebtModel.debt = new DebtInfo();

            // Краткое описание дебиторской задолженности
            _debitorDebtModel.debt.sum = m_row.Summ;
            // Dates are formatted with ToShortDateString, so their text follows the current
            // culture.
            _debitorDebtModel.debt.date = !m_row.IsDebtDateNull() ? m_row.DebtDate.ToShortDateString() : "";
            _debitorDebtModel.vid_doc = !m_row.Isdebt_document_reasonNull() ? m_row.debt_document_reason : "";
            _debitorDebtModel.num_doc = !m_row.Isdebt_number_reasonNull() ? m_row.debt_number_reason : "";
            _debitorDebtModel.date_doc = !m_row.Isdebt_date_reasonNull() ? m_row.debt_date_reason.ToShortDateString() : "";

            _debitorDebtModel.continueCreateDebitor = false;

            _debitorDebtModel.itemExclude = m_row.item_exclude;
            _debitorDebtModel.reasonForExcluded = !m_row.Isreason_for_exclusionNull() ? m_row.reason_for_exclusion : "";
            _debitorDebtModel.itemNotIncluded = m_row.not_included;

            // Общая информация
            _debitorDebtModel.sum_debt_primary = !m_row.IsSummNull() ? m_row.Summ : 0;
            _debitorDebtModel.sum_repaid_debtor = !m_row.Issum_repaid_debtorNull() ? m_row.sum_repaid_debtor : 0;
            _debitorDebtModel.sum_debt_current = !m_row.IsSummNull() ? m_row.Summ : 0;
            _debitorDebtModel.sum_exacted = !m_row.IsExactSummNull() ? m_row.ExactSumm : 0;
            _debitorDebtModel.sum_estimated = !m_row.IsDebtValueNull() ? m_row.DebtValue : 0;
            _debitorDebtModel.sum_debited = !m_row.Issum_debitedNull() ? m_row.sum_debited : 0;

            _debitorDebtModel.pretenzion_info = !m_row.Isdebt_pretenzionNull() && !m_row.debt_pretenzion.Equals(string.Empty) ? GetPretenzionInfo(m_row.debt_pretenzion) : "";
            _debitorDebtModel.court_info = !m_row.Isdebt_courtNull() && !m_row.debt_court.Equals(string.Empty) ? GetCourtInfo(m_row.debt_court) : "";
            _debitorDebtModel.executive_documents_info = !m_row.Isdebt_executive_documentsNull() && !m_row.debt_executive_documents.Equals(string.Empty) ? GetExecutiveDocumentsInfo(m_row.debt_executive_documents) : "";
            _debitorDebtModel.bankruptcy_info = !m_row.Isdebtor_bankruptcyNull() && !m_row.debtor_bankruptcy.Equals(string.Empty) ? GetDebitorBankruptcyInfo(m_row.debtor_bankruptcy) : "";
            _debitorDebtModel.sale_info = !m_row.Isdebt_saleNull() && !m_row.debt_sale.Equals(string.Empty) ? GetDebtSaleInfo(m_row.debt_sale) : "";

            // An analysis price or URL column that is null is shown as a placeholder ("н/д" or a
            // fixed site address) instead of an empty value.
            _debitorDebtModel.mimelioPrice = !m_row.Isanalyse_priceNull() ? m_row.analyse_price : "н/д";
            _debitorDebtModel.mimelioUrl = !m_row.Isanalyse_urlNull() ? m_row.analyse_url : "https://mimelio.ru";
            _debitorDebtModel.mimelioData = !m_row.Isanalyse_dataNull() ? m_row.analyse_data : "";
            // Null counts as false, so sending is allowed only when the column holds true.
            _debitorDebtModel.allowSendToMimelio = !m_row.Isallow_send_to_mimelioNull() && m_row.allow_send_to_mimelio;
            _debitorDebtModel.comment = !m_row.IscommentNull() ? m_row.comment : "";
            _debitorDebtModel.fileList = currentFileList;
            _debitorDebtModel.inReport = m_row.in_report;
            // The stored numeric stage id is cast to BiddingItemStages and sent as its name;
            // SaveDebtorDebts maps the name back to an id.
            _debitorDebtModel.bidding_stage = ((BiddingItemStages)m_row.bidding_stage_id).GetNameByValue();

            // The stored region code is turned into a region name; SaveDebtorDebts finds the code
            // again by an exact name match.
            _debitorDebtModel.region = !m_row.Isregion_codeNull() ? RegionAddressHelper.RegionByCode(m_row.region_code) : "";

            _debitorDebtModel.recepients = new ExposureRecipients();
            _debitorDebtModel.recepients.ToAll = m_row.recepients_to_all;
            _debitorDebtModel.recepients.ToSelectedPro = m_row.recepients_to_pro;
            // Stored recipients and property classes are JSON lists; an empty or null column
            // yields an empty list, so the page never gets null for them.
            if (!string.IsNullOrEmpty(m_row.recepient_pro_json))
            {
                _debitorDebtModel.recepients.SelectedPro = 
                    javaScriptSerializer.Deserialize<List<ExposureRecipientPro>>(m_row.recepient_pro_json);
            } 
            else
            {
                _debitorDebtModel.recepients.SelectedPro = new List<ExposureRecipientPro>();
            }

            if (!string.IsNullOrEmpty(m_row.fedresurs_class_json))
            {
                _debitorDebtModel.fedresurs_class =
                    javaScriptSerializer.Deserialize<List<Efrsb_property_class>>(m_row.fedresurs_class_json);
            }
            else
            {
                _debitorDebtModel.fedresurs_class = new List<Efrsb_property_class>();
            }

            // Корректировка суммы долга
            _debitorDebtModel.Exact = DebtExactModel.GetDebtExact(
                m_row, 
                AccountTransactionBO.GetByManprocIdTransactionType(
                    m_manProcId,
                    DBCommon.AccountingTypeEnum.Income
                ).AccountTransaction);

            // Списание дебиторской задолженности
            _debitorDebtModel.Deduct = DebtDeductModel.GetDebtDeduct(m_row.deduct_json);

            // Поступления от должника
            _debitorDebtModel.Repaynment = RepaynmentDebtorDebtModel.GetRepaynmentDebtorDebt(
                m_row,
                AccountTransactionBO.GetByManprocIdTransactionType(
                    m_manProcId,
                    DBCommon.AccountingTypeEnum.Income
                ).AccountTransaction);

            _debitorDebtModel.HasMimelioSubscribe = m_DebtorDebtBridge.HasMimelioSubscribe;
            _debitorDebtModel.HasSupport = m_DebtorDebtBridge.HasSupportLicense;

            // True only for a non-null revision that parses as a positive integer; for example "3"
            // gives true, and "0" or "abc" give false.
            _debitorDebtModel.HasOldDownloadedAnalyse = !m_row.Isanalyse_revisionNull() && int.TryParse(m_row.analyse_revision, out var revision) && revision > 0;

            return JsonConvert.SerializeObject(_debitorDebtModel);
        }

        /// <summary>
        /// Открыть форму изменения поступлений
        /// </summary>
        /// <param name="repaynmentJson"></param>
        /// <param name="sumRepaid"> Сумма поступлений, отображаемая не в форме, а в самой вкладке (чтобы при открытии формы поступлений изменения сумм сразу отображались). </param>
        /// <returns></returns>
        public string OpenFormOfRepaintment(string repaynmentJson, string sumRepaid)
        {
            // Opens the repayment editor with the page's current repayment JSON and the sum shown
            // on the tab. On OK it writes the new total into sum_repaid_debtor, persists the
            // record, and returns the edited model as JSON; otherwise it returns an empty string.
            var formRepaynmentDebtDebtor = new FormRepaymentDebtorDebt(m_debtorDebtId,m_DebtorDebtBridge, m_manProcId,
                sumRepaid, m_row.DebitorName, m_ds, RepaynmentDebtorDebtModel.GetRepaynmentDebtorDebt(repaynmentJson));
            // The statistics call is made before the dialog opens, whatever the user then does.
            m_DebtorDebtBridge.SendStatisticsToDatamartSpecifyRepaidSum();
            formRepaynmentDebtDebtor.ShowDialog(this);
            if (formRepaynmentDebtDebtor.DialogResult == DialogResult.OK)
            {
                m_row.sum_repaid_debtor = formRepaynmentDebtDebtor._repaynmentDebtorDebt.TotalAmount;
                // Update() with no arguments resolves to the private Update below, because a
                // derived-class method that fits the call takes precedence over Control.Update, so
                // it persists m_ds/m_row and logs the change.
                Update();

                return RepaynmentDebtorDebtModelExtension.GetJson(formRepaynmentDebtDebtor
                    ._repaynmentDebtorDebt);
            }
            return string.Empty;
        }


        /// <summary>
        /// Opens the debt-adjustment editor; on OK the total is written into both ExactSumm and
        /// sum_exacted before saving, so the two columns stay equal. Returns the edited JSON, or an
        /// empty string on cancel.
        /// </summary>
        public string OpenFormDebtExact(string exactJson)
        {

            var fh = new FormDebtExact(m_debtorDebtId, m_DebtorDebtBridge, m_manProcId, DebtExactModel.GetDebtExact(exactJson));
            DialogResult result = fh.ShowDialog();

            if (result == DialogResult.OK)
            {
                m_row.ExactSumm = fh._debtExact.TotalAmount;
                m_row.sum_exacted = fh._debtExact.TotalAmount;
                Update();

                return DebtExactModelExtension.GetJson(fh._debtExact);
            }
            return string.Empty;
        }

        /// <summary>
        /// Opens the write-off editor and returns its JSON on OK, after a statistics event. Nothing
        /// is written to m_row here; the write-off list reaches deduct_json only through
        /// SaveDebtorDebts.
        /// </summary>
        public string OpenFormDebtDeduct(string deductJson)
        {

            FormDebtDeduct fh = new FormDebtDeduct(DebtDeductModel.GetDebtDeduct(deductJson));
            DialogResult result = fh.ShowDialog();

            if (result == DialogResult.OK)
            {
                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, m_manProcId,
                    DMStatisticSections.FormDebtDeductSave, null);

                return DebtDeductModelExtension.GetJson(fh.debtdeduct);
            }
            return string.Empty;
        }


        /// <summary>
        /// Opens the exclusion-reason editor after a click statistic. It returns the new reason on
        /// OK, or the reason that was passed in otherwise. The row is not changed here.
        /// </summary>
        public string OpenFormreasonForExcluded(string reason)
        {
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, m_manProcId,
                DMStatisticSections.Debtor_DebtFromAccountExclusionClick, null);
            
            var f = new BankruptcyEstate.ReasonForObjectExclusion.FormReasonForObjectExclusion(reason, m_manProcId);
            if (f.ShowDialog() == DialogResult.OK)
            {
                return f.ReasonForExclusion;
            }

            return reason;
        }

        /// <summary>
        /// Открыть форму претезнии
        /// </summary>
        /// <param name="jsonString">Претензия в формате Json</param>
        public string OpenFormPretenzionProps(string jsonString)
        {
            // Opens the claim editor, either blank or seeded from the stored claim JSON when one
            // exists. On OK it stores the JSON and the has_request flag, saves, and returns the
            // one-line summary; otherwise it returns the argument unchanged, so the page's value
            // stays as it was.
            string pretenzionJsonData = string.Empty;
            string pretenzionStringInfo = string.Empty;
            DeptorsDebtDS.DeptorsDebtRow selected_row = m_row;
            FormPretenzionProps fh;
            if (selected_row.Isdebt_pretenzionNull() || selected_row.debt_pretenzion == "")
            {
                fh = new FormPretenzionProps(m_isPhys, m_procedureTypeId, m_manProcId, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }
            else
            {
                fh = new FormPretenzionProps(selected_row.debt_pretenzion, m_isPhys, m_procedureTypeId, m_manProcId, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }

            fh.ShowDialog(this);

            if (fh.DialogResult == DialogResult.OK)
            {
                pretenzionJsonData = fh._pretenzionData;
                pretenzionStringInfo = GetPretenzionInfo(pretenzionJsonData);
                selected_row.debt_pretenzion = pretenzionJsonData;
                selected_row.has_request = fh._has_request;
                Update();

                return pretenzionStringInfo;
            }
            return jsonString;


        }

        /// <summary>
        /// Открыть форму с данными о направлении искового заявления
        /// </summary>
        /// <param name="jsonString">Данные в формате json</param>
        public string OpenFormCourtProps(string jsonString)
        {
            // Same pattern for the lawsuit data: seed from debt_court when present, store and save
            // on OK, and return the summary text or the original argument.
            string courtJsonData = string.Empty;
            string courtStringInfo = string.Empty;
            DeptorsDebtDS.DeptorsDebtRow selected_row = m_row;
            FormDebtCourtProps fh;
            if (selected_row.Isdebt_courtNull() || selected_row.debt_court == "")
            {
                fh = new FormDebtCourtProps(m_isPhys, m_procedureTypeId, m_manProcId, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }
            else
            {
                fh = new FormDebtCourtProps(selected_row.debt_court, m_isPhys, m_procedureTypeId, m_manProcId, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }

            fh.ShowDialog(this);

            if (fh.DialogResult == DialogResult.OK)
            {
                courtJsonData = fh.courtData;
                courtStringInfo = GetCourtInfo(courtJsonData);
                selected_row.debt_court = courtJsonData;
                Update();

                return courtStringInfo;
            }
            return jsonString;


        }

        /// <summary>
        /// Открыть форму с данными по ИД
        /// </summary>
        /// <param name="jsonString">Данные в формате json</param>
        public string OpenFormExecutiveDocumentsProps(string jsonString)
        {
            // Same pattern for writs and enforcement proceedings, stored in
            // debt_executive_documents; returns the summary text on OK, else the original
            // argument.
            string executiveDocumentsJsonData = string.Empty;
            string executiveDocumentsStringInfo = string.Empty;
            DeptorsDebtDS.DeptorsDebtRow selected_row = m_row;
            FormExecutiveDocumentsProps fh;
            if (selected_row.Isdebt_executive_documentsNull() || selected_row.debt_executive_documents == "")
            {
                fh = new FormExecutiveDocumentsProps(m_isPhys, m_procedureTypeId, m_manProcId, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }
            else
            {
                fh = new FormExecutiveDocumentsProps(selected_row.debt_executive_documents, m_isPhys, m_procedureTypeId, m_manProcId, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }

            fh.ShowDialog(this);

            if (fh.DialogResult == DialogResult.OK)
            {
                executiveDocumentsJsonData = fh.executiveDocumentsData;
                executiveDocumentsStringInfo = GetExecutiveDocumentsInfo(executiveDocumentsJsonData);
                selected_row.debt_executive_documents = executiveDocumentsJsonData;
                Update();

                return executiveDocumentsStringInfo;
            }
            return jsonString;


        }

        /// <summary>
        /// Открыть форму с свойствами банкротства должника
        /// </summary>
        /// <param name="jsonString">Данные о банкротстве в формате json</param>
        public string OpenFormBankroptyInfoProps(string jsonString)
        {

            // Same pattern for the debtor's own bankruptcy data; this editor also receives the row
            // itself along with the stored JSON.
            string resultJsonData = string.Empty;
            DeptorsDebtDS.DeptorsDebtRow selected_row = m_row;
            FormDebtorBankruptcyProps fh;
            if (selected_row.Isdebtor_bankruptcyNull() || selected_row.debtor_bankruptcy == "")
            {
                fh = new FormDebtorBankruptcyProps(m_isPhys, m_procedureTypeId, m_manProcId, selected_row, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }
            else
            {
                fh = new FormDebtorBankruptcyProps(selected_row.debtor_bankruptcy, m_isPhys, m_procedureTypeId, m_manProcId, selected_row, m_DebtorDebtBridge, m_isBankrupt, selected_row.ID);
            }

            fh.ShowDialog(this);

            if (fh.DialogResult == DialogResult.OK)
            {
                resultJsonData = fh.BankruptcyData;
                selected_row.debtor_bankruptcy = resultJsonData;
                Update();

                return GetDebitorBankruptcyInfo(resultJsonData);
            }
            return jsonString;
        }

        /// <summary>
        /// Открыть форму информации о уступке прав требования Дебиторских задолженностей Дебитора
        /// </summary>
        /// <param name="jsonString">Данные в формате json</param>
        public string OpenFormSaleProps(string jsonString)
        {
            // Opens the sale (assignment of the claim) editor with the stored sale data, or empty
            // data when none exists. Abort closes this whole properties form and returns the
            // argument. On OK the sale JSON, sold flag and price are written, income may be
            // registered, and the record is saved; the sale summary is returned.
            FormDebtSaleProps fh = new FormDebtSaleProps
            (
                m_row.Isdebt_saleNull() || string.IsNullOrEmpty(m_row.debt_sale)
                    ? new DebtSaleData()
                    : JsonConvert.DeserializeObject<DebtSaleData>(m_row.debt_sale), m_isPhys, m_procedureTypeId,
                m_manProcId, m_DebtorDebtBridge, m_isBankrupt, m_row.ID, m_SaleObjectKMBridge
            );
            fh.ShowDialog(this);
           

            if (fh.DialogResult == DialogResult.Abort)
            {
                Close();
                return jsonString;
            }

            if (fh.DialogResult == DialogResult.OK)
            {
                string debtSaleJsonData = fh.DebtSale;
                m_row.debt_sale = debtSaleJsonData;
                DebtSaleData debtSaleDeserialData = JsonConvert.DeserializeObject<DebtSaleData>(debtSaleJsonData);
                //Если раньше отмечено не было, но сейчас отмечено, будем предлагать регистрировать доход
                bool soldItemChanged = debtSaleDeserialData.IsSold && !m_row.item_sold;

                m_row.item_sold = debtSaleDeserialData.IsSold;
                // An empty SoldSum, or an unsold debt, gives price 0; otherwise the text is
                // converted with the current culture.
                m_row.price_sold = debtSaleDeserialData.IsSold && debtSaleDeserialData.SoldSum != ""
                    ? Convert.ToDouble(debtSaleDeserialData.SoldSum)
                    : 0;

                if (soldItemChanged && OBVEVO.Common.Alert.YesNo(
                        this, "Зарегистрировать доход от продажи дебиторской задолженности?"))
                {
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, m_manProcId,
                        DMStatisticSections.LegalCase_Debtor_Debt_ClickRegisterProceeds, null);

                    double amount = Convert.ToDouble(m_row.price_sold);
                    Guid deptorId = ManagerProcedureBO.GetByManProcId(m_manProcId).ManagerProcedure[0].deptor_id;
                    string hint = "Поступления от реализации дебиторской задолженности";
                    string comment = $"Дебиторская задолженность {m_row.DebitorName}";
                    string hintInner = string.Empty;
                    // Builds the income hint from the contract number and date, each optional:
                    // number N and date D give "договор № N от D"; only D gives "от D"; neither
                    // gives an empty hint.
                    if (debtSaleDeserialData.SoldDocNum != "")
                    {
                        hintInner += $"договор № {debtSaleDeserialData.SoldDocNum}";
                    }

                    if (debtSaleDeserialData.SoldDate != "")
                    {
                        if (hintInner != "")
                        {
                            hintInner += " ";
                        }

                        hintInner += $"от {debtSaleDeserialData.SoldDate}";
                    }

                    m_SaleObjectKMBridge.AddTransactionForObjectKM(m_manProcId, deptorId, m_debtorDebtId, true, hint,
                        comment, hintInner, amount, false);
                }

                // Implementation method and payment flag are kept only while the debt is sold;
                // un-selling clears the method to null and the paid flag to false.
                if (m_row.item_sold)
                {
                    m_row.method_implementation = debtSaleDeserialData.MethodImplementation;
                    m_row.is_sale_paid = debtSaleDeserialData.IsSalePaid;
                }
                else
                {
                    m_row.Setmethod_implementationNull();
                    m_row.is_sale_paid = false;
                }
                
                Update();

                return GetDebtSaleInfo(debtSaleJsonData);
            }
            return jsonString;
        }

        /// <summary>
        /// Сохранение информации по кнопке добавить в реестр дебитору должнику
        /// </summary>
        /// <param name="jsonString">Данные в формате json</param>
        public void AddDebitorDebt(string jsonString)
        {

            // Saves only the sum and date of the record whose id is in the JSON. The "debitor" and
            // "debt" properties must themselves be JSON strings, since each is parsed a second
            // time. The row is reloaded from the database instead of using m_row, and Update then
            // makes that row the new change-log snapshot.
            Dictionary<string, object> values = (Dictionary<string, object>)javaScriptSerializer.DeserializeObject(jsonString);

            Dictionary<string, object> values_debitor = (Dictionary<string, object>)javaScriptSerializer.DeserializeObject((string)values["debitor"]);

            Dictionary<string, object> values_debt = (Dictionary<string, object>)javaScriptSerializer.DeserializeObject((string)values["debt"]);

            DeptorsDebtDS forRecord = DeptorDebtsBO.GetByID(new Guid(values["id"].ToString()), null);
            DeptorsDebtDS.DeptorsDebtRow selected_row = forRecord.DeptorsDebt[0];
            selected_row.ID = new Guid(values["id"].ToString());
            selected_row.Summ = Convert.ToDouble(values_debt["sum"]);

            selected_row.DebtDate = Convert.ToDateTime(values_debt["date"]);
            Update(forRecord, selected_row);
        }

        /// <summary>
        /// Сохранения информации по дебиторской задолженности
        /// </summary>
        /// <param name="jsonString">Данные в формате json</param>
        public void SaveDebtorDebts(string jsonString)
        {
            // Applies the page's whole model to a freshly loaded copy of the record, persists it,
            // and closes the form with OK. If anything throws, only the message is logged, and the
            // form stays open with nothing marked saved.
            try
            {

                var deserializedModel =
                    JsonConvert.DeserializeObject<DebtorDebtRecord>(jsonString);

                var dataset = DeptorDebtsBO.GetByID(deserializedModel.id, null);
                var debtorDebt = dataset.DeptorsDebt[0];

                debtorDebt.ExactSumm = deserializedModel.Exact.TotalAmount;
                debtorDebt.sum_exacted = deserializedModel.Exact.TotalAmount;

                //статистика по исключению из массы
                if ((debtorDebt.item_exclude == false) && (deserializedModel.itemExclude == true))
                    DMStatisticSender.Instance.SendStatistic("", "", "",
                        DMStatisticSections.Debtor_DebtFromMassExlusionCheckbox);

                debtorDebt.item_exclude = deserializedModel.itemExclude;


                debtorDebt.reason_for_exclusion = deserializedModel.reasonForExcluded;

                //статистика по включению в майл.
                if ((debtorDebt.not_included == false) && (deserializedModel.itemNotIncluded == true))
                    DMStatisticSender.Instance.SendStatistic("", "", "",
                        DMStatisticSections.Debtor_DebtFromNotIncludeInCommercialOffersCheckbox);
                debtorDebt.not_included = deserializedModel.itemNotIncluded;

                debtorDebt.comment = deserializedModel.comment;
                debtorDebt.DebtNumber = deserializedModel.number;

                debtorDebt.sum_repaid_debtor = deserializedModel.Repaynment.TotalAmount;
                // A missing estimated value is stored as 0, not null.
                debtorDebt.DebtValue =
                    deserializedModel.sum_estimated.HasValue
                        ? Convert.ToDouble(deserializedModel.sum_estimated.Value)
                        : 0;
                debtorDebt.sum_debited = deserializedModel.Deduct.TotalAmount;

                // Status depends on the write-off and the remaining sum: for example, sum_debited
                // 500 with a current sum of 0 gives Done; a write-off of 0, or any remaining sum,
                // gives Opened.
                var currentSumm = DeptorDebtsBO.GetCurrentSumm(debtorDebt);

                //если число непустое, больше 0  и текущее число =0, значит статус СПИСАНО
                if (!debtorDebt.Issum_debitedNull() && debtorDebt.sum_debited > 0 && currentSumm == 0)
                    debtorDebt.DebtStatus = (byte)TaskStatus.Done;
                else
                    debtorDebt.DebtStatus = (byte)TaskStatus.Opened;
                debtorDebt.in_report = deserializedModel.inReport;

                string mimelioData = deserializedModel.mimelioData;
                string mimelioPrice = deserializedModel.mimelioPrice;
                string mimelioUrl = deserializedModel.mimelioUrl;
                debtorDebt.analyse_data = mimelioData;
                debtorDebt.analyse_price = mimelioPrice;
                debtorDebt.analyse_url = mimelioUrl;

                // Must run before has_pinned_file is set, because it removes the successfully
                // deleted entries from the list; entries whose deletion failed stay in the list
                // and still count as attached.
                SaveChangeFileList(deserializedModel.fileList);

                debtorDebt.has_pinned_file = deserializedModel.fileList.Any();

                // Cleared first, so a region name with no matching entry, or one whose code does
                // not parse, ends up as null instead of keeping the old code.
                debtorDebt.Setregion_codeNull();
                string region = deserializedModel.region;
                short? regionCode = GetRegionCode(region);
                if (regionCode != null)
                    debtorDebt.region_code = regionCode.Value.ToString();

                debtorDebt.recepients_to_all = deserializedModel.recepients.ToAll;
                debtorDebt.recepients_to_pro = deserializedModel.recepients.ToSelectedPro;
                // Also cleared first: the recipients JSON is stored only for a non-empty list, and
                // both null and empty lists leave the column null.
                debtorDebt.Setrecepient_pro_jsonNull();
                if (deserializedModel.recepients.SelectedPro != null)
                {
                    if (deserializedModel.recepients.SelectedPro.Count > 0)
                    {
                        string serializedData = JsonConvert.SerializeObject(deserializedModel.recepients.SelectedPro);
                        debtorDebt.recepient_pro_json = serializedData;
                    }
                }

                var stage = GARTARO.Domain.BiddingItemStagesExtensions.GetByName(deserializedModel.bidding_stage);
                debtorDebt.bidding_stage_id = (short)stage;
                // The property-class JSON follows the same rule as the recipients, except that a
                // null list would throw here and end up in the catch below.
                debtorDebt.Setfedresurs_class_jsonNull();

                if (deserializedModel.fedresurs_class.Count > 0)
                    debtorDebt.fedresurs_class_json = JsonConvert.SerializeObject(deserializedModel.fedresurs_class);

                debtorDebt.deduct_json = deserializedModel.Deduct.GetJson();

                Update(dataset, debtorDebt);

                // Setting OK before Close keeps OnFormClosing from treating this as a discard and
                // asking about unsaved changes.
                this.DialogResult = DialogResult.OK;
                Close();
            }

            catch (Exception ex)
            {
                m_log.ErrorFormat("Ошибка при обновлении дебиторской задолженности: {0}",
                    ex.Message);
            }
        }

        /// <summary>
        /// Finds the region whose name matches exactly and returns its code as a short; it returns
        /// null when there is no match or when the code does not parse, for example a code with
        /// letters.
        /// </summary>
        private short? GetRegionCode(string region)
        {
            var found = RegionAddressDictionary.AllAddressRegion
                .FirstOrDefault(addressRegion => addressRegion.Name == region);

            if (found != null)
            {
                short code = 0;
                if (short.TryParse(found.Code, out code))
                {
                    return code;
                }
            }

            return null;
        }

        /// <summary>
        /// Открыть ЕГРЮЛ
        /// </summary>
        public void OpenDocEGRUL(string inn, string ogrn, string name)
        {
            // Passes the identifiers and this form as owner to the bridge.
            m_DebtorDebtBridge.OpenDocEGRUL(inn, ogrn, name, this);
        }

        /// <summary>
        /// Отменить создание дебиторской задолженности
        /// </summary>
        public void CancelCreate()
        {
            // Cancel routes the close through OnFormClosing's unsaved-change check, which can
            // still stop the close.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Открыть форму реестра дебиторских задолженностей в Редатировании или на добавление реестра
        /// </summary>
        /// <param name="jsonString">Дебиторская задолжнность в формате json</param>
        public string OpenDebtorDebts(string jsonString)
        {
            // Opens the register editor for this debt. On OK it adopts the dataset and row that
            // editor returns as m_ds/m_row and sends back a freshly built model; otherwise it
            // returns an empty string. m_SaveRow is left as it was.
            FormDebtorDebtRegister formDebtRegister = new FormDebtorDebtRegister(m_manProcId, m_debtorDebtId, m_userId, m_DebtorDebtBridge, m_SaleObjectKMBridge);
            formDebtRegister.ShowDialog(this);
            if (formDebtRegister.DialogResult == DialogResult.OK)
            {
                m_ds = formDebtRegister.debitorDebtDs;
                m_row = formDebtRegister.debitorDebtRow;
                return GetDebitorDebtModel();
            }
            return string.Empty;
        }



        /// <summary>
        /// Получить информацию о претензии
        /// </summary>
        /// <param name="pretenzionString">Претензия в формате json</param>
        public string GetPretenzionInfo(string pretenzionString)
        {
            // Builds the one-line claim status. A received answer gives the answer text plus the
            // confirmed sum when present; a sent claim with no answer gives "sent", the optional
            // send date, and "not yet confirmed". The two branches cannot both apply, and a claim
            // that was never sent gives an empty string.
            string pretenzionInfo = string.Empty;
            DebtPretenzionInfoData debtPretenzionInfoData = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(pretenzionString);
            if (debtPretenzionInfoData.IsAnswerReceived)
            {

                pretenzionInfo += "Получен ответ дебитора на претензию";
                if (!debtPretenzionInfoData.ApprovedSumm.Equals(string.Empty))
                {
                    pretenzionInfo += ", подтвержден долг на сумму " + debtPretenzionInfoData.ApprovedSumm.ToString();
                }
            }
            if (debtPretenzionInfoData.IsSend && !debtPretenzionInfoData.IsAnswerReceived)
            {
                pretenzionInfo += "Претензия отправлена";
                if (!debtPretenzionInfoData.SendDate.Equals(string.Empty))
                {
                    pretenzionInfo += " " + debtPretenzionInfoData.SendDate;
                }
                pretenzionInfo += ", долг еще не подтвержден дебитором";

            }


            return pretenzionInfo;
        }
        /// <summary>
        /// Получить информацию о статусе подачи в суд
        /// </summary>
        /// <param name="courtInfoString">Данные о подаче в суд в формате json</param>
        public string GetCourtInfo(string courtInfoString)
        {
            // Builds the lawsuit status when the suit was sent: with a hearing scheduled it
            // appends the optional date, time and court; without one it gives "filed" and the
            // optional send date. An unsent suit gives an empty string.
            string courtInfo = string.Empty;
            DebtCourtData debtCourtInfoData = JsonConvert.DeserializeObject<DebtCourtData>(courtInfoString);
            if (debtCourtInfoData.IsSend && debtCourtInfoData.IsCourtHearingScheduled)
            {

                courtInfo += "Назначено судебное заседание";
                if (debtCourtInfoData.CourtHearingDate != "")
                {
                    courtInfo += " на " + debtCourtInfoData.CourtHearingDate.ToString();
                }
                if (debtCourtInfoData.CourtHearingTime != "")
                {
                    courtInfo += " " + debtCourtInfoData.CourtHearingTime;
                }
                if (debtCourtInfoData.CourtTitle != "")
                {
                    courtInfo += " в " + debtCourtInfoData.CourtTitle;
                }
            }
            if (debtCourtInfoData.IsSend && !debtCourtInfoData.IsCourtHearingScheduled)
            {
                courtInfo += "Исковое заявление направлено";
                if (debtCourtInfoData.SendDate != "")
                {
                    courtInfo += ", " + debtCourtInfoData.SendDate;
                }

            }


            return courtInfo;
        }
        /// <summary>
        /// Получить информацию о исполнительных документах
        /// </summary>
        /// <param name="executiveDocumentsString">Исполнительные документы в формате json</param>
        public string GetExecutiveDocumentsInfo(string executiveDocumentsString)
        {
            // Builds the writ status. The later checks assign instead of append, so completed
            // proceedings override initiated ones, and both override the writ details. Example: a
            // writ with series, number and sum plus initiated proceedings shows only the
            // proceedings text.
            string executiveDocumentsInfo = string.Empty;
            DebtExecutiveDocumentsData debtExecutiveDocumentsData = JsonConvert.DeserializeObject<DebtExecutiveDocumentsData>(executiveDocumentsString);
            if (debtExecutiveDocumentsData.IsExecutiveListReceived)
            {
                executiveDocumentsInfo += "Получен исполнительный лист";
                if (!debtExecutiveDocumentsData.DocSeries.Equals(string.Empty))
                {
                    executiveDocumentsInfo += " " + debtExecutiveDocumentsData.DocSeries;
                }
                if (!debtExecutiveDocumentsData.DocNumber.Equals(string.Empty))
                {
                    executiveDocumentsInfo += " " + debtExecutiveDocumentsData.DocNumber;
                }
                if (!debtExecutiveDocumentsData.ExecutiveListSum.Equals(string.Empty))
                {
                    executiveDocumentsInfo += " на сумму " + debtExecutiveDocumentsData.ExecutiveListSum;
                }

            }
            if (debtExecutiveDocumentsData.IsEnforcementProceedingsInitiated)
            {
                executiveDocumentsInfo = "Исполнительное производство возбуждено";
            }
            if (debtExecutiveDocumentsData.IsEnforcementProceedingsCompleted)
            {
                executiveDocumentsInfo = "Исполнительное производство окончено/прекращено";
            }


            return executiveDocumentsInfo;
        }

        /// <summary>
        /// Получить информацию о банкротстве дебитора
        /// </summary>
        /// <param name="debitorBankruptcyString">Информация о банкротстве в формате json</param>
        public string GetDebitorBankruptcyInfo(string debitorBankruptcyString)
        {
            // Status 0 gives an empty string. Values 1 to 4 append their fixed abbreviation after
            // the "procedure opened" text, and any other non-zero value gives that text with no
            // abbreviation. The claim-filed note and its optional date are added only while the
            // status is non-zero.
            string result = string.Empty;
            DebitorBankruptcyData debitorBankruptcyData = JsonConvert.DeserializeObject<DebitorBankruptcyData>(debitorBankruptcyString);
            if (Convert.ToInt32(debitorBankruptcyData.BankruptStatus) != 0)
            {
                result += "В отношении дебитора открыта процедура";
                switch (Convert.ToInt32(debitorBankruptcyData.BankruptStatus))
                {
                    case 1:
                        result += " Н";
                        break;
                    case 2:
                        result += " КП";
                        break;
                    case 3:
                        result += " ВУ";
                        break;
                    case 4:
                        result += " ФО";
                        break;
                }
                if (debitorBankruptcyData.IsIncludeInRegistrySend)
                {
                    result += ", требование предъявлено";
                    if (debitorBankruptcyData.IncludeInRegistrySendDate != "")
                    {
                        result += " ";
                        result += debitorBankruptcyData.IncludeInRegistrySendDate.ToString();
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Получить информацию об Уступке прав требования ДЗ Дебитора
        /// </summary>
        /// <param name="debtSaleString">Уступка прав требования ДЗ Дебитора в формате json</param>
        public string GetDebtSaleInfo(string debtSaleString)
        {
            // Unsold gives an empty string. Sold gives "sold", plus the price converted to decimal
            // with the current culture when a sum is present.
            string result = string.Empty;
            DebtSaleData debtSaleData = JsonConvert.DeserializeObject<DebtSaleData>(debtSaleString);
            if (debtSaleData.IsSold)
            {
                result += "Задолженность продана";
                if (debtSaleData.SoldSum != "")
                {
                    result += " за " + Convert.ToDecimal(debtSaleData.SoldSum).ToString() + " руб.";
                }
            }

            return result;
        }

        /// <summary>
        /// Перейти на страницу анализа проблемной дебиторской задолженности mimelio.ru
        /// </summary>
        /// <param name="url">Ссылка на страницу анализа</param>
        public void OpenAnalyseOnMimelio(string url)
        {
            // Opens only absolute http or https addresses; anything empty, relative or of another
            // scheme is ignored without a message.
            Uri uri;
            if (!String.IsNullOrEmpty(url)
                && Uri.TryCreate(url, UriKind.Absolute, out uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps))
                Process.Start(uri.AbsoluteUri);
        }

        /// <summary>
        /// When the form closes as Cancel (also what the close box of a modal dialog gives), it
        /// reads the page's current model and checks it for unsaved changes. Only the write-off
        /// list and the file statuses are compared. The user can stop the close; if they confirm
        /// and files had changed, newly copied files are deleted from disk. The background worker
        /// is cancelled in every case, so a late result is not pushed to a closing page.
        /// </summary>
        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.Cancel)
            {
                // A null or empty result from the page skips the whole change check, and the form
                // closes.
                var data = OBVEVO.WebForms.Browsers.BrowserExtension.InvokeScript(WebBrowser, "return window.externalObj.getData();")?.ToString() ?? string.Empty;
                if (!string.IsNullOrEmpty(data))
                {
                    var model = JsonConvert.DeserializeObject<DebtorDebtRecord>(data);

                    var isChanged = IsDebtorDebtChanged(model);//проверка данных
                    var fileListChanged = model.fileList.Any(file => file.FileStatus != FileStatus.NotChange); //проверка файлов

                    // The non-short-circuit | has no effect here because both flags are already
                    // computed; either one triggers the prompt, whose text lists each kind of
                    // change.
                    if (isChanged | fileListChanged)
                    {
                        var textBuilder = new StringBuilder();

                        if (isChanged)
                            textBuilder.AppendLine("При закрытии окна внесённые данные о списании дебиторской задолженности не сохранятся.");

                        if (fileListChanged)
                            textBuilder.AppendLine("Изменения на вкладке \"Фотографии\" будут утеряны.");

                        textBuilder.AppendLine("\nВы уверены что хотите закрыть окно свойств дебиторской задолженности?");

                        var question = OBVEVO.Common.Alert.YesNo(this, textBuilder.ToString());

                        if (!question)
                            e.Cancel = true;
                        else if (fileListChanged)
                        {
                            ClearChangedList(model.fileList);
                        }


                    }
                }

            }

            if (bw != null)
            {
                bw.CancelAsync();
                // When the worker is still running, the completed handler stays attached;
                // cancellation makes it skip delivery instead.
                if (!bw.IsBusy)
                    bw.RunWorkerCompleted -= bw_RunWorkerCompleted;
            }
        }

        
        /// <summary>
        /// Deletes from disk every file the page marked Delete and removes those entries from the
        /// passed list. A failed deletion is logged, its entry stays, and its name is collected
        /// into a single notice shown after the loop.
        /// </summary>
        private void SaveChangeFileList(List<FileItem> listFiles)
        {
            var folderPath = AttachedFileHelper.GetCurrentFilesPath(m_manProcId, m_debtorDebtId, AttachedFilePath.Photo);

            StringBuilder stringBuilder = new StringBuilder();

            // ToArray takes a copy, so entries can be removed from listFiles while iterating.
            foreach (var fileForDebtor in listFiles.Where(file => file.FileStatus == FileStatus.Delete).ToArray())
            {
                try
                {
                    var fileInfo = new FileInfo(Path.Combine(folderPath, fileForDebtor.Name));
                    
                    fileInfo.Delete();
                    
                    listFiles.Remove(fileForDebtor);
                }
                catch (Exception _ex)
                {
                    stringBuilder.AppendFormat("{0}-{1}{2}", "\t", fileForDebtor.Name, Environment.NewLine);
                    
                    m_log.ErrorFormat("Ошибка при попытке применить изменения файлов:", _ex);
                }
            }

            if (stringBuilder.Length > 0)
            {
                OBVEVO.Common.Alert.Info(this,
                    string.Format(
                        "Не удалось удалить файл с именем: \n{0}\nВозможно файл открыт или используется в другом приложении.",
                        stringBuilder.ToString()));
            }
            
        }

        /// <summary>
        /// Undo for DoAddImage: deletes from disk each file the page reports as Create, since those
        /// were copied before any save. Failures are gathered into one notice; the list itself is
        /// not changed.
        /// </summary>
        private void ClearChangedList(IEnumerable<FileItem> listFiles)
        {
            var folderPath = AttachedFileHelper.GetCurrentFilesPath(m_manProcId, m_debtorDebtId, AttachedFilePath.Photo);

            StringBuilder stringBuilder = new StringBuilder();

            foreach (var fileForDebtor in listFiles.Where(file => file.FileStatus == FileStatus.Create).ToArray())
            {
                try
                {
                    var fileInfo = new FileInfo(Path.Combine(folderPath, fileForDebtor.Name));
                    fileInfo.Delete();
                }
                catch (Exception e)
                {
                    stringBuilder.AppendFormat("{0}-{1}{2}", "\t", fileForDebtor.Name, Environment.NewLine);
                    m_log.ErrorFormat("Ошибка при попытке отменить изменения файлов:", e);
                }
            }

            if (stringBuilder.Length > 0)
            {
                OBVEVO.Common.Alert.Info(this,
                    string.Format(
                        "Не удалось удалить файл с именем: \n{0}\nВозможно файл открыт или используется в другом приложении.",
                        stringBuilder.ToString()));
            }
        }

        /// <summary>
        /// Определяет возможность пользователя создавать дебиторов
        /// </summary>
        /// <returns></returns>
        public bool IsOperationAvailable(string operation)
        {
            // Checks AppCommands.CommonEmployer.Create for the current user and project group only
            // in ProPlus mode. Otherwise, and whenever the check throws, it returns true.
            bool result = true;
            string canCreateOperation =
                AppCommands.CommonEmployer.Create;
            try
            {
                if (OBVEVO.Common.Common.g_IsProPlus)
                {

                    result = PermissionChecker.IsOperationAvailable(
                        m_DebtorDebtBridge.GetCurrentUser(),
                        m_DebtorDebtBridge.GetCurrentProjectGroup(),
                        canCreateOperation);
                }
            }
            catch (Exception ex)
            {
                result = true;
                m_log.ErrorFormat(
                    "Ошибка при проверке уровня доступа: {0}",
                    ex);
            }
            return result;
        }

        /// <summary>
        /// Загрузить список регионов
        /// </summary>
        public string LoadRegions()
        {
            // Sends the page every region from the shared dictionary; the names match the ones
            // GetRegionCode looks up on save.
            return javaScriptSerializer.Serialize(RegionAddressDictionary.AllAddressRegionDictionary.Values);
        }

        /// <summary>
        /// Загрузить список статусов реализации
        /// </summary>
        public string LoadBiddingStages()
        {
            // The stage names produced here are the ones SaveDebtorDebts maps back with GetByName.
            return javaScriptSerializer.Serialize(GARTARO.Domain.BiddingItemStagesExtensions.GetList());
        }

        /// <summary>
        /// Показать форму выбора получателей
        /// </summary>
        public string ShowRecepientsForm(string recepientsData)
        {
            // Opens the recipient chooser seeded with the page's current selection and returns the
            // new selection as JSON. If the dialog is not confirmed it returns the literal text
            // "null", which the page's JSON parsing reads as null.
            ExposureRecipients currentData = javaScriptSerializer.Deserialize<ExposureRecipients>(recepientsData);

            using (App.Browser.ExposureSettingsForm formExposure = new App.Browser.ExposureSettingsForm())
            {

                if (_settings == null)
                    _settings = m_DebtorDebtBridge.GetExposureSettings();

                formExposure.settings = _settings;
                // The cached settings object is changed in place, so for_start and any recipients
                // added below stay in _settings for later calls.
                formExposure.settings.for_start = true;

                // Добавить одного или больше существующих получателей
                if (currentData.SelectedPro != null && currentData.SelectedPro.Count > 0)
                {
                    foreach (var pro in currentData.SelectedPro)
                    {
                        // Selected recipients missing from the settings list are added once each,
                        // matched by id, so the form can show them as chosen.
                        if (formExposure.settings.recipients.FirstOrDefault(recipient => recipient.id == pro.id) == null)
                            formExposure.settings.recipients.Add(pro);
                    }
                }

                // Обновление списка получателей
                formExposure.LoadRecipients(currentData);

                // Открыть список получателей
                if (formExposure.ShowDialog(this) == DialogResult.OK)
                {
                    ExposureRecipients result = new ExposureRecipients();
                    formExposure.SaveRecipients(result);
                    return javaScriptSerializer.Serialize(result);
                }

                return "null";
            }
        }

        /// <summary>
        /// Same contract as ShowRecepientsForm for property classes: null input becomes an empty
        /// list, and the text "null" is returned when the dialog is not confirmed.
        /// </summary>
        public string ShowFedresursClassForm(string fedresursClassData)
        {
            List<Efrsb_property_class> currentData =
                javaScriptSerializer.Deserialize<List<Efrsb_property_class>>(fedresursClassData);

            if (currentData == null)
                currentData = new List<Efrsb_property_class>();
            using (App.Clients.ItemsBrowserForm formChooseEfrsbClasses = new App.Clients.ItemsBrowserForm())
            {
                formChooseEfrsbClasses.SetItems(currentData);
                if (formChooseEfrsbClasses.ShowDialog() == DialogResult.OK)
                {
                    List<Efrsb_property_class> list = new List<Efrsb_property_class>();
                    formChooseEfrsbClasses.CopyItemsTo(list);
                    return javaScriptSerializer.Serialize(list);
                }

                return "null";
            }
        }

        /// <summary>
        /// Debtor identifiers for the bidding statistics, loaded on first need by
        /// LoadPrepareBiddingStatisticModel.
        /// </summary>
        private DeptorIdentifiers prepareBiddingStatisticModel = null;

        /// <summary>
        /// Loads once per form: it stays null while the procedure has no debtor row, so the lookup
        /// is retried on the next call; null columns remain empty strings.
        /// </summary>
        private void LoadPrepareBiddingStatisticModel()
        {
            if (prepareBiddingStatisticModel == null)
            {
                var deptorDs = DeptorBO.GetByManprocId(m_manProcId, null);
                if (deptorDs.Deptor.Count > 0)
                {
                    prepareBiddingStatisticModel =
                        new DeptorIdentifiers();
                    var deptorRow = deptorDs.Deptor[0];
                    if (!deptorRow.IsinnNull())
                        prepareBiddingStatisticModel.Inn = deptorRow.inn;

                    if (!deptorRow.IsogrnNull())
                        prepareBiddingStatisticModel.Ogrn = deptorRow.ogrn;

                    if (!deptorRow.IssnilsNull())
                        prepareBiddingStatisticModel.Snils = deptorRow.snils;
                }
            }
        }

        /// <summary>
        /// Sends the tab-selected statistic with the debtor's identifiers; nothing is sent when no
        /// debtor row exists.
        /// </summary>
        public void OnTabBiddingPrepareSelect()
        {
            LoadPrepareBiddingStatisticModel();
            if (prepareBiddingStatisticModel != null)
            {
                var inn = prepareBiddingStatisticModel.Inn;
                var ogrn = prepareBiddingStatisticModel.Ogrn;
                var snils = prepareBiddingStatisticModel.Snils;
                DMStatisticSender.Instance.SendStatistic(inn, ogrn, snils,
                    DMStatisticSections.Debtor_BiddingPrepares_ProceduralStart);
            }
        }

        /// <summary>
        /// Same as the tab handler, but sends the stage-change statistic.
        /// </summary>
        public void OnBiddingStageChanged()
        {
            LoadPrepareBiddingStatisticModel();
            if (prepareBiddingStatisticModel != null)
            {
                var inn = prepareBiddingStatisticModel.Inn;
                var ogrn = prepareBiddingStatisticModel.Ogrn;
                var snils = prepareBiddingStatisticModel.Snils;
                DMStatisticSender.Instance.SendStatistic(inn, ogrn, snils,
                    DMStatisticSections.Debtor_BiddingPrepares_StageProcessing);
            }
        }



        /// <summary>
        /// Compares only the write-off list: a different count, or any position whose items are not
        /// Equal, means changed. The baseline is m_row.deduct_json, so write-offs edited on the
        /// page and not yet saved count as changes.
        /// </summary>
        private bool IsDebtorDebtChanged(DebtorDebtRecord data)
        {
            // Списание дебиторской задолженности
            DebtDeductModel currentDebtDeduct = DebtDeductModel.GetDebtDeduct(m_row.deduct_json);

            if (data.Deduct.DeductList.Count == currentDebtDeduct.DeductList.Count)
            {
                for (int i = 0; i < data.Deduct.DeductList.Count; i++)
                {
                    if (!data.Deduct.DeductList[i].Equals(currentDebtDeduct.DeductList[i])) return true;
                }
            }
            else return true;

            return false;

        }

        /// <summary>
        /// Passes straight to the bridge; this form adds no logic.
        /// </summary>
        public void OpenDordadorRu()
        {
            m_DebtorDebtBridge.OpenDordadorRu();
        }

        public void OpenPrepareBiddingInstruction()
        {
            // The statistic is sent before the help address is opened in the shell.
            DMStatisticSender.Instance.SendStatistic("", "", "",
                    DMStatisticSections.ClickOpenHelpDebtorPrepareBidding);
            Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.DebtorDebtBiddingPrepares));
        }

        /// <summary>
        /// Persists a dataset (m_ds by default), logs the edit by comparing the row (m_row by
        /// default) with m_SaveRow, then copies the row into m_SaveRow. The order matters: logging
        /// after the copy would compare the row with itself and record no change.
        /// </summary>
        private void Update(DeptorsDebtDS _ds = null, DeptorsDebtDS.DeptorsDebtRow _row = null)
        {
            if (_ds == null) _ds = m_ds;
            if (_row == null) _row = m_row;
            DeptorDebtsBO.Update(_ds, null);
            ActionLogController.TrySaveDebtorDebtInfoInDB(m_manProcId, m_userId, ActionType.EditRecord, _row, m_SaveRow);


            m_SaveRow.ItemArray = _row.ItemArray.Clone() as object[];
        }

        /// <summary>
        /// Only the designer container is disposed here; the preview controls are disposed by the
        /// base class only while they are in Controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a fixed dialog centred on its parent, with DPI auto-scaling that
        /// ScaleControl later turns off. It also wires the FormClosing and Load handlers used
        /// above.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(919, 696);
            Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Location = new System.Drawing.Point(0, 0);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormDebtorDebtProps";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Свойства дебиторской задолженности";
            FormClosing += OnFormClosing;
            Load += OnLoad;
            ResumeLayout(false);
        }

        /// <summary>
        /// Параметры запроса анализа для фонового обработчика
        /// </summary>
        private struct AnalyseCallbackArgs
        {
            /// <summary>
            /// On the way in, Data holds the debt id as a string; on the way back it holds the
            /// serialized analysis JSON. CallbackId links the two.
            /// </summary>
            public Guid CallbackId;
            public string Data;

            public AnalyseCallbackArgs(Guid id, string d)
            {
                CallbackId = id;
                Data = d;
            }
        }

        /// <summary>
        /// Идентификаторы должника для статистики
        /// </summary>
        private class DeptorIdentifiers
        {
            public string Inn { get; set; }
            public string Ogrn { get; set; }
            public string Snils { get; set; }

            /// <summary>
            /// Empty-string defaults mean the statistics calls get "" instead of null for any
            /// identifier column that is null.
            /// </summary>
            public DeptorIdentifiers()
            {
                Inn = string.Empty;
                Ogrn = string.Empty;
                Snils = string.Empty;
            }
        }
    }
}
