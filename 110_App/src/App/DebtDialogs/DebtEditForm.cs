/*
 * Edits one debt record from a DebtorsDataSet through an HTML editor page loaded into
 * wbTextEditor, and the COM-visible form's public methods take and return JSON or text strings.
 * The constructor loads the procedure, the debtor and the debt row, snapshots the row into
 * originalRow and lists the stored attachment files. GetFormatName turns the row into a
 * LoanApplication JSON model, and SetFormatFont writes an edited model back, saves it and closes
 * the form with OK. The section dialogs (pretension, court, executive documents, bankruptcy, sale
 * and payments) write their result into the row and save at once through SaveChanges, which writes
 * the table, audits against originalRow and then refreshes that snapshot. Analytics are fetched on
 * a BackgroundWorker and pushed to the page through a script call, and a Cancel close asks before
 * discarding changed deductions or newly added files.
 */
namespace App.DebtDialogs
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Web.Script.Serialization;
    using System.Windows.Forms;
    using GARTARO.Domain.DebtorDebt;
    using gartaro.datamart;
    using Accounts;
    using AmaCore;
    using App.Audit;
    using App.Browser;
    using App.Calendar2;
    using App.Clients;
    using App.Contracts;
    using App.Core;
    using App.Core2;
    using App.CreditorDemands;
    using App.Data4;
    using App.Data5;
    using App.Grid;
    using App.Messages;
    using App.Resources;
    using App.Storage;
    using App.Views;
    using AppointmentSync;
    using Bankruptcy.Core;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;
    using Interop.Instruction;
    using Interop.Mimelio.DebtorAnalytics.Model;
    using Newtonsoft.Json;
    using Persistence;
    using Reporting;

    /// <summary>
    /// Карточка реализуемого имущества
    /// </summary>
    [ComVisible(true)]
    public class DebtEditForm : BrowserFormBase, IReportFormatter, IValidator
    {
        #region Константы

        /// <summary>
        /// Логгер для записи log файлов
        /// </summary>
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(DebtEditForm));

        /// <summary>
        /// Instruction link identifier that GetFormatVersion passes to InstructionUrlHelper.GetUrl
        /// when it opens the help page.
        /// </summary>
        private const InstructionUrlIds DebtInstructionUrl = (InstructionUrlIds)40;

        #endregion Константы

        #region Поля

        /// <summary>
        /// Workspace title captured in the constructor. GetContextKey returns it and the analytics
        /// worker thread passes it to AnalyticsClient, so it never changes after construction.
        /// </summary>
        private readonly string contextTitle;

        private readonly bool isReadOnly;

        /// <summary>
        /// Serializer for the recipients, property lists, stage and entry lookups, and the
        /// analytics dictionary in SetFormatStyle. Newtonsoft JsonConvert handles the other
        /// payloads.
        /// </summary>
        private readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        /// <summary>
        /// Воркер асинхронного запроса данных аналитики
        /// </summary>
        private BackgroundWorker analyticsWorker;

        /// <summary>
        /// Список uid'ов запросов на получение данных аналитики
        ///  </summary>
        private IList<Guid> analyticsRequestIds = new List<Guid>();
        /// <summary>
        /// Identifiers fixed in the constructor. itemId goes only to the audit entry and the
        /// analytics form, procedureId scopes storage paths, repository loads and cache events,
        /// kindId goes to the section dialogs, and debtId selects the record and its file folder.
        /// </summary>
        private readonly Guid itemId;
        private readonly Guid procedureId;
        private readonly Guid kindId;
        private readonly Guid debtId;

        /// <summary>
        /// The record being edited. SaveChanges writes these by default, and GetFormatColor can
        /// replace both with the data set and row returned by the analytics form.
        /// </summary>
        private DebtorsDataSet debtsTable;
        private DebtorsDataSet.DebtorsRow debtRow;
        /// <summary>
        /// Detached copy of the row values as last saved. SaveChanges audits the difference against
        /// it and then overwrites it with the saved values.
        /// </summary>
        private DebtorsDataSet.DebtorsRow originalRow;
        private readonly IDocumentWorkspace workspace;

        private bool isIndividual;

        /// <summary>
        /// True when the record kind or the procedure type matches one of the listed ownership
        /// types. It is computed once and passed to each of the five section dialogs.
        /// </summary>
        private bool matchesOwnershipKind;
        private PreviewFolder previewFolder;
        /// <summary>
        /// Horizontal DPI recorded by ScaleForDpi during Load. It stays 0 until then, and
        /// SetFormatTitle treats 0 as low DPI.
        /// </summary>
        private float dpi;
        /// <summary>
        /// Fetched from the workspace on the first GetFormatPart call and reused afterwards, so
        /// for_start and any recipients merged into it persist for the life of the form.
        /// </summary>
        private Exposure_settings exposureSettings;
        /// <summary>
        /// Built once by LoadDebtorKeys. It stays null while the procedure has no debtor record, so
        /// each court request tries the load again.
        /// </summary>
        private DebtorKeys debtorKeys;
        private LoanApplication loadedData;
        /// <summary>
        /// File chosen for printing by SetFormatColor. OnPrintPage reads it while the print job
        /// runs.
        /// </summary>
        public FileInfo PrintedFile;
        private readonly IContactImporter contactImporter;
        /// <summary>
        /// Assigned on the worker thread by OnAnalyticsDoWork and called by OnAnalyticsCompleted,
        /// so it holds a value only after a worker has started running.
        /// </summary>
        private UpdateCallback updateCallback;
        /// <summary>
        /// Attachment list shared by LoadExistingFiles, GetFormatNote and GetFormatName. Files
        /// found on disk are added with false as the second constructor argument, and files
        /// uploaded in this session with true.
        /// </summary>
        private List<SelectableFile> files = new List<SelectableFile>();

        private IContainer components;
        /// <summary>
        /// Both preview controls are created once and swapped in and out of Controls by
        /// SetFormatTitle and ClearFormat. They occupy the same rectangle.
        /// </summary>
        private DocumentPreview documentPreview = new DocumentPreview();
        private PictureBox imageBox = new PictureBox();
        #endregion

        #region .ctor

        /// <summary>
        /// Создать экземпляр формы
        /// </summary>
        private DebtEditForm()
        {
            // The client size is set after InitializeComponent, so the DPI-adjusted value replaces
            // the designer's 919 by 696.
            this.InitializeComponent();
            this.AdjustClientSize();
        }

        /// <summary>
        /// Создать экземпляр формы
        /// </summary>
        public DebtEditForm(Guid procedureId, Guid debtId, Guid kindId, Guid itemId, IDocumentWorkspace workspace, IContactImporter contactImporter) : this()
        {
            // The title and read-only flag are read from the workspace here, and the workspace
            // itself is stored further down.
            contextTitle = workspace.Title(); isReadOnly = workspace.IsReadOnly();
            this.debtId = debtId; this.procedureId = procedureId; this.kindId = kindId; this.itemId = itemId;
            // The procedure, debtor and debt lookups each take row 0 without a count check, so
            // each record must exist or the constructor throws.
            var procedures = ProcedureService.LoadByIdentifier(procedureId);
            Guid procedureTypeId = Guid.Empty;
            // A null procedure type leaves procedureTypeId as Guid.Empty for the ownership test
            // below.
            if (!procedures.ManagerProcedures[0].IsProcedureTypeIdNull()) procedureTypeId = procedures.ManagerProcedures[0].ProcedureTypeId;

            // Three ownership types are accepted for kindId and five for the procedure type, and a
            // match on either side sets the flag.
            matchesOwnershipKind = this.kindId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary)) || this.kindId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary)) || this.kindId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Shared)) || procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary)) || procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary)) || procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Shared)) || procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint)) || procedureTypeId.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Common));

            var debtors = DebtorRepository.LoadDebtorDefault(procedures.ManagerProcedures[0].DebtorId);

            isIndividual = DebtorRepository.IsIndividualDebtor(debtors.Debtors[0]);

            // NewDebtorsRow creates a row with the table's schema without adding it to the table,
            // so originalRow is a detached snapshot. Cloning the ItemArray copies the values, so
            // later edits to debtRow do not change the snapshot.
            debtsTable = OrderDataAccess.FetchByIdInTransaction(this.debtId, null);
            debtRow = debtsTable.Debtors[0];
            originalRow = debtsTable.Debtors.NewDebtorsRow();
            originalRow.ItemArray = debtRow.ItemArray.Clone() as object[];
            this.workspace = workspace;
            this.contactImporter = contactImporter;
            // The preview folder is keyed by debt and procedure and must be created before
            // LoadExistingFiles reads it.
            previewFolder = new PreviewFolder(this.debtId, this.procedureId);
            this.LoadExistingFiles();

            // The preview controls are set up here and again in HandleFormLoad, where ScaleForDpi
            // then shifts them.
            this.InitializePreviewControls();
        }


        /// <summary>
        /// Resets both preview controls to the same 96-DPI rectangle, 524 by 524 at (320, 90).
        /// HandleFormLoad calls this again before ScaleForDpi, so the DPI offsets start from these
        /// base values and do not add up across calls.
        /// </summary>
        private void InitializePreviewControls()
        {
            documentPreview.Location = new Point(320, 90);
            documentPreview.Name = "productionFileImageZoomBox1";
            documentPreview.Size = new Size(524, 524);
            documentPreview.TabIndex = 1;

            this.imageBox.Location = new Point(320, 90);
            this.imageBox.Name = "productionFileImageControl";
            this.imageBox.Size = new Size(524, 524);
            this.imageBox.SizeMode = PictureBoxSizeMode.CenterImage;
            this.imageBox.TabIndex = 0;
            this.imageBox.TabStop = false;
            this.imageBox.BackColor = Color.Transparent;
        }

        /// <summary>
        /// Scales the whole form by DpiX/96 and then moves the preview controls for three known DPI
        /// values. At 144 DPI the factor is 1.5: the form and its children are scaled, then both
        /// previews move 130 right and 50 down and lose 100 in each dimension. At 96 DPI the factor
        /// is 1, and the method returns after recording dpi.
        /// </summary>
        private void ScaleForDpi()
        {
            // если нужно масштабировать форму
            float scFormat = 1f;
            float defaultScale = 96f;
            using (var g = CreateGraphics())
            {
                dpi = g.DpiX;
                scFormat = (float)g.DpiX / defaultScale;
            }
            if (scFormat == 1)
                return;
            // масштабироваие контролов формы
            this.AutoScaleMode = AutoScaleMode.None;
            // Automatic scaling is switched off first, so this explicit Scale call is not combined
            // with the Dpi mode the designer set.
            this.Scale(new SizeF(scFormat, scFormat));
            // The offsets are applied after Scale, so they are in scaled pixels. DPI values other
            // than 120, 144 and 168 get the scale only.
            if (dpi == 120)
            {
                this.documentPreview.Location = new System.Drawing.Point(documentPreview.Location.X + 50, documentPreview.Location.Y);
                this.imageBox.Location = new System.Drawing.Point(imageBox.Location.X + 50, imageBox.Location.Y);
            }
            else if (dpi == 144)
            {
                this.documentPreview.Location = new System.Drawing.Point(documentPreview.Location.X + 130, documentPreview.Location.Y + 50);
                this.imageBox.Location = new System.Drawing.Point(imageBox.Location.X + 130, imageBox.Location.Y + 50);
                this.documentPreview.Size = new Size(this.documentPreview.Size.Width - 100, this.documentPreview.Size.Height - 100);
                this.imageBox.Size =
                  new Size(this.imageBox.Size.Width - 100, this.imageBox.Size.Height - 100);
            }
            else if (dpi == 168)
            {
                this.documentPreview.Location = new System.Drawing.Point(documentPreview.Location.X + 150, documentPreview.Location.Y + 60);
                this.imageBox.Location = new System.Drawing.Point(imageBox.Location.X + 150, imageBox.Location.Y + 60);
                this.documentPreview.Size = new Size(this.documentPreview.Size.Width - 100, this.documentPreview.Size.Height - 100);
                this.imageBox.Size =
                  new Size(this.imageBox.Size.Width - 100, this.imageBox.Size.Height - 100);
            }
        }

        /// <summary>
        /// Shrinks the 935 by 735 base client size by 98/DPI when DPI is above 96. At 120 DPI the
        /// height is 735/120*98 = 600.25, rounded to 600, and the width is 935/120*98 ≈ 763.6,
        /// rounded to 764. At 96 DPI or below the base size is kept.
        /// </summary>
        private void AdjustClientSize()
        {
            int initialFormWidth = 935;
            int initialFormHeight = 735;
            // узнаем разрешение
            using (System.Drawing.Graphics graph = CreateGraphics())
            {
                int dpi = Convert.ToInt32(graph.DpiX);
                if (dpi > 96)
                {
                    double newWidth = (double)initialFormHeight / dpi * 98;
                    double newHeight = (double)initialFormWidth / dpi * 98;
                    initialFormHeight = Convert.ToInt32(newWidth);
                    initialFormWidth = Convert.ToInt32(newHeight);
                }
            }
            this.ClientSize = new System.Drawing.Size(initialFormWidth, initialFormHeight);
        }

        #endregion

        #region Члены формы

        #region events

        /// <summary>
        /// On Load the handler resets the previews, opens the editor page, hooks the base class
        /// context menu and logs the caption. DPI scaling runs last so it starts from the reset
        /// positions.
        /// </summary>
        private void HandleFormLoad(object sender, EventArgs e)
        {
            this.InitializePreviewControls();
            wbTextEditor.Navigate(AppPaths.EditorPageUrl());
            base.HookContextMenu();
            this.LogInfo(this.Text);
            this.ScaleForDpi();
        }
        #endregion

        /// <summary>
        /// Проверка всех файлов в папке
        /// </summary>
        private void LoadExistingFiles()
        {
            // Any exception from the folder ends the scan silently, and files keeps whatever was
            // listed before the failure.
            try
            {
                for (int i = 0; i <= previewFolder.FileCount() - 1; i++)
                {
                    string fileName = previewFolder.GetFileNameAt(i);
                    // проверка, что это не файл описи
                    string fileExtension = Path.GetExtension(fileName);
                    // The extension comparison is case-sensitive, so only these exact spellings
                    // are left out of the attachment list.
                    if (fileExtension != ".xml" && fileExtension != ".extractXml" && fileExtension != ".zip")
                    {
                        files.Add(new SelectableFile(fileName, false));
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Загрузка в окно файла
        /// </summary>
        public void SetFormatTitle(string fileName)
        {
            // An empty name leaves the current preview untouched.
            if (fileName != String.Empty)
            {
                // Word and RTF files go to documentPreview, and every other extension is loaded as
                // an image. SetChildIndex 0 brings the shown control to the front of the z-order.
                if (Path.GetExtension(fileName) == ".docx" || Path.GetExtension(fileName) == ".doc" || Path.GetExtension(fileName) == ".rtf")
                {
                    this.Controls.Remove(imageBox);
                    this.Controls.Add(documentPreview);
                    this.Controls.SetChildIndex(documentPreview, 0);
                    string filePath = Path.Combine(previewFolder.FolderPath(), fileName);
                    this.documentPreview.LoadFile(filePath);
                    return;
                }
                this.Controls.Remove(documentPreview);
                this.Controls.Add(imageBox);
                this.Controls.SetChildIndex(imageBox, 0);
                // Images are loaded scaled to 512 pixels below 150 DPI and to 256 pixels at 150
                // DPI and above. Before Load dpi is 0, which gives 512.
                int imageSize = dpi < 150 ? 512 : 256;
                Bitmap prodImg = ImageLoader.LoadScaled(Path.Combine(previewFolder.FolderPath(), fileName), imageSize, imageSize, FieldFlags.None);
                this.imageBox.Image = prodImg;
            }
        }

        /// <summary>
        /// Убрать элементы из окна 
        /// </summary>
        public void ClearFormat()
        {
            // Both controls are only removed, not disposed, so SetFormatTitle can add them back
            // later.
            this.Controls.Remove(imageBox);
            this.Controls.Remove(documentPreview);
        }

        public bool IsFormatValid(string fileName)
        {
            // Short-circuit evaluation: a null or empty name returns false without the prompt.
            // Otherwise the result is the user's answer to the warning.
            return (!String.IsNullOrEmpty(fileName)) && MessageDisplay.ConfirmWarning(this, StringTable.DocumentCheckPrompt());
        }

        /// <summary>
        /// Загрузка выбранных файлов с диска
        /// </summary>   
        public string GetFormatNote()
        {
            // Collects only the files copied in this call. The returned JSON lists those files,
            // not the whole attachment list.
            List<SelectableFile> result = new List<SelectableFile>();
            try
            {
                using (OpenFileDialog fileBrowser = new OpenFileDialog())
                {
                    fileBrowser.Filter = "Все поддерживаемые файлы (*.rar,*.docx,*.doc,*.xls,*.xlsx,*.rtf,*.xml,*.txt,*.pdf,*.nojabr,*.jpg,*.jpeg,*.gif,*.png,*.tiff,*.zip,*.arj,*.7z,*.ppt,*.pptx,*.html,*.dwg,*.odt,*.ods)|*.rar;*.docx;*.doc;*.xls;*.xlsx;*.rtf;*.xml;*.txt;*.pdf;*.nojabr;*.jpg;*.jpeg;*.gif;*.png;*.tiff;*.zip;*.arj;*.7z;*.ppt;*.pptx;*.html;*.dwg;*.odt;*.ods|Все файлы (*.*)|*.*";
                    fileBrowser.Multiselect = true;
                    if (fileBrowser.ShowDialog() == DialogResult.OK)
                    {
                        // Chosen files are copied into the item's storage folder for this
                        // procedure and debt, under their own names.
                        string subscriberFileStoragePath = StorageHelper.GetItemPath(procedureId,
              debtId, LocalizedPaths.GetHeaderText());
                        foreach (string file in fileBrowser.FileNames)
                        {
                            FileInfo prodFile = new FileInfo(file);
                            // A name already in the attachment list is reported to the user and
                            // not copied.
                            if (files.FindIndex(p => p.Name == prodFile.Name) == -1)
                            {
                                SelectableFile productionFile = new SelectableFile(prodFile.Name, true);
                                // CopyTo without the overwrite flag throws if the target exists.
                                // The catch below then logs the error and ends the loop, and the
                                // files copied before it stay in result.
                                prodFile.CopyTo(Path.Combine(subscriberFileStoragePath, prodFile.Name));
                                result.Add(productionFile);
                            }
                            else
                            {
                                MessageDisplay.ShowInformation(this, String.Format(StringTable.FileAlreadyAddedMessage(), file));
                            }
                        }
                    }
                }
            }
            catch (Exception ex) { Log.ErrorFormat(StringTable.FileUploadErrorLog(), ex); }
            // result is merged into files only after the loop, so an exception part-way through
            // still keeps the files copied before it.
            if (result.Any())
                files.AddRange(result);
            return JsonConvert.SerializeObject(result);
        }

        /// <summary>
        /// Печать выбранного файла
        /// </summary>    
        public void SetFormatColor(string fileName)
        {
            try
            {
                // The path is kept in the PrintedFile field because OnPrintPage reads it from
                // there. A missing file returns without a message.
                PrintedFile = new FileInfo(Path.Combine(previewFolder.FolderPath(), fileName));
                if (!PrintedFile.Exists) return;
                using (PrintDialog printDialog = new PrintDialog())
                {
                    if (printDialog.ShowDialog() == DialogResult.OK)
                    {
                        // Extensions in DocumentFile.supportedExtensions are printed in-process by
                        // drawing the file as an image. Other files go to the shell print verb
                        // from StringTable, with the chosen printer name in the arguments.
                        if (DocumentFile.supportedExtensions.Contains(PrintedFile.Extension.ToLower()))
                        {
                            printDialog.Document = new System.Drawing.Printing.PrintDocument();
                            printDialog.Document.PrintPage += this.OnPrintPage;
                            printDialog.Document.Print();
                            // Print runs synchronously, so the handler is finished here, and
                            // unhooking it keeps repeated calls from stacking handlers.
                            printDialog.Document.PrintPage -= this.OnPrintPage;
                        }
                        else
                        {
                            Process.Start(new ProcessStartInfo(PrintedFile.FullName)
                            {
                                Arguments = String.Format(StringTable.PrintToArguments(), printDialog.PrinterSettings.PrinterName),
                                CreateNoWindow = true,
                                WindowStyle = ProcessWindowStyle.Hidden,
                                UseShellExecute = true,
                                Verb = StringTable.PrintToVerb()
                            });
                        }
                    }
                }
            }
            catch (Exception ex) { Log.ErrorFormat(StringTable.PrintErrorLog(), ex); }
        }

        /// <summary>
        /// Печать
        /// </summary>      
        private void OnPrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // Draws the whole image at the page origin at its own size. HasMorePages stays false,
            // so the job prints one page.
            e.Graphics.DrawImage(System.Drawing.Image.FromFile(PrintedFile.FullName), new System.Drawing.Point(0, 0));
        }

        /// <summary>
        /// Открыть папку с файлом
        /// </summary>    
        public void SetFormatFooter(string fileName)
        {
            // With no file name the folder itself is opened. With a name, Explorer starts with
            // /select so the file is highlighted. Nothing happens when the folder does not exist.
            string filePath = string.Empty;
            string directoryPath = previewFolder.GetFolderPathOrEmpty();
            if (!string.IsNullOrEmpty(fileName))
            {
                filePath = Path.Combine(previewFolder.FolderPath(), fileName);
            }
            if (Directory.Exists(directoryPath))
            {
                if (string.IsNullOrEmpty(filePath))
                {
                    Process.Start(directoryPath);
                }
                else
                {
                    Process.Start(@"c:\\windows\\explorer.exe", @"/select, " + filePath + "\"");
                }
            }
        }

        /// <summary>
        /// Получает наименование сущности
        /// </summary>
        public override string GetContextKey()
        {
            return contextTitle;
        }

        /// <summary>
        /// Запуск асинхронного запроса данных аналитики
        /// </summary>
        /// <returns>Id запроса на получение данных аналитики</returns>
        public string GetFormatFooter(string link)
        {
            // создаем новый guid для подгрузки данных аналитики
            Guid newGuid = Guid.NewGuid();
            // добавляем в список Id запросов
            analyticsRequestIds.Add(newGuid);

            // запуск получения данных аналитики
            analyticsWorker = new BackgroundWorker();
            // A new worker is created on each call and stored in analyticsWorker, so
            // HandleFormClosing can cancel only the most recent one. Earlier workers run to
            // completion.
            analyticsWorker.WorkerSupportsCancellation = true;
            analyticsWorker.DoWork += OnAnalyticsDoWork;
            analyticsWorker.RunWorkerCompleted += OnAnalyticsCompleted;

            // The worker gets the debt id as text along with the request id. The same id is
            // returned to the caller and sent back with the result.
            var args = new LoadResult
            {
                Data = debtId.ToString(),
                Id = newGuid
            };

            // A newly created worker is never busy, so this check always passes and the worker
            // starts.
            if (!analyticsWorker.IsBusy)
            {
                analyticsWorker.RunWorkerAsync(args);
            }

            return newGuid.ToString();
        }

        /// <summary>
        /// Асинхронный метод подгрузки данных аналитики
        /// </summary>
        private void OnAnalyticsDoWork(object sender, DoWorkEventArgs e)
        {
            // устанавливаем метод обратного вызова
            updateCallback = new UpdateCallback(this.SendAnalyticsToPage);

            // параметры async вызова
            var args = (LoadResult)e.Argument;

            // Runs on a thread-pool thread. When an exception is caught, whatever returnAnalytics
            // holds at that point is still serialized into e.Result with the request id, so the
            // completed handler gets a result for that id.
            DebtAnalyticData returnAnalytics = null;
            try
            {
                // получаем данные аналитики
                AnalyticsClient analyticsClient = new AnalyticsClient(AppConfig.Current().AnalyticsUrl(), StringTable.DefaultText(),
                  contextTitle, null);

                // The last-sequence data is read first. It is replaced by the debt-specific
                // analytics only when the workspace is both read-only and visible.
                returnAnalytics = analyticsClient.ReadLastSequence();
                string strDebtId = args.Data;

                // Cancellation is checked between the network steps. Setting e.Cancel makes
                // RunWorkerCompleted report Cancelled, and the completed handler then skips the
                // page update.
                if (analyticsWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                if (analyticsWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                if (workspace.IsReadOnly() && workspace.IsVisible())
                {
                    returnAnalytics = analyticsClient.GetDebtAnalytics(new Guid(strDebtId));
                }

                if (analyticsWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                // Empty fields are normalized before serialization: the URL and price become empty
                // strings, and the description gets a placeholder text.
                if (string.IsNullOrEmpty(returnAnalytics.MimelioUrl))
                {
                    returnAnalytics.MimelioUrl = String.Empty;
                }

                if (string.IsNullOrEmpty(returnAnalytics.ShortDescription))
                {
                    returnAnalytics.ShortDescription = StringTable.AnalyticsNoDescription();
                }

                if (string.IsNullOrEmpty(returnAnalytics.MimelioPrice))
                {
                    returnAnalytics.MimelioPrice = String.Empty;
                }

                if (analyticsWorker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                e.Result = new LoadResult(args.Id, JsonConvert.SerializeObject(returnAnalytics));
            }
            catch (System.Net.WebException wex)
            {
                bool isException = true;

                // An HTTP 404 response is not logged, while every other web failure is. In both
                // cases a result is still returned.
                if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null)
                {
                    var resp = wex.Response as System.Net.HttpWebResponse;
                    if (resp != null)
                    {
                        if (resp.StatusCode == System.Net.HttpStatusCode.NotFound)
                        {
                            isException = false;
                        }
                    }
                }

                if (isException)
                {
                    Log.ErrorFormat(StringTable.AnalyticsErrorLog(), wex);
                }

                e.Result = new LoadResult(args.Id, JsonConvert.SerializeObject(returnAnalytics));
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.AnalyticsErrorLog(), ex);
                e.Result = new LoadResult(args.Id, JsonConvert.SerializeObject(returnAnalytics));
            }
        }

        /// <summary>
        /// Вызов калбека с выполненными данными аналитики
        /// </summary>
        private void SendAnalyticsToPage(Guid id, String data)
        {
            // если вызов идет не из потока, который создал объект
            if (wbTextEditor.InvokeRequired)
            {
                // вызываем callback в потоке, создавшем объект
                Invoke(updateCallback, id, data);
            }
            else
                // если вызов идет из потока, который создал объект
                WebBrowserExtensions.InvokeScriptWithArgs(wbTextEditor, "fillTheAnalyti", new object[] { id, data });
        }

        /// <summary>
        /// Обработчик завершения асинхронного метода подгрузки данных аналитики
        /// </summary>
        private void OnAnalyticsCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // This handler runs on the thread that started the worker. The page is updated
                // only when this worker was not cancelled and the current analyticsWorker has no
                // pending cancel, so a form that is closing drops late results.
                var worker = (BackgroundWorker)sender;
                if (!e.Cancelled && !worker.CancellationPending && !(analyticsWorker != null && analyticsWorker.CancellationPending))
                {
                    var args = (LoadResult)e.Result;

                    // вызываем callback для заполнения формы данными аналитики
                    updateCallback(args.Id, args.Data);

                    // Unsubscribing after delivery removes the worker's reference to this form's
                    // handler.
                    worker.RunWorkerCompleted -= this.OnAnalyticsCompleted;
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.AnalyticsCompletedErrorLog(), ex);
                // The exception is logged and then thrown again to whoever raised the completed
                // event.
                throw ex;
            }
        }

        /// <summary>
        /// Получает загруженные данные для заполнения формы
        /// </summary>
        public string GetFormatName()
        {
            // Builds the page model from debtRow. Nullable numeric columns become 0, and nullable
            // text columns fall back to StringTable placeholder texts.
            var data = new LoanApplication();
            data.SetApplicationId(debtRow.RecordId);
            data.SetTimestamp(debtRow.Sequence);
            data.SetContactInfo(new ContactDetails());
            data.GetContactInfo().SetEmail(debtRow.Code);
            data.GetContactInfo().SetPhone(debtRow.Name);
            data.GetContactInfo().SetWebsite(debtRow.Notes);
            data.GetContactInfo().SetFax(debtRow.Address);
            data.SetRateInfo(new RateInfo());
            // Balance is sent as the rate, the requested amount and the monthly payment alike.
            // CreatedDate is sent to SetCurrency as short date text.
            data.GetRateInfo().SetRate(new double?(!debtRow.IsBalanceNull() ? debtRow.Balance : 0d));
            data.GetRateInfo().SetCurrency(!debtRow.IsCreatedDateNull() ? debtRow.CreatedDate.ToShortDateString() : StringTable.DefaultText());
            data.SetAccountNumber(!debtRow.IsPhoneNull() ? debtRow.Phone : StringTable.DefaultText());
            data.SetReferralCode(!debtRow.IsEmailNull() ? debtRow.Email : StringTable.DefaultText());
            data.SetPhoneNumber(!debtRow.IsDeadlineNull() ? debtRow.Deadline.ToShortDateString() : StringTable.DefaultText());
            data.SetIsVerified(false);
            data.SetIsActive(debtRow.IsPrinted);
            data.SetComment(!debtRow.IsChannelNull() ? debtRow.Channel : StringTable.DefaultText());
            data.SetIsDraft(debtRow.IsVerified);
            data.SetRequestedAmount(new double?(!debtRow.IsBalanceNull() ? debtRow.Balance : 0d));
            data.SetApprovedAmount(new double?(!debtRow.IsCeilingNull() ? debtRow.Ceiling : 0d));
            data.SetMonthlyPayment(new double?(!debtRow.IsBalanceNull() ? debtRow.Balance : 0d));
            data.SetInterestRate(new double?(!debtRow.IsInterestNull() ? debtRow.Interest : 0d));
            data.SetPenaltyRate(new double?(!debtRow.IsPrincipalNull() ? debtRow.Principal : 0d));
            data.SetMaxAmount(new double?(!debtRow.IsLimitNull() ? debtRow.Limit : 0d));
            // These section columns hold JSON. Each non-empty one is turned into summary text by
            // its Describe method, so the page gets text instead of JSON. For example, a Tag with
            // BankruptStatus 2 gives the bankruptcy prefix followed by the stage-two text.
            data.SetFullName(!debtRow.IsRegionNull() && !debtRow.Region.Equals(string.Empty) ? this.DescribePretension(debtRow.Region) : StringTable.DefaultText());
            data.SetBirthPlace(!debtRow.IsCountryNull() && !debtRow.Country.Equals(string.Empty) ? this.DescribeCourt(debtRow.Country) : StringTable.DefaultText());
            data.SetCity(!debtRow.IsCurrencyNull() && !debtRow.Currency.Equals(string.Empty) ? DescribeExecutiveDocuments(debtRow.Currency) : StringTable.DefaultText());
            data.SetStreet(!debtRow.IsTagNull() && !debtRow.Tag.Equals(string.Empty) ? DescribeBankruptcy(debtRow.Tag) : StringTable.DefaultText());
            data.SetHouseNumber(!debtRow.IsCategoryNull() && !debtRow.Category.Equals(string.Empty) ? DescribeSale(debtRow.Category) : StringTable.DefaultText());
            data.SetApartment(!debtRow.IsDescriptionNull() ? debtRow.Description : StringTable.DescriptionDefault());
            data.SetPostalCode(!debtRow.IsRemarkNull() ? debtRow.Remark : StringTable.RemarkDefault());
            data.SetPassportNumber(!debtRow.IsZipNull() ? debtRow.Zip : StringTable.DefaultText());
            // IsPaused is nullable, and a null value counts as false.
            data.SetHasPassport(!debtRow.IsIsPausedNull() && debtRow.IsPaused);
            data.SetEmployer(!debtRow.IsCityNull() ? debtRow.City : StringTable.DefaultText());
            data.SetFiles(files);
            data.SetIsSigned(debtRow.IsEnabled);
            {
                // Cycle is cast to BiddingItemStages and sent as its name. SetFormatFont turns the
                // name back into the value with GetByName.
                GARTARO.Domain.BiddingItemStages biddingItemStages = (GARTARO.Domain.BiddingItemStages)debtRow.Cycle;
                data.SetNotes(GARTARO.Domain.BiddingItemStagesExtensions.GetNameByValue(biddingItemStages));
                // Term is a numeric code sent as its lookup name. On save, ParseEntryCode looks
                // the returned text up by entry subtitle to get the code back.
                data.SetReferenceNumber(!debtRow.IsTermNull() ? EntryLookup.GetNameByCode(debtRow.Term) : StringTable.DefaultText());

                data.SetExposureRecipients(new gartaro.datamart.ExposureRecipients());

                // IsHidden and IsDeleted carry the two send-to flags, and IsRecurring holds the
                // selected recipients as JSON. An empty column gives an empty list, so SelectedPro
                // is never null.
                data.GetExposureRecipients().ToAll = debtRow.IsHidden;
                data.GetExposureRecipients().ToSelectedPro = debtRow.IsDeleted;
                if (!string.IsNullOrEmpty(debtRow.IsRecurring))
                {
                    data.GetExposureRecipients().SelectedPro = serializer.Deserialize<List<ExposureRecipientPro>>(debtRow.IsRecurring);
                }
                else
                {
                    data.GetExposureRecipients().SelectedPro = new List<ExposureRecipientPro>();
                }

                // Subtitle holds the property list as JSON, and an empty column gives an empty
                // list.
                if (!string.IsNullOrEmpty(debtRow.Subtitle))
                {
                    data.SetFiles(serializer.Deserialize<List<Efrsb_property_class>>(debtRow.Subtitle));
                }
                else
                {
                    data.SetFiles(new List<Efrsb_property_class>());
                }


                // Exact and Repayment are both built from the procedure's payment transactions,
                // which are loaded separately for each. Deduct is read from the Source column.
                data.Exact = TransactionDeductions.BuildFromPayments(debtRow, AccountRepository2.LoadByKind(procedureId, RecordHelper.ReportSection.Payments).Transactions);
                data.Deduct = DeductionSummary.FromJson(debtRow.Source);

                data.Repayment = RepaymentSchedule.FromPayments(debtRow, AccountRepository2.LoadByKind(procedureId, RecordHelper.ReportSection.Payments).Transactions);
                // Workspace visibility and read-only state are passed as flags. OnAnalyticsDoWork
                // checks the same two states before it requests debt analytics.
                data.HasMimelioSubscribe = workspace.IsVisible();
                data.HasSupport = workspace.IsReadOnly();
                // A positive Quantity sets HasOldDownloadedAnalyse, and a null or zero Quantity
                // clears it.
                data.HasOldDownloadedAnalyse = !debtRow.IsQuantityNull() && debtRow.Quantity > 0;

                loadedData = data;

                return JsonConvert.SerializeObject(data);
            }
        }

        public string FormatReportPair(string param, string title)
        {
            // Opens the payments dialog seeded from the page's repayment JSON. On OK the total
            // becomes Ceiling, which is saved at once and returned as JSON. Any other result
            // returns an empty string.
            DebtOperationsForm operationsForm = new DebtOperationsForm(debtId, workspace, procedureId, title, debtRow.Code, debtsTable, RepaymentSchedule.FromJson(param));
            workspace.Refresh();
            operationsForm.ShowDialog(this);
            if (operationsForm.DialogResult == DialogResult.OK)
            {
                debtRow.Ceiling = operationsForm.Result.TotalAmount;
                this.SaveChanges();
                return RepaymentExtensions.ToJson(operationsForm.Result);
            }

            return String.Empty;
        }

        public string ShowPage(string param)
        {
            // On OK the decision total is written to both Interest and Rate and saved at once.
            // SetFormatFont later overwrites both with the page's Exact total.
            CourtBrowserDialog dialog = new CourtBrowserDialog(debtId, workspace, procedureId, TransactionDeductions.FromJson(param));
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                debtRow.Interest = dialog.decision.TotalAmount;
                debtRow.Rate = dialog.decision.TotalAmount;
                this.SaveChanges();
                return TransactionExtensions.ToJson(dialog.decision);
            }

            return String.Empty;
        }

        public string ShowMessage(string param)
        {
            // Nothing is saved here: the selection is returned to the caller, and Source is
            // written only by SetFormatFont. A cache event is processed when the dialog returns
            // OK.
            ScriptBrowserDialog dialog = new ScriptBrowserDialog(DeductionSummary.FromJson(param));
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                ControlPersonCache.Instance().ProcessById(DbConnectionManager.Connection, procedureId, DocumentCode.FinancingSourceSelected, null);
                return DeductionExtensions.ToJson(dialog.selectedResult);
            }

            return String.Empty;
        }

        public string TryOpenUrl(string param)
        {
            // The event is processed before the dialog opens. On cancel the original text is
            // returned unchanged.
            ControlPersonCache.Instance().ProcessById(DbConnectionManager.Connection, procedureId, DocumentCode.DescriptionOpened, null);
            ItemDescriptionDialog dialog = new ItemDescriptionDialog(param, procedureId);
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                return dialog.Description;
            }
            return param;
        }

        /// <summary>
        /// Загрузка/выбор данных претензии
        /// </summary>
        public string GetFormatKey(string fileName)
        {
            string strTemp = string.Empty;

            PretensionInfoForm cp;
            // The dialog opens empty when Region is null or still holds the placeholder, and is
            // otherwise seeded with the stored JSON. On OK, Region and IsSent are saved and the
            // summary text is returned. On cancel, the caller's text comes back unchanged.
            if (debtRow.IsRegionNull() || debtRow.Region == StringTable.DefaultText())
                cp = new PretensionInfoForm(isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId);
            else
                cp = new PretensionInfoForm(debtRow.Region, isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId);

            cp.ShowDialog(this);

            if (cp.DialogResult == DialogResult.OK)
            {
                strTemp = cp.PretensionJson;
                // The summary is built before the row is changed, so JSON that cannot be parsed
                // throws before Region is touched.
                string formatPretension = this.DescribePretension(strTemp);
                debtRow.Region = strTemp;
                debtRow.IsSent = cp.IsPretensionSent;
                this.SaveChanges();
                return formatPretension;
            }
            return fileName;
        }

        // Загрузка/выбор данных по суду
        public string GetFormatLabel(string fileName)
        {
            string strTemp = string.Empty;

            CourtDataDialog cp;
            // Same pattern as the pretension section, with the court JSON stored in Country.
            if (debtRow.IsCountryNull() || debtRow.Country == StringTable.DefaultText())
                cp = new CourtDataDialog(isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId);
            else
                cp = new CourtDataDialog(debtRow.Country, isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId);

            cp.ShowDialog(this);

            if (cp.DialogResult == DialogResult.OK)
            {
                strTemp = cp.CourtJson;
                string formatCourt = this.DescribeCourt(strTemp);
                debtRow.Country = strTemp;
                this.SaveChanges();
                return formatCourt;
            }
            return fileName;
        }

        // Загрузка/выбор исполнительных документов
        public string GetFormatLayout(string fileName)
        {
            string strTemp = string.Empty;

            ExecutiveDocumentsForm cp;
            // Same pattern as the pretension section, with the executive documents JSON stored in
            // Currency.
            if (debtRow.IsCurrencyNull() || debtRow.Currency == StringTable.DefaultText())
                cp = new ExecutiveDocumentsForm(isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId);
            else
                cp = new ExecutiveDocumentsForm(debtRow.Currency, isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId);

            cp.ShowDialog(this);

            if (cp.DialogResult == DialogResult.OK)
            {
                strTemp = cp.DocumentsJson;
                string formatCourt = DescribeExecutiveDocuments(strTemp);
                debtRow.Currency = strTemp;
                this.SaveChanges();
                return formatCourt;
            }
            return fileName;
        }

        // Загрузка/выбор данных по банкротству
        public string GetFormatMargin(string fileName)
        {
            string strTemp = string.Empty;

            BankruptcyDataForm cp;
            // The bankruptcy JSON is stored in Tag, and this dialog also receives debtRow itself.
            if (debtRow.IsTagNull() || debtRow.Tag == StringTable.DefaultText())
                cp = new BankruptcyDataForm(isIndividual, kindId, procedureId, debtRow, workspace, matchesOwnershipKind, debtRow.RecordId);
            else
                cp = new BankruptcyDataForm(debtRow.Tag, isIndividual, kindId, procedureId, debtRow, workspace, matchesOwnershipKind, debtRow.RecordId);

            cp.ShowDialog(this);

            if (cp.DialogResult == DialogResult.OK)
            {
                strTemp = cp.ResultJson;
                debtRow.Tag = strTemp;
                this.SaveChanges();
                // Unlike the other sections, the summary is built after saving.
                return DescribeBankruptcy(strTemp);
            }
            return fileName;
        }


        // Загрузка/выбор данных по продаже
        public string GetFormatMarginValue(string fileName)
        {
            // Sale data is kept as DebtSaleData JSON in Category. A null or empty column starts
            // the dialog with a new object.
            DebtSaleForm ctr = new DebtSaleForm(debtRow.IsCategoryNull() || string.IsNullOrEmpty(debtRow.Category) ? new DebtSaleData() : JsonConvert.DeserializeObject<DebtSaleData>(debtRow.Category), isIndividual, kindId, procedureId, workspace, matchesOwnershipKind, debtRow.RecordId, contactImporter);

            ctr.ShowDialog(this);
            // Abort closes this whole form and returns the text unchanged, without saving.
            if (ctr.DialogResult == DialogResult.Abort)
            {
                this.Close();
                return fileName;
            }

            if (ctr.DialogResult == DialogResult.OK)
            {
                string strTemp = ctr.SerializedSale;
                debtRow.Category = strTemp;
                DebtSaleData dataBase = JsonConvert.DeserializeObject<DebtSaleData>(strTemp);
                // iC is true only when the debt changes from not sold to sold. For example,
                // IsFlagged false with IsSold true gives true, and a later save with IsSold still
                // true gives false, so the register prompt appears once.
                bool iC = dataBase.IsSold && !debtRow.IsFlagged;
                debtRow.IsFlagged = dataBase.IsSold;
                debtRow.Fee = dataBase.IsSold && dataBase.SoldSum != StringTable.DefaultText() ? Convert.ToDouble(dataBase.SoldSum) : 0;
                if (iC && MessageDisplay.ConfirmYesNo(this, StringTable.RegisterSaleConfirmation()))
                {
                    // On confirmation an event is processed and an operation is imported for the
                    // debtor. It uses the fee as the amount, the sale code, the debt code in the
                    // item text, and the document number and date in the parameter text.
                    ControlPersonCache.Instance().ProcessById(DbConnectionManager.Connection, procedureId, DocumentCode.SaleRegistered, null);
                    double sc = Convert.ToDouble(debtRow.Fee);
                    Guid debtorId = ProcedureService.LoadByIdentifier(procedureId).ManagerProcedures[0].DebtorId;
                    string strCodProduction = StringTable.SaleOperationCode();
                    string strItem = StringTable.SaleItemPrefix() + debtRow.Code;
                    string strParam = String.Empty;
                    if (dataBase.SoldDocNum != StringTable.DefaultText())
                    {
                        strParam += StringTable.SaleDocNumberPrefix() + dataBase.SoldDocNum;
                    }

                    if (dataBase.SoldDate != StringTable.DefaultText())
                    {
                        if (strParam != StringTable.DefaultText()) strParam += ". ";
                        strParam += StringTable.SaleDatePrefix() + dataBase.SoldDate;
                    }

                    contactImporter.Import(procedureId, debtorId, debtId, true, strCodProduction, strItem, strParam, sc, false);
                }
                // Reason and IsApproved follow the sale data only while the debt is flagged as
                // sold. Clearing the sale clears both.
                if (debtRow.IsFlagged)
                {
                    debtRow.Reason = dataBase.MethodImplementation;
                    debtRow.IsApproved = dataBase.IsSalePaid;
                }
                else
                {
                    debtRow.SetReasonNull();
                    debtRow.IsApproved = false;
                }

                this.SaveChanges();
                return this.DescribeSale(strTemp);
            }
            return fileName;
        }

        /// <summary>
        /// Заполнение полей записи данными аналитики
        /// </summary>        
        public void SetFormatStyle(string param)
        {
            // Expects JSON with the members analytics and medMax, each holding nested JSON as a
            // string, and guid. The row named by guid is reloaded, Balance and CreatedDate are
            // taken from medMax, and that row's own data set is saved. A missing key or a bad
            // value throws to the caller.
            Dictionary<string, Object> returnAnalytics = (Dictionary<string, Object>)serializer.DeserializeObject(param);
            _ = (Dictionary<string, Object>)serializer.DeserializeObject((string)returnAnalytics["analytics"]);
            Dictionary<string, Object> medMax = (Dictionary<string, Object>)serializer.DeserializeObject((string)returnAnalytics["medMax"]);

            DebtorsDataSet.DebtorsRow UpDetaData = OrderDataAccess.FetchByIdInTransaction(new Guid(returnAnalytics["guid"].ToString()), null).Debtors[0];
            UpDetaData.RecordId = new Guid(returnAnalytics["guid"].ToString());
            UpDetaData.Balance = Convert.ToDouble(medMax["recLongH"]);
            UpDetaData.CreatedDate = Convert.ToDateTime(medMax["medMinH"]);
            // The reloaded row is saved, not debtRow, but the audit still compares it with
            // originalRow.
            this.SaveChanges((DebtorsDataSet)UpDetaData.Table.DataSet, UpDetaData);
        }

        public void SetFormatFont(string param)
        {
            try
            {
                // Saves the page model. The row is reloaded by the model's id instead of reusing
                // debtRow, every page-editable column is overwritten and saved, and the form
                // closes with OK.
                LoanApplication data = JsonConvert.DeserializeObject<LoanApplication>(param);
                DebtorsDataSet debtsDataTable = OrderDataAccess.FetchByIdInTransaction(data.GetApplicationId(), null);
                DebtorsDataSet.DebtorsRow debtDataRow = debtsDataTable.Debtors[0];

                // Interest and Rate both take the Exact total.
                debtDataRow.Interest = data.Exact.TotalAmount;
                debtDataRow.Rate = data.Exact.TotalAmount;

                // An event is queued only when the printed flag, or the verified flag below,
                // changes from false to true, not on every save.
                if (!debtDataRow.IsPrinted && data.GetIsActive())
                {
                    ControlPersonCache.Instance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.PrintFlagSet);
                }
                debtDataRow.IsPrinted = data.GetIsActive();

                debtDataRow.Channel = data.GetComment();

                if (!debtDataRow.IsVerified && data.GetIsDraft())
                {
                    ControlPersonCache.Instance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.VerifiedFlagSet);
                }
                debtDataRow.IsVerified = data.GetIsDraft();

                debtDataRow.City = data.GetEmployer();
                debtDataRow.Sequence = data.GetTimestamp();
                // Ceiling comes from the repayment total, and Limit below comes from the deduction
                // total.
                debtDataRow.Ceiling = data.Repayment.TotalAmount;

                // A null penalty value saves Principal as 0.
                double sc = data.GetPenaltyRate() != null ? Convert.ToDouble(data.GetPenaltyRate().Value) : 0;

                debtDataRow.Principal = sc;

                debtDataRow.Limit = data.Deduct.TotalAmount;

                // ComputeNetAmount runs after Principal and Limit are updated, so it sees the new
                // values. Status becomes 2 when Limit is positive and the net amount is zero, and
                // 0 otherwise. For example, Limit 3000 with net 0 gives 2, and Limit 3000 with net
                // 150 gives 0.
                double netAmount = OrderDataAccess.ComputeNetAmount(debtDataRow);
                if (!debtDataRow.IsLimitNull() && debtDataRow.Limit > 0 && netAmount == 0)
                {
                    debtDataRow.Status = 2;
                }
                else
                {
                    debtDataRow.Status = 0;
                }

                debtDataRow.IsEnabled = data.GetIsSigned();

                string passportNumber = data.GetPassportNumber();
                string strTemp = data.GetApartment();
                string strOriginalTemp = data.GetPostalCode();

                debtDataRow.Zip = passportNumber;
                debtDataRow.Description = strTemp;
                debtDataRow.Remark = strOriginalTemp;

                // Files marked for deletion are removed before IsLocked is derived, so IsLocked is
                // true only when at least one file is still listed. A file whose delete failed
                // stays listed.
                this.RemoveDeletedFiles(data.GetFiles());

                debtDataRow.IsLocked = data.GetFiles().Any();

                // Term is cleared first and set only when the reference text maps to a numeric
                // entry, so an unknown name saves null.
                debtDataRow.SetTermNull();

                string entryCode = data.GetReferenceNumber();
                short? intEntryCode = ParseEntryCode(entryCode);
                if (intEntryCode != null)
                    debtDataRow.Term = intEntryCode.Value;

                debtDataRow.IsHidden = data.GetExposureRecipients().ToAll;
                debtDataRow.IsDeleted = data.GetExposureRecipients().ToSelectedPro;

                // Title is cleared on this save.
                debtDataRow.SetTitleNull();

                // IsRecurring holds the selected recipients and is emptied when none are selected.
                if (data.GetExposureRecipients().SelectedPro != null && data.GetExposureRecipients().SelectedPro.Count > 0)
                {
                    debtDataRow.IsRecurring = JsonConvert.SerializeObject(data.GetExposureRecipients().SelectedPro);
                }
                else
                {
                    debtDataRow.IsRecurring = string.Empty;
                }

                GARTARO.Domain.BiddingItemStages stage = GARTARO.Domain.BiddingItemStagesExtensions.GetByName(data.GetNotes());
                debtDataRow.Cycle = (short)stage;
                // Subtitle is cleared and written again only when properties are present, so an
                // empty list saves null rather than an empty array.
                debtDataRow.SetSubtitleNull();

                if (data.GetProperties().Count > 0)
                {
                    debtDataRow.Subtitle = JsonConvert.SerializeObject(data.GetProperties());
                }

                debtDataRow.Source = DeductionExtensions.ToJson(data.Deduct);

                // SaveChanges runs before the OK result is set. If it throws, the catch below
                // keeps the form open.
                this.SaveChanges(debtsDataTable, debtDataRow);
                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                // On any failure the form stays open with its current state, and the message is
                // logged and shown.
                Log.ErrorFormat(StringTable.SaveErrorLog(), ex.Message);
                MessageDisplay.ShowInformation(this, ex.Message);
            }
        }

        #endregion

        /// <summary>
        /// Получение числового кода записи справочника по ключу
        /// </summary>
        private short? ParseEntryCode(string key)
        {
            // Finds the first entry whose subtitle equals key and parses its title as a short. For
            // example, a title of "15" gives 15. A non-numeric or out-of-range title, or no
            // matching entry, gives null.
            var entry = EntryCatalog.GetEntries().FirstOrDefault(p => p.GetSubtitle() == key);
            if (entry != null)
            {
                short val = 0;
                if (short.TryParse(entry.GetTitle(), out val))
                    return val;
            }
            return null;
        }

        public void FormatReportTriple(string first, string second, string third)
        {
            // Passes the three values to the workspace, with this form as the owner.
            this.workspace.Show(first, second, third, this);
        }

        /// <summary>
        /// Закрытие без сохранения
        /// </summary>
        public void ResetFormat()
        {
            // A Cancel result makes HandleFormClosing run its unsaved-changes check.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public string GetFormatColor(string param)
        {
            // On OK the form takes over the analytics form's data set and row and returns a newly
            // built page model. On cancel it returns an empty string.
            DebtorAnalyticsForm itemForm = new DebtorAnalyticsForm(procedureId, debtId, itemId, workspace, contactImporter);

            itemForm.ShowDialog(this);
            if (itemForm.DialogResult == DialogResult.OK)
            {
                debtsTable = itemForm.DebtSet;
                debtRow = itemForm.DebtItem;
                return this.GetFormatName();
            }
            return String.Empty;
        }


        /// <summary>
        /// With IsAnswerReceived true, the answer text is followed by the approved-sum prefix and
        /// the sum, for example 500. With IsSend true and no answer, the sent text is followed by
        /// the date after ". " when one is present, then the awaiting text. With neither flag set,
        /// the result is an empty string.
        /// </summary>
        public string DescribePretension(string complaint)
        {
            string strResult = string.Empty;

            DebtPretenzionInfoData complaintData = JsonConvert.DeserializeObject<DebtPretenzionInfoData>(complaint);
            if (complaintData.IsAnswerReceived)
            {
                strResult += StringTable.PretensionAnswerReceived();
                if (!complaintData.ApprovedSumm.Equals(String.Empty))
                {
                    strResult += StringTable.PretensionApprovedSumPrefix() + complaintData.ApprovedSumm.ToString();
                }
            }
            if (complaintData.IsSend && !complaintData.IsAnswerReceived)
            {
                strResult += StringTable.PretensionSent();
                if (!complaintData.SendDate.Equals(String.Empty))
                {
                    strResult += ". " + complaintData.SendDate;
                }
                strResult += StringTable.PretensionAwaitingAnswer();
            }

            return strResult;
        }

        /// <summary>
        /// Only a record marked as sent produces text. A scheduled hearing adds the date, time and
        /// court title wherever they differ from the placeholder, and otherwise the claim-sent text
        /// is followed by the send date.
        /// </summary>
        public string DescribeCourt(string courtAct)
        {
            string strResult = string.Empty;

            DebtCourtData courtActData = JsonConvert.DeserializeObject<DebtCourtData>(courtAct);
            if (courtActData.IsSend && courtActData.IsCourtHearingScheduled)
            {
                strResult += StringTable.CourtHearingScheduled();
                if (courtActData.CourtHearingDate != StringTable.DefaultText())
                {
                    strResult += StringTable.CourtHearingDatePrefix() + courtActData.CourtHearingDate.ToString();
                }
                if (courtActData.CourtHearingTime != StringTable.DefaultText())
                {
                    strResult += ". " + courtActData.CourtHearingTime;
                }
                if (courtActData.CourtTitle != StringTable.DefaultText())
                {
                    strResult += StringTable.CourtTitlePrefix() + courtActData.CourtTitle;
                }
            }
            if (courtActData.IsSend && !courtActData.IsCourtHearingScheduled)
            {
                strResult += StringTable.ClaimSentToCourt();
                if (courtActData.SendDate != StringTable.DefaultText())
                {
                    strResult += StringTable.LocalText487() + courtActData.SendDate;
                }
            }

            return strResult;
        }

        /// <summary>
        /// Later flags replace the whole text instead of adding to it: completed enforcement wins
        /// over initiated, and initiated wins over the received-list details. For example, a
        /// received list with series and number plus the initiated flag returns only the initiated
        /// text.
        /// </summary>
        public string DescribeExecutiveDocuments(string enforceActs)
        {
            string strResult = string.Empty;

            DebtExecutiveDocumentsData enforceData = JsonConvert.DeserializeObject<DebtExecutiveDocumentsData>(enforceActs);
            if (enforceData.IsExecutiveListReceived)
            {
                strResult += StringTable.ExecutiveListReceived();
                if (!enforceData.DocSeries.Equals(string.Empty))
                {
                    strResult = strResult + ". " + enforceData.DocSeries;
                }
                if (!enforceData.DocNumber.Equals(string.Empty))
                {
                    strResult = strResult + ". " + enforceData.DocNumber;
                }
                if (!enforceData.ExecutiveListSum.Equals(string.Empty))
                {
                    strResult = strResult + ", " + enforceData.ExecutiveListSum;
                }
            }
            if (enforceData.IsEnforcementProceedingsInitiated)
            {
                strResult = StringTable.EnforcementInitiated();
            }

            if (enforceData.IsEnforcementProceedingsCompleted)
            {
                strResult = StringTable.EnforcementCompleted();
            }

            return strResult;
        }

        /// <summary>
        /// Status 0 returns an empty string. Statuses 1 to 4 add a stage text after the prefix, and
        /// any other nonzero status gets the prefix alone. The registry-claim part is added only in
        /// the nonzero branch.
        /// </summary>
        public string DescribeBankruptcy(string debtorBankruptcy)
        {
            string strResult = string.Empty;

            DebitorBankruptcyData bankruptData = JsonConvert.DeserializeObject<DebitorBankruptcyData>(debtorBankruptcy);

            if (Convert.ToInt32(bankruptData.BankruptStatus) != 0)
            {
                strResult += StringTable.BankruptcyPrefix();
                switch (Convert.ToInt32(bankruptData.BankruptStatus))
                {
                    case 1:
                        strResult += StringTable.BankruptcyStageOne();
                        break;
                    case 2:
                        strResult += StringTable.BankruptcyStageTwo();
                        break;
                    case 3:
                        strResult += StringTable.BankruptcyStageThree();
                        break;
                    case 4:
                        strResult += StringTable.BankruptcyStageFour();
                        break;
                }
                if (bankruptData.IsIncludeInRegistrySend)
                {
                    strResult += StringTable.RegistryClaimSent();
                    if (bankruptData.IncludeInRegistrySendDate != StringTable.DefaultText())
                    {
                        strResult += ". ";
                        strResult += bankruptData.IncludeInRegistrySendDate.ToString();
                    }
                }
            }
            return strResult;
        }

        /// <summary>
        /// SoldSum is parsed as a decimal in the current culture and shown with the currency
        /// suffix. A debt that is not sold gives an empty string.
        /// </summary>
        public string DescribeSale(string barter)
        {
            string strResult = string.Empty;
            DebtSaleData tradeToBuyer = JsonConvert.DeserializeObject<DebtSaleData>(barter);

            if (tradeToBuyer.IsSold)
            {
                strResult += StringTable.DebtSold();
                if (tradeToBuyer.SoldSum != StringTable.DefaultText())
                {
                    strResult = strResult + StringTable.SoldSumPrefix() + Convert.ToDecimal(tradeToBuyer.SoldSum).ToString() + StringTable.CurrencySuffix();
                }
            }

            return strResult;
        }

        /// <summary>
        /// Открытие ссылки
        /// </summary>
        public void SetFormatHeader(string link)
        {
            // Only absolute http and https links are opened with the shell. Any other value is
            // ignored without a message.
            Uri uri;
            if (!String.IsNullOrEmpty(link)
                && Uri.TryCreate(link, UriKind.Absolute, out uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps))
                Process.Start(uri.AbsoluteUri);
        }

        /// <summary>
        /// Обработчик события закрытия формы
        /// </summary>
        private void HandleFormClosing(object sender, FormClosingEventArgs e)
        {
            // Only a Cancel close checks for unsaved work, so the OK close from SetFormatFont
            // skips this check. The page's form data is read through a script call, and any
            // deduction difference or any file with a nonzero status counts as a change.
            if (this.DialogResult == DialogResult.Cancel)
            {
                var formData = WebBrowserExtensions.CallScript(wbTextEditor, StringTable.FormDataScriptName())?.ToString() ?? string.Empty;
                if (!string.IsNullOrEmpty(formData))
                {
                    var formDataObj = JsonConvert.DeserializeObject<LoanApplication>(formData);

                    var changeDataOk = HasDeductionChanges(formDataObj);
                    var changeData = formDataObj.GetFiles().Any(x => (int)x.FileStatus != 0);

                    if (changeDataOk || changeData)
                    {
                        System.Text.StringBuilder messageText = new System.Text.StringBuilder();
                        if (changeDataOk)
                            messageText.AppendLine(StringTable.UnsavedChangesMessage());
                        if (changeData)
                            messageText.AppendLine(StringTable.UnsavedFilesMessage());

                        messageText.AppendLine(StringTable.CloseWithoutSavingQuestion());

                        // Yes deletes the files uploaded in this session and lets the close go
                        // ahead. No sets e.Cancel and keeps the form open.
                        if (MessageDisplay.ConfirmYesNo(this, messageText.ToString()))
                        {
                            if (changeData)
                                this.DeleteCreatedFiles(formDataObj.GetFiles());
                        }
                        else
                            e.Cancel = true;
                    }
                }
            }

            // The analytics worker is asked to cancel on every close, even when the close was
            // refused above. The completed handler is unhooked here only if the worker is idle.
            // Otherwise OnAnalyticsCompleted sees the pending cancel and skips the page update.
            if (analyticsWorker != null)
            {
                analyticsWorker.CancelAsync(); // запрос на отмену
                if (!analyticsWorker.IsBusy)
                {
                    analyticsWorker.RunWorkerCompleted -= this.OnAnalyticsCompleted;
                }
            }
        }

        /// <summary>
        /// Удаление файлов, помеченных на удаление, при сохранении
        /// </summary>
        private void RemoveDeletedFiles(List<SelectableFile> files)
        {
            // The files parameter hides the field of the same name. ToArray takes a snapshot of
            // the matches, so entries can be removed from the list inside the loop. A failed
            // delete leaves its entry listed, and all failures are reported together in one
            // message.
            string subscriberFileStoragePath = StorageHelper.GetItemPath(procedureId,
              debtId, LocalizedPaths.GetHeaderText());
            System.Text.StringBuilder errMessage = new System.Text.StringBuilder();
            foreach (var file in files.Where(p => p.FileStatus == SyncAction.Delete).ToArray())
            {
                try
                {
                    new FileInfo(Path.Combine(subscriberFileStoragePath, file.Name)).Delete();
                    files.Remove(file);
                }
                catch (Exception ex)
                {
                    errMessage.AppendFormat(StringTable.FileDeleteErrorFormat(), StringTable.CachedString785(), file.Name);
                    Log.ErrorFormat(StringTable.FileDeleteErrorLog(), ex);
                }
            }
            if (errMessage.Length > 0)
            {
                MessageDisplay.ShowInformation(this, string.Format(StringTable.FileDeleteWarningFormat(), errMessage.ToString()));
            }
        }


        /// <summary>
        /// Удаление новых файлов при закрытии без сохранения
        /// </summary>
        private void DeleteCreatedFiles(IEnumerable<SelectableFile> files)
        {
            // Deletes from disk only the files with Create status and leaves the list itself
            // unchanged. Failures are collected into one message.
            string subscriberFileStoragePath = StorageHelper.GetItemPath(procedureId,
              debtId, LocalizedPaths.GetHeaderText());
            System.Text.StringBuilder errMessage = new System.Text.StringBuilder();
            foreach (var file in files.Where(p => p.FileStatus == SyncAction.Create).ToArray())
            {
                try
                {
                    new FileInfo(Path.Combine(subscriberFileStoragePath, file.Name)).Delete();
                }
                catch (Exception ex)
                {
                    errMessage.AppendFormat(StringTable.FileDeleteErrorFormat(), StringTable.CachedString785(), file.Name);
                    Log.ErrorFormat(StringTable.NewFileDeleteErrorLog(), ex);
                }
            }
            if (errMessage.Length > 0)
            {
                MessageDisplay.ShowInformation(this, String.Format(StringTable.FileDeleteWarningFormat(), errMessage.ToString()));
            }
        }

        /// <summary>
        /// Проверка прав доступа
        /// </summary>
        public bool IsValid(string param)
        {
            // The result starts as true. The group access check runs only when the feature flag is
            // on, and an exception during the check is logged and also gives true.
            bool retResult = true;
            string analiticaUrl = MessageGroups.Analytics.GetWorkingUrl();
            try
            {
                if (FeatureFlags.IsFeatureEnabled)
                {
                    retResult = UserRoleChecker.HasGroupAccess(workspace.GetCurrentUser(), workspace.GetProjectGroup(), analiticaUrl);
                }
            }
            catch (Exception e)
            {
                retResult = true;
                Log.ErrorFormat(StringTable.AccessCheckErrorLog(), e);
            }
            return retResult;
        }

        public string GetFormatTitle()
        {
            // Serializes the values of the entry lookup; ParseEntryCode maps the chosen name back
            // to a code.
            return serializer.Serialize(EntryCatalog.GetEntryLookup().Values);
        }

        public string GetFormatSection()
        {
            // Serializes the bidding stage list; SetFormatFont maps the chosen name back with
            // GetByName.
            return serializer.Serialize(GARTARO.Domain.BiddingItemStagesExtensions.GetList());
        }

        public string GetFormatPart(string str)
        {
            // The settings are fetched once and reused, and for_start is set on the shared object
            // on each call. Incoming recipients whose id is not yet present are appended, so they
            // stay in the cached settings for later calls. Cancel returns
            // StringTable.NoResultText.
            ExposureRecipients sendItems = serializer.Deserialize<ExposureRecipients>(str);

            using (var formRecipient = new RecipientsForm())
            {
                if (exposureSettings == null)
                {
                    exposureSettings = workspace.GetExposureSettings();
                }

                formRecipient.settings = exposureSettings;
                formRecipient.settings.for_start = true;

                if (sendItems.SelectedPro != null && sendItems.SelectedPro.Count > 0)
                {
                    foreach (var pro in sendItems.SelectedPro)
                    {
                        // если такого id еще нет, то добавляем в список 
                        if (formRecipient.settings.recipients.FirstOrDefault(p => p.id == pro.id) == null)
                            formRecipient.settings.recipients.Add(pro);
                    }
                }

                formRecipient.LoadRecipients(sendItems);
                if (formRecipient.ShowDialog(this) == DialogResult.OK)
                {
                    var responsSendItems = new ExposureRecipients();
                    formRecipient.SaveRecipients(responsSendItems);

                    return serializer.Serialize(responsSendItems);
                }
                return StringTable.NoResultText();
            }
        }

        public string GetFormatRef(string param)
        {
            // A null result from the serializer is replaced by an empty list before the browser
            // form is seeded. Cancel returns StringTable.NoResultText.
            List<Efrsb_property_class> checkeds = serializer.Deserialize<List<Efrsb_property_class>>(param);
            if (checkeds == null)
                checkeds = new List<Efrsb_property_class>();

            using (var frm = new ItemsBrowserForm())
            {
                frm.SetItems(checkeds);

                if (frm.ShowDialog() == DialogResult.OK)
                {
                    var respons = new List<Efrsb_property_class>();
                    frm.CopyItemsTo(respons);

                    return serializer.Serialize(respons);
                }
                return StringTable.NoResultText();
            }
        }

        public void GetFormatKind()
        {
            // The keys are loaded on first use. When the procedure has no debtor record, nothing
            // is queued.
            if (debtorKeys == null)
            {
                LoadDebtorKeys();
            }

            if (debtorKeys != null)
            {
                string courtNumber = debtorKeys.CourtNumber();
                string courtDate = debtorKeys.CourtDate();
                string courtName = debtorKeys.CourtName();
                ControlPersonCache.Instance().QueueSave(courtNumber, courtDate, courtName, DocumentCode.CourtDataRequested);
            }
        }

        public void GetFormatDate()
        {
            // Same as GetFormatKind, but queues the court-data-sent event code.
            if (debtorKeys == null)
            {
                LoadDebtorKeys();
            }

            if (debtorKeys != null)
            {
                string courtNumber = debtorKeys.CourtNumber();
                string courtDate = debtorKeys.CourtDate();
                string courtName = debtorKeys.CourtName();
                ControlPersonCache.Instance().QueueSave(courtNumber, courtDate, courtName, DocumentCode.CourtDataSent);
            }
        }

        private void LoadDebtorKeys()
        {
            if (debtorKeys == null)
            {
                // Only the first debtor of the procedure is used. Its LastName, FirstName and
                // MiddleName go to CourtNumber, CourtDate and CourtName, and null columns keep the
                // empty defaults.
                var debtors = DebtorRepository.LoadDebtorRecord(procedureId, null);
                if (debtors.Debtors.Count > 0)
                {
                    debtorKeys = new DebtorKeys();
                    DebtorTable.DebtorRow debtor = debtors.Debtors[0];
                    if (!debtor.IsLastNameNull())
                    {
                        debtorKeys.CourtNumber(debtor.LastName);
                    }
                    if (!debtor.IsFirstNameNull())
                    {
                        debtorKeys.CourtDate(debtor.FirstName);
                    }
                    if (!debtor.IsMiddleNameNull())
                    {
                        debtorKeys.CourtName(debtor.MiddleName);
                    }
                }
            }
        }

        /// <summary>
        /// Проверяет, изменились ли удержания в данных формы
        /// </summary>
        private bool HasDeductionChanges(LoanApplication data)
        {
            // Compares the page's deductions with the ones saved in Source, position by position.
            // A different count, or any pair that is not IsSameAs, counts as a change. For
            // example, saved [a, b] against page [b, a] counts as changed even though the items
            // are the same.
            DeductionSummary saved = DeductionSummary.FromJson(debtRow.Source);
            if (data.Deduct.Deductions.Count == saved.Deductions.Count)
            {
                for (int i = 0; i < data.Deduct.Deductions.Count; i++)
                {
                    if (!data.Deduct.Deductions[i].IsSameAs(saved.Deductions[i]))
                    {
                        return true;
                    }
                }
            }
            else
            {
                return true;
            }
            return false;
        }

        public void GetFormatOwner()
        {
            // Delegates to the workspace without touching the record.
            workspace.ApplySettings();
        }

        public void GetFormatVersion()
        {
            // The event is queued before the instruction page opens.
            ControlPersonCache.Instance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.InstructionOpened);
            Process.Start(InstructionUrlHelper.GetUrl(DebtInstructionUrl));
        }

        /// <summary>
        /// Сохранение записи и запись в журнал изменений
        /// </summary>
        private void SaveChanges(DebtorsDataSet table = null, DebtorsDataSet.DebtorsRow row = null)
        {
            // Defaults to the form's own table and row. The data set is written, an EditRecord
            // audit entry compares the row with originalRow, and the snapshot is then refreshed so
            // the next audit covers only later edits. For example, Ceiling going from 100 to 200
            // is logged once, and a second save with no edits compares equal values.
            if (table == null)
            {
                table = debtsTable;
            }
            if (row == null)
            {
                row = debtRow;
            }
            OrderDataAccess.UpdateModified(table, null);
            AuditWriter.WriteAudit(procedureId, itemId, OBVEVO.Domain.Logs.ActionType.EditRecord, row, originalRow);
            originalRow.ItemArray = row.ItemArray.Clone() as object[];
        }


        /// <summary>
        /// Ресурсов диспоза
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer component container when present and then defers to the base
            // class.
            if (disposing && (components != null)) this.components.Dispose();
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer setup: a fixed dialog centered on its parent, Dpi auto-scaling against a 96 DPI
        /// baseline, and the FormClosing and Load handlers. AdjustClientSize replaces the client
        /// size set here.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(919, 696);
            this.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "BiddingItemFormEx";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Реализуемое имущество";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.HandleFormClosing);
            this.Load += new EventHandler(this.HandleFormLoad);
            this.ResumeLayout(false);
        }

        #endregion

        #region Вложенные классы

        /// <summary>
        /// Параметры вызова в поток BackgroundWorker-а и его результат
        /// </summary>
        private struct LoadResult
        {
            /// <summary>
            /// Идентификатор
            /// </summary>
            public Guid Id;

            /// <summary>
            /// Данные запроса или результата
            /// </summary>
            public string Data;

            /// <summary>
            /// The struct is used in both directions. As the worker argument, Data holds the debt
            /// id text, and as the worker result it holds the analytics JSON. Id ties the reply to
            /// its request.
            /// </summary>
            public LoadResult(Guid id, string data)
            {
                this.Id = id;
                this.Data = data;
            }
        }

        /// <summary>
        /// Ключевые данные должника
        /// </summary>
        private class DebtorKeys
        {
            private string courtNumber;
            private string courtDate;
            private string courtName;
            public string CourtNumber() { return courtNumber; }
            public void CourtNumber(string value) { courtNumber = value; }
            public string CourtDate() { return courtDate; }
            public void CourtDate(string value) { courtDate = value; }
            public string CourtName() { return courtName; }
            public void CourtName(string value) { courtName = value; }

            /// <summary>
            /// The fields start as empty strings, so the getters never return null, even when the
            /// debtor columns are null.
            /// </summary>
            public DebtorKeys()
            {
                this.CourtNumber(String.Empty);
                this.CourtDate(String.Empty);
                this.CourtName(String.Empty);
            }
        }

        /// <summary>
        /// Its signature matches SendAnalyticsToPage, so the method can be passed to Control.Invoke
        /// to switch to the UI thread.
        /// </summary>
        private delegate void UpdateCallback(Guid id, string data);

        #endregion
    }
}
