/*
 * Hosts the subsidiary-liability page in a WebBrowser form and, being COM-visible, exposes public
 * methods that the page's script calls. The constructor builds business objects and the violation
 * and prosecution controllers on one connection and procedure id; Load fixes the window height and
 * navigates to the page. GetContentModel runs a BackgroundWorker that reads control persons,
 * violations and prosecutions, turns them into grid rows keyed by id, cross-fills the prosecution
 * rows and serializes a SubsidiaryContent model. Its completion handler passes that JSON, or an
 * error JSON, to window.externalObj.success or fail with the callback id returned at start.
 */
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Forms.Controllers;
using GARTARO.Subsidiary.Forms.Helpers;
using GARTARO.Subsidiary.Forms.Models;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Subsidiary;
using Newtonsoft.Json;
using log4net;
using OBVEVO.Common;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Model;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using OBVEVO.Domain.Procedures;
using OBVEVO.WebForms;

namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Форма работы с КДЛ. Хранит вкладки КДЛ, Нарушения и Заявления
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class FormSubsidiaryMain : WebBrowserFormBase, IExternalSubsidiary
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(FormSubsidiaryMain));
        /// <summary>
        /// Fixed at construction; read later to tell the page which tab to open, with the
        /// control-person tab as the default.
        /// </summary>
        private readonly Models.SubsidiaryTabs _startTab;
        private Models.ISubsidiaryBridge _subsidiaryBridge;
        /// <summary>
        /// Procedure id passed to the business objects and to bridge calls that need the procedure.
        /// </summary>
        private Guid _manProcId;
        private IDbConnection _conn;

        private readonly Controllers.CViolation _controllerViolation;
        private readonly Controllers.CProsecution _controllerProsecution;
        private readonly ControlPersonBO _controlPersonBO = null;
        private readonly ViolationBO _violationBO = null;
        private readonly ProsecutionBO _prosecutionBO = null;
        private readonly ManagerProcedureBO _managerProcedureBO = null;
        private readonly DeptorContactsBO _deptorContactsBO = null;
        private readonly ControlPersonCheck _controlPersonCheck = null;
        /// <summary>
        /// Built without the procedure id, so its calls take _manProcId as an argument.
        /// </summary>
        private readonly MimelioControlPersonBO _mimelioControlPersonDocumentBO = null;
        /// <summary>
        /// Maps each running content-model worker to its callback id, so a failed run can still
        /// answer the right page request.
        /// </summary>
        private readonly Dictionary<BackgroundWorker, Guid> _contentModelCallbacks = new Dictionary<BackgroundWorker, Guid>();
        public FormSubsidiaryMain(
            IDbConnection conn,
            Guid manprocId,
            Models.ISubsidiaryBridge subsidiaryBridge,
            Models.SubsidiaryTabs startTab = Models.SubsidiaryTabs.ControlPerson)
        {
            _conn = conn;

            // Each business object gets the same connection and procedure id, so all reads and
            // writes on this form address one procedure.
            _controlPersonBO = new ControlPersonBO(conn, manprocId);
            _violationBO = new ViolationBO(conn, manprocId);
            _prosecutionBO = new ProsecutionBO(conn, manprocId);
            _managerProcedureBO = new ManagerProcedureBO(conn, manprocId);
            _deptorContactsBO = new DeptorContactsBO(conn, manprocId);
            _mimelioControlPersonDocumentBO = new MimelioControlPersonBO(conn);
            _startTab = startTab;
            _subsidiaryBridge = subsidiaryBridge;
            _manProcId = manprocId;

            // Checks run through _controlPersonBO and so see the same procedure's data.
            _controlPersonCheck = new ControlPersonCheck(_controlPersonBO);

            _controllerViolation = new CViolation(this, conn, manprocId, subsidiaryBridge);
            // InitializeComponent below does not create a browser, so the WebBrowser passed here
            // is the one WebBrowserFormBase provides.
            _controllerProsecution = new CProsecution(this, this.WebBrowser, conn, manprocId, subsidiaryBridge);
            
            InitializeComponent();

            // With suppression off, script errors in the page are reported in dialogs instead of
            // being hidden.
            this.WebBrowser.ScriptErrorsSuppressed = false;
        }
        
        /// <summary>
        /// Инициализация элементов формы
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.ClientSize = new System.Drawing.Size(927, 735);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Location = new Point(0, 0);
            this.MinimizeBox = false;
            this.Name = "FormSubsidiaryMain";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Работа по привлечению КДЛ к субсидиарной ответственности";
            this.Load += new EventHandler(this.FormSubsidiaryMain_Load);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Событие, возникающее при открытии формы
        /// Подгоняет высоту окна без его развёртывания на весь экран
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormSubsidiaryMain_Load(object sender, EventArgs e)
        {
            // The height is corrected before the page starts loading.
            this.FixScalledFormHeight();
            WebBrowser.Navigate(PathHelper.FormSubsidiaryMain);
            SetContextMenuItemForInputElement();

            // The form title is sent as the screen name.
            SendScreenToGoogleAnalitycs(this.Text);   
        }

        /// <summary>
        /// Метод, подгоняющий высоту формы без его развёртывания на весь экран при открытии
        /// </summary>
        private void FixScalledFormHeight()
        {
            float dpiScale = 1;
            float defaultDpi = 96f;

            using (var graphics = this.CreateGraphics())
            {
                // For example, DpiY 144 gives a scale of 1.5; at 96 the scale is 1 and the method
                // returns without changes.
                dpiScale = graphics.DpiY / defaultDpi;
            }

            if (dpiScale == 1)
                return; // масштабсирование не используется

            // рабочая область
            var workingArea = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;

            // For example, a working area 1040 pixels tall allows at most 936.
            int maxAllowedHeight = (int)(workingArea.Height * 0.9);

            // переписать высоту окна
            if (dpiScale > 1 && this.Height > maxAllowedHeight)
            {
                // Only a scaled-up form taller than the limit is shrunk; scales below 1 leave the
                // height alone. The shortened window is then moved to Top 0.
                this.Height = maxAllowedHeight;
                this.Top = 0;
            }
        }

        /// <summary>
        /// Метод, вызываемый из браузера. Возвращает список КДЛ, Выявленных нарушений и Заявлений
        /// </summary>
        /// <returns></returns>
        public string GetContentModel()
        {
            Guid callbackId = Guid.NewGuid();

            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += GetContentModel_Work;
            worker.RunWorkerCompleted += GetContentModel_RunWorkerCompleted;
            // Recorded before RunWorkerAsync so the entry exists whenever the completion handler
            // looks it up.
            _contentModelCallbacks[worker] = callbackId;
            // Data starts null; the work handler fills it with the model JSON.
            worker.RunWorkerAsync(new BwArgs(callbackId, null));
            
            return callbackId.ToString();
        }

        /// <summary>
        /// Основной метод, выполняющийся асинхронно
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void GetContentModel_Work(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;
            BwArgs arguments = (BwArgs)e.Argument;

            // These reads run on the worker thread through the business objects built in the
            // constructor.
            var controlPersons = _controlPersonBO.GetAllControlPersonsShort();
            var violations = _violationBO.GetAllViolations();
            var prosecutions = _prosecutionBO.GetAllProsecutions();
            var oldProsecutions = _prosecutionBO.GetAllOldProsecutions();

            var controlPersonGrid = GetControlPersonGrid(controlPersons);
            var violationGrid = GetViolationGrid(violations);
            // Old prosecutions join the same dictionary, but only the new ones are cross-filled in
            // the loop below.
            var prosecutionGrid = GetProsecutionGridBase(prosecutions, oldProsecutions);

            // Fills each new prosecution's Violations, Name and ControlPersonCount from the other
            // two grids.
            foreach (var p in prosecutions)
            {
                var rowKey = p.ProsecutionId.ToString();
                var sb = new StringBuilder();
                for (int vIndex = 0; vIndex < p.ViolationIds.Count; vIndex++)
                {
                    int vId = p.ViolationIds[vIndex];
                    // Violation row numbers are joined by comma and space; ids 3 and 7 with row
                    // numbers 2-1 and 2-4 give 2-1, 2-4. An id missing from the violation grid
                    // throws KeyNotFoundException, which ends the work and sends the fail call.
                    sb.Append(violationGrid[vId].RowNumber);

                    if (vIndex + 1 < p.ViolationIds.Count)
                        sb.Append(", ");
                }
                prosecutionGrid[rowKey].Violations = sb.ToString();

                // Unlike violations, control-person ids absent from the grid are skipped, and the
                // names are sorted before joining.
                var cpNames = p.ControlPersonIds
                                .Where(cId => controlPersonGrid.ContainsKey(cId))
                                .Select(cId => controlPersonGrid[cId].Name)
                                .OrderBy(n => n);
                prosecutionGrid[rowKey].Name = string.Join(", ", cpNames);
                // The count includes skipped ids; ids 5 and 9 with only 5 in the grid give one
                // name and a count of 2.
                prosecutionGrid[rowKey].ControlPersonCount = p.ControlPersonIds.Count;
            }

            // Packet requests are offered only when IsProcedureVU returns false.
            bool hasPacketRequest = !_managerProcedureBO.IsProcedureVU();
            // This check logs and returns false on any error, so it cannot fail the whole model.
            bool canDownloadControlPersonDoc = CanDownloadControlPersonDocument();

            var model = new SubsidiaryContent
            {
                ControlPersons = controlPersonGrid.Values, 
                Prosecutions = prosecutionGrid.Values,
                Violations = violationGrid.Values,
                HasPacketRequest = hasPacketRequest,
                CanDownloadControlPersonDocument = canDownloadControlPersonDoc
            };

            arguments.Data = JsonConvert.SerializeObject(model);
            // The arguments carry the callback id from the start plus the model JSON.
            e.Result = arguments;
        }
        

        /// <summary>
        /// Метод, вызываемый асинхронным методром получения данных для формирования списков КДЛ, нарушений и заявлений
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void GetContentModel_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            if (e.Error != null)
            {
                string errorMessage = e.Error.Message;

                // The error JSON is sent to the page as the failure data.
                var jsonErrorObject = GetErrorObjectJson(errorMessage);

                // If DoWork threw, e.Result cannot be read, so the callback id is taken from the
                // id stored when the worker was started.
                Guid callbackId;
                _contentModelCallbacks.TryGetValue(worker, out callbackId);
                var arguments = new BwArgs(callbackId, jsonErrorObject);
                // The page receives a JSON object whose single Mes property holds the exception
                // message.
                BrowserExtension.InvokeScript(this.WebBrowser, "window.externalObj.fail", arguments.CallbackId, arguments.Data);
            }
            else
            {
                var arguments = (BwArgs)e.Result;
                BrowserExtension.InvokeScript(this.WebBrowser, "window.externalObj.success", arguments.CallbackId, arguments.Data);
            }

            // Cleanup runs after either branch; removing the entry keeps the map limited to
            // running workers.
            if (worker != null)
            {
                worker.DoWork -= GetContentModel_Work;
                worker.RunWorkerCompleted -= GetContentModel_RunWorkerCompleted;
                _contentModelCallbacks.Remove(worker);

                worker.Dispose();
            }
        }

        /// <summary>
        /// Получает данные из таблицы КДЛ по полям грида КДЛ
        /// </summary>
        /// <param name="controlPersons"></param>
        /// <returns></returns>
        private IDictionary<int, GridControlPerson> GetControlPersonGrid(IList<ControlPerson> controlPersons)
        {
            var controlPersonGrid = new Dictionary<int, GridControlPerson>();

            // Row numbers are 1-based, in the order the business object returns the persons.
            int rowNumber = 1;
            foreach (var cp in controlPersons)
            {
                var row = new GridControlPerson
                {
                    RowNumber = rowNumber,
                    ControlPersonId = cp.ControlPersonId,
                    ControlType = cp.ControlType,
                    IsPhysical = cp.Contact.IsPhysical
                };
                
                if (cp.Contact.IsPhysical)
                {
                    var lastname = cp.Contact.Lastname;
                    var firstname = cp.Contact.Firstname;
                    var middlename = cp.Contact.Middlename;

                    // Physical persons show their joined full name; organizations below show a
                    // short name derived from the name stored in Lastname.
                    row.Name = GetPhysicalName(lastname, firstname, middlename);
                }
                else
                {
                    row.Name = StringUtils.GetOrganizationShortName(cp.Contact.Lastname);
                }

                if (cp.FinishControlDate.HasValue)
                {
                    // With a finish date the period reads dd.MM.yyyy - dd.MM.yyyy; otherwise it is
                    // the start date only.
                    row.ControlPeriod = $"{cp.StartControlDate.ToString("dd.MM.yyyy")} - {cp.FinishControlDate.Value.ToString("dd.MM.yyyy")}";
                }
                else
                {
                    row.ControlPeriod = cp.StartControlDate.ToString("dd.MM.yyyy");
                }

                // StartPeriod always holds the start date alone, whatever the finish date.
                row.StartPeriod = cp.StartControlDate.ToString("dd.MM.yyyy");

                // Dictionary.Add throws on a repeated ControlPersonId, which would fail the whole
                // content model.
                controlPersonGrid.Add(cp.ControlPersonId, row);

                rowNumber++;
            }

            return controlPersonGrid;
        }

        /// <summary>
        /// Получает данные из таблицы Выявленных нарушений по полям грида нарушений
        /// </summary>
        /// <returns></returns>
        private IDictionary<int, GridViolation> GetViolationGrid(IList<Violation> violations)
        {
            var violationGrid = new Dictionary<int, GridViolation>();

            foreach(var v in violations)
            {
                // The type is fetched once per violation and supplies both the row number prefix
                // and the name.
                var vType = _violationBO.GetViolationTypeById(v.TypeId);

                // RowNumber combines type number and line number, so type number 2 with NumberLine
                // 3 gives 2-3. These strings, not positions, are what prosecution rows list as
                // their violations.
                var row = new GridViolation
                {
                    RowNumber = $"{vType.Number}-{v.NumberLine}",
                    ViolationId = v.Id,
                    Name = vType.Name,
                    Description = v.Description,
                    DamageSum = FormatMoneyValue(v.DamageSum)
                };

                // Four period cases: both dates give start - finish, a start alone gives the start
                // date, a finish alone gives до and the date, and neither gives an empty string.
                var periodSb = new StringBuilder();
                if (v.StartDate.HasValue)
                {
                    periodSb.Append(v.StartDate.Value.ToString("dd.MM.yyyy"));
                    if (v.FinishDate.HasValue)
                    {
                        periodSb.Append($" - {v.FinishDate.Value.ToString("dd.MM.yyyy")}");
                    }
                }
                else
                {
                    if (v.FinishDate.HasValue)
                    {
                        periodSb.Append($"до {v.FinishDate.Value.ToString("dd.MM.yyyy")}");
                    }
                }

                row.Period = periodSb.ToString();

                violationGrid.Add(v.Id, row);
            }

            return violationGrid;
        }

        /// <summary>
        /// Получает данные из таблицы Заявлений по полям грида заявлений
        /// </summary>
        /// <returns></returns>
        private IDictionary<string, GridProsecution> GetProsecutionGridBase(
            IList<Prosecution> prosecutions,
            IList<SubsidiaryInfo> oldProsecutions)
        {
            var prosecutionsGrid = new Dictionary<string, GridProsecution>();

            // Numbering runs on from new prosecutions into old ones; with three new rows the first
            // old row is number 4.
            int rowNumber = 1;
            foreach (var p in prosecutions)
            {
                // Name, Violations and ControlPersonCount are not set here; the content-model work
                // fills them for new prosecutions.
                var row = new GridProsecution
                {
                    ProsecutionId = p.ProsecutionId.ToString(),
                    RowNumber = rowNumber,
                    ClaimSum = FormatMoneyValue(p.ClaimSum),
                    ProsecutionResult = p.ProsecutionResult,
                    IsOld = false,
                    LawsuitSendDate = p.SendDate == null ? string.Empty : p.SendDate.Value.ToString("dd.MM.yyyy"),
                    JudActDate = p.JudActDate == null ? string.Empty : p.JudActDate.Value.ToString("dd.MM.yyyy")
                };

                prosecutionsGrid.Add(p.ProsecutionId.ToString(), row);

                rowNumber++;
            }

            foreach (var sp in oldProsecutions)
            {
                // Old rows are keyed o followed by Номер, for example o12, a key form separate
                // from the new rows' ProsecutionId strings.
                var row = new GridProsecution
                {
                    ProsecutionId = $"o{sp.Номер}",
                    RowNumber = rowNumber,
                    ProsecutionResult = sp.Результат,
                    Name = sp.ПривлечённыеЛица,
                    IsOld = true
                };

                if (sp.ДатаТребований.HasValue)
                {
                    row.LawsuitSendDate = sp.ДатаТребований.Value.ToString("dd.MM.yyyy");
                }
                else
                {
                    row.LawsuitSendDate = string.Empty;
                }

                if (sp.СуммаТребований.HasValue)
                {
                    row.ClaimSum = FormatMoneyValue(sp.СуммаТребований.Value);
                }
                else
                {
                    // A missing claim sum is shown as 0,00 rather than left empty.
                    row.ClaimSum = FormatMoneyValue(0);
                }

                // Add throws if two old entries share a Номер.
                prosecutionsGrid.Add(row.ProsecutionId, row);

                rowNumber++;
            }

            return prosecutionsGrid;
        }

        /// <summary>
        /// Возвращает ФИО физ. лица, как одну строку
        /// </summary>
        /// <param name="lastname"></param>
        /// <param name="firstname"></param>
        /// <param name="middlename"></param>
        /// <returns></returns>
        private string GetPhysicalName(string lastname, string firstname, string middlename)
        {
            // A space is added after each part whenever the text so far is not empty: A, empty, C
            // gives A  C with two spaces; A, B, null gives A B with a trailing space; three empty
            // parts give an empty string.
            var name = new StringBuilder();

            name.Append(lastname);
            if (name.Length > 0) name.Append(" ");
            name.Append(firstname);
            if (name.Length > 0) name.Append(" ");
            name.Append(middlename);

            return name.ToString();
        }

        private string FormatMoneyValue(decimal moneyVal)
        {
            var culture = System.Globalization.CultureInfo.InvariantCulture;

            // Invariant N2 gives 1,234,567.80; commas become spaces, then the dot becomes a comma,
            // giving 1 234 567,80. In the other order the decimal point would end up as a space
            // too.
            return moneyVal.ToString("N2", culture).Replace(",", " ")
                        .Replace(".", ",");
        }

        private string FormatMoneyValue(decimal? moneyVal)
        {
            // A null sum gives an empty string, while the non-nullable overload always prints a
            // number.
            if (moneyVal.HasValue)
            {
                return FormatMoneyValue(moneyVal.Value);
            }
            else
            {
                return string.Empty;
            }
        }
        
        /// <summary>
        /// Explicit interface implementation that forwards the interface's ShowWarning to the base
        /// form's method.
        /// </summary>
        void IExternalSubsidiary.ShowWarning(string message) => base.ShowWarning(message);
    }
}
