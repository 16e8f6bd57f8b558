/*
 * Runs the mass living-wage repayment window: a web page loaded into the form's browser calls the
 * public methods of this COM-visible form, passing and receiving JSON strings. Debtor pages come
 * from the DAO together with a cached result count. Each row gets infant, pensioner and employable
 * sums from a per-region table that is fetched once and looked up by region code. Creating
 * repayments, opening debtor cards, updating living wages, generating permission documents and
 * creating outgoing mail are handed to the bridge. Actions that can change which debtors qualify
 * clear the DAO cache, so the next page request queries again.
 */
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain;
using gartaro.datamart;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.Data.CS.LivingWage.DependentNotification;
using GARTARO.Data.CS.LivingWage.Data;
using GARTARO.Data.CS.LivingWage.Model;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.UI.Dialogs;
using OBVEVO.Interop;
using SubLevelBase = gartaro.datamart.Client.SubLevelBase;
using OBVEVO.Domain.SaveToPathDocument;
using System.IO;
using GARTARO.Data.CS;
using GARTARO.Domain;
using OBVEVO.Domain.Mails;
using GARTARO.Data.CS.CustomMessageBox;
using Interop.Datamart;
using OBVEVO.Domain.Bank;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using BankStatementImport;
namespace GARTARO.Data.CS.LivingWage.Forms
{
    [ComVisible(true)]
    public class FormMassiveRepayments : WebBrowserFormBase, IMassiveLivigWageRepayments
    {
        private readonly IMassiveRepaymentBridge _bridge;
        private readonly bool _isEnterprise;
        private readonly string _targetDebtorFio;
        private readonly IMassiveLivingWageRepaymentDAO _dao;
        private int _pageSize = 10;
        /// <summary>
        /// This is the number of whole pages for the cached count, rounded up: 23 results with page
        /// size 10 give 3 pages, and 0 results give 0.
        /// </summary>
        public int _pageCount => (int)Math.Ceiling(((double)_resultCount / _pageSize));

        /// <summary>
        /// Living-wage figures by region are fetched from the bridge on the first page request and
        /// then reused; the "00 000" entry serves as the fallback.
        /// </summary>
        private IDictionary<string, SubLevelBase> _lwByRegions;
        /// <summary>
        /// Holds the count of matching debtors. It is reset to 0 when the filter changes and
        /// lowered by one after each successful repayment, so the page count follows without a
        /// recount.
        /// </summary>
        private int _resultCount;
        private Guid? _lastManagerId;
        private string _lastQuery;
        private const string LIVING_WAGES_FOLDER_NAME = "Прожит_минимумы";
        private const string LETTER_NAME = "Разрешение на снятие денежных средств";

        private System.ComponentModel.IContainer components;

        private readonly log4net.ILog Log =
    log4net.LogManager.GetLogger(typeof(FormMassiveRepayments));
        public FormMassiveRepayments(IMassiveRepaymentBridge bridge, string targetDebtorFIO = null)
        {
            InitializeComponent();
            _bridge = bridge;

            WebBrowser.ScriptErrorsSuppressed = false;
            _isEnterprise = _bridge.IsEnterprise;
            // The bridge connection must be OleDb or Npgsql; otherwise the factory returns null
            // and every DAO call below fails.
            _dao = MassiveLivingWageRepaymentDAOFactory.Create(_bridge.Connection);
            _targetDebtorFio = targetDebtorFIO;
        }

        public string CreateRepayment(string debtorRepaymentInfo)
        {
            var debtorInfo = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(debtorRepaymentInfo);

            var result = _bridge.CreateRepayment(debtorInfo);
            // An empty string from the bridge counts as success: the cache is dropped so the paid
            // debtor disappears on the next page load, and the count shrinks by one. Any other
            // value goes back to the page as it is.
            if (string.IsNullOrEmpty(result))
            {
                _dao.ClearCache();
                _resultCount--;
            }

            return result;
        }

        public string GetDebtorsListPage(int page, string query, string managerId)
        {
            Guid? managerGuid = null;
            Guid managerGuidParsed;
            // An empty or malformed manager id means no manager filter rather than an error.
            if (!string.IsNullOrEmpty(managerId) && Guid.TryParse(managerId, out managerGuidParsed))
            {
                managerGuid = managerGuidParsed;
            }

            // A filter that differs from the stored query and manager resets the count so it is
            // fetched again below. Both DAO calls pass no dates, so the DAO uses the current
            // month.
            if ((_lastQuery != query) || _lastManagerId != managerGuid)
            {
                _resultCount = 0;
            }

            if (_resultCount == 0)
            {
                _resultCount = _dao.GetResultCount(query, managerGuid, null, null);
            }

            if (_lwByRegions == null)
            {
                _lwByRegions = _bridge.GetLivingWagesByRegionDic();
            }

            // A region with no entry falls back to the "00 000" entry, which the dictionary must
            // contain because its indexer throws for a missing key. With no dictionary at all, an
            // empty SubLevelBase is used.
            SubLevelBase defaultSLB = _lwByRegions != null ? _lwByRegions["00 000"] : new SubLevelBase();

            var debtorFromBase = _dao.GetDebtorsWithoutLivingWageRepayments(_pageSize, page, query, managerGuid, null, null);

            if (debtorFromBase != null)
            {
                var debtorLivingWages = new List<DebtorLivingWageInfo>();
                foreach (var debtorRow in debtorFromBase.Deptor)
                {
                    // region2 is used when use_fact_region_for_living_wage is set, otherwise
                    // region1, and it is converted to the code that keys the living-wage
                    // dictionary.
                    var okato = Regions.Get_OKATO_by_Region(debtorRow.use_fact_region_for_living_wage ? debtorRow.region2 : debtorRow.region1);
                    SubLevelBase slb = null;

                    if (!string.IsNullOrEmpty(okato) && (_lwByRegions != null) && _lwByRegions.ContainsKey(okato))
                    {
                        slb = _lwByRegions[okato];
                    }
                    else
                    {
                        slb = defaultSLB;
                    }

                    // Each sum stays 0 when its text is empty or no entry was found.
                    decimal infantSum = 0;
                    decimal pensionerSum = 0;
                    decimal employableSum = 0;

                    if (slb != null)
                    {
                        if (!string.IsNullOrEmpty(slb.infant_sum))
                        {
                            // The sums are stored as text with a dot. Any comma is turned into a
                            // dot and the text is parsed with the invariant culture, so "12345.67"
                            // parses as 12345.67 whatever the current culture is.
                            infantSum = Convert.ToDecimal(slb.infant_sum.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        if (!string.IsNullOrEmpty(slb.pensioner_sum))
                        {
                            pensionerSum = Convert.ToDecimal(slb.pensioner_sum.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        if (!string.IsNullOrEmpty(slb.employable_sum))
                        {
                            employableSum = Convert.ToDecimal(slb.employable_sum.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                        }
                    }

                    // Each row carries the _manproc_id that the DAO query attached, which is the
                    // procedure kept for that debtor.
                    debtorLivingWages.Add(MassiveLivingWageRepaymentHelper.GetDebtorLivingWageInfo(debtorRow, debtorRow._manproc_id, infantSum, pensionerSum, employableSum, false));
                }

                // The response is serialized with the camel-case names declared on
                // DebtorLivingWagesResponse, along with the page count derived from the cached
                // total.
                return JsonConvert.SerializeObject(new DebtorLivingWagesResponse
                {
                    DebtorLivingWages = debtorLivingWages.ToArray(),
                    PageCount = this._pageCount
                });
            }

            // Returns null when the DAO yields no data set.
            return null;
        }

        public string GetViewContent()
        {
            // Opening the view drops the DAO cache, so the first page request reloads the debtors.
            _dao.ClearCache();
            var viewContet = new DebtorManagersDto();
            // The manager list is filled only in enterprise mode; otherwise Managers stays unset
            // in the JSON.
            if (_isEnterprise)
            {
                var managerModels = ManagerBO.GetAll(null).Manager.Select(g => new ManagerInfo()
                {
                    Id = g.manager_id,
                    LastName = g.lastname,
                    FirstName = g.firstname,
                    MiddleName = g.middlename
                }).ToArray();
                viewContet.Managers = managerModels;
            }
            viewContet.DebtorFIO = _targetDebtorFio;
            return JsonConvert.SerializeObject(viewContet);
        }
        public string LoadReceiverInfoForRepayment(string debtorInfoJson)
        {
            DebtorLivingWageInfo debtorLivingWageInfo = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(debtorInfoJson);
            Guid debtorGuid;
            // The id must parse as a GUID; otherwise an ArgumentException reaches the page's call.
            if (!Guid.TryParse(debtorLivingWageInfo.DebtorId, out debtorGuid))
            {
                throw new ArgumentException("Не валидный идентификатор должника!");
            }

            var debtor = DeptorBO.GetById(debtorGuid).Deptor.FirstOrDefault();
            if (debtor != null)
            {
               // The debtor's dependents are turned into notice text, and an empty text skips the
               // prompt.
               var dependents = new DebtorFamilyDAO(DB.g_Connection).GetDependentsByDebtorId(debtorGuid, null);
                var textBuilder = new DependentNotifyTextBuilder();
                var text = textBuilder.GetText(dependents);
                if (!String.IsNullOrEmpty(text))
                {
                    Icon icon = OBVEVO.Common.WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information);
                     
                    var customMes = new FormMessageCustomButtons(text, Application.ProductName,
                     "Открыть данные об иждивенцах", "Пропустить", null, icon, 450, false);
                    CustomButtonResult result;
                    using (customMes)
                    {
                        customMes.ShowDialog(this);
                        result = customMes.CustomButtonResult;
                    }
                    // The first button sends a usage statistic and opens the debtor's
                    // DebtorPhysicalProps tab. If that returns JSON, the JSON replaces the info,
                    // so the receiver data below is added to the refreshed object.
                    if (result == CustomButtonResult.Button1)
                    {
                        var inn = debtor.inn;
                        var ogrn = debtor.ogrn;
                        var snils = debtor.snils;

                        DMStatisticSender.Instance.SendStatistic(inn, ogrn, snils, Interop.Datamart.DMStatisticSections.OpenDebtorPhysicalTabFromDependentWarning);

                        var debtorJson = OpenDebtorProps(debtorInfoJson, "DebtorPhysicalProps");

                        if (!String.IsNullOrEmpty(debtorJson))
                        {
                            debtorLivingWageInfo = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(debtorJson);
                        }
                    }
                }

                // Receiver data is filled from the debtor row loaded before the dialog. Null is
                // returned when no debtor has that id.
                debtorLivingWageInfo.ReceivingPaymentsInfo = new PaymentReceiverTabInfo();
                MassiveLivingWageRepaymentHelper.FillReceiverData(debtorLivingWageInfo.ReceivingPaymentsInfo, debtor);

                return JsonConvert.SerializeObject(debtorLivingWageInfo);
            }

            return null;
        }

        public string OpenDebtorProps(string debtorLivingWageInfoJson, string tabName)
        {
            DebtorLivingWageInfo debtorLivingWageInfo = null;

            if (String.IsNullOrEmpty(debtorLivingWageInfoJson))
            {
                throw new ArgumentNullException(nameof(debtorLivingWageInfoJson));
            }

            // When the bridge's check on the owner form succeeds, the user is told the owner
            // window is already open and the input JSON goes back unchanged.
            if (_bridge.CheckIsRecursiveOwner((Form)this.Owner))
            {
                AlertCS.Info(this, "Окно \"" + this.Owner.Text + "\" уже открыто!");
                return debtorLivingWageInfoJson;
            }

            debtorLivingWageInfo = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(debtorLivingWageInfoJson);

            Guid manProcGuid;
            // Both ids must parse as GUIDs; a bad one throws ArgumentException.
            if (!Guid.TryParse(debtorLivingWageInfo.ManProcId, out manProcGuid))
            {
                throw new ArgumentException("Не валидный идентификатор процедуры!");
            }

            Guid debtorGuid;
            if (!Guid.TryParse(debtorLivingWageInfo.DebtorId, out debtorGuid))
            {
                throw new ArgumentException("Не валидный идентификатор должника!");
            }

            var debtor = _bridge.OpenDebtorProps(manProcGuid, debtorGuid, tabName, this);
            // A null debtor from the bridge returns the info as it was parsed, per the note below.
            if (debtor == null)
            {
                //нужно вернуть старый debtorInfoJson, т.к. старая информация о Дolжнике
                //перезаписывается запросом bridge.OpenDebtorProps
                return JsonConvert.SerializeObject(debtorLivingWageInfo);
            }

            // A debtor who no longer receives the living wage no longer matches the DAO query. The
            // cache is cleared so the next page reloads without that debtor, and null goes back to
            // the page.
            if (!debtor.is_receive_living_wage)
            {
                _dao.ClearCache();
                return null;
            }

            // The selected region value goes to the living-wage bridge as it is, and the bridge
            // returns the region's figures as JSON.
            ILivingWageBridge bridge = _bridge.GetLivingWageBridge(manProcGuid, debtorGuid);
            var okato = debtor.use_fact_region_for_living_wage ? debtor.region2 : debtor.region1;
            var defSlb = JsonConvert.DeserializeObject<SubLevelBase>(bridge.GetLivingWageDeptor(okato));

            //Получение сумм прожиточных минимумов для заданного региона 
            decimal infantSum = 0;
            decimal pensionerSum = 0;
            decimal employableSum = 0;

            if (defSlb != null)
            {
                if (!string.IsNullOrEmpty(defSlb.infant_sum))
                {
                    infantSum = Convert.ToDecimal(defSlb.infant_sum.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                }
                if (!string.IsNullOrEmpty(defSlb.pensioner_sum))
                {
                    pensionerSum = Convert.ToDecimal(defSlb.pensioner_sum.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                }
                if (!string.IsNullOrEmpty(defSlb.employable_sum))
                {
                    employableSum = Convert.ToDecimal(defSlb.employable_sum.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
                }
            }

            // The info is rebuilt from the refreshed debtor with the last flag set to true,
            // whereas the list page passes false.
            debtorLivingWageInfo = MassiveLivingWageRepaymentHelper.GetDebtorLivingWageInfo(debtor, manProcGuid, infantSum, pensionerSum, employableSum, true);

            return JsonConvert.SerializeObject(debtorLivingWageInfo);
        }
        public string OpenMinimumLivingWages(string debtorLivingWageInfoJson)
        {
            DebtorLivingWageInfo debtorLivingWageInfo = JsonConvert.DeserializeObject<DebtorLivingWageInfo>(debtorLivingWageInfoJson);

            // A JSON null yields null without calling the bridge. Otherwise the same object is
            // returned after UpdateLivingWages, so any changes the bridge makes to it reach the
            // page.
            if (debtorLivingWageInfo == null)
            {
                return null;
            }

            _bridge.UpdateLivingWages(debtorLivingWageInfo);

            return JsonConvert.SerializeObject(debtorLivingWageInfo);
        }

        private void FormMassiveRepayments_Load(object sender, EventArgs e)
        {
            // Navigation happens on Load; the page then calls back into the public methods above.
            WebBrowser.Navigate(PathHelper.GetPath("massiveRepayments.index.html"));
            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);
        }
        public string OpenFolderDialog(string folderName)
        {
            var dlg = new FolderSelectDialog();
            dlg.Title = "Выбор папки";
            dlg.InitialDirectory = folderName;
            // Cancelling the dialog returns the folder that was passed in, so the page keeps its
            // current value.
            if (dlg.Show(this) == DialogResult.OK)
            {
                return dlg.DirectoryPath;
            }
            return folderName;
        }
        public void OpenFolder(string folderName)
        {
            // Forward slashes from the page become backslashes. A missing folder is only reported,
            // not created, and an existing one is opened by the shell.
            folderName = folderName.Replace("/", "\\").Trim();
            if (!Directory.Exists(folderName))
            {
                Alert.Info(this, "Заданная директория не существует! Директория будет создана при генерации. Вы можете выбрать существующую директорию в ручном режиме!");
                return;
            }
            System.Diagnostics.Process.Start(folderName);
        }
        public string GetDefaultPath(string manprocId)
        {
            Guid manprocIdguid;
            // The path is the procedure's storage folder plus the living-wage subfolder; an empty
            // or malformed id gives an empty string.
            if (!String.IsNullOrEmpty(manprocId) && Guid.TryParse(manprocId, out manprocIdguid))
            {
                var dirDocs = FileStorageBO.GetFolderByManProcId(manprocIdguid, null);

                return System.IO.Path.Combine(dirDocs, LIVING_WAGES_FOLDER_NAME);
            }
            return String.Empty;
        }
        public string GetPreambleParams(string manprocIdstr, string managerIdstr, string debtorIdstr)
        {
            try
            {
                Guid manprocIdguid;
                if (!Guid.TryParse(manprocIdstr, out manprocIdguid))
                {
                    throw new ArgumentException("Ошибка при попытке преобразовать в GUID", nameof(manprocIdstr));
                }
                // The manager id is optional and becomes Guid.Empty when it does not parse; the
                // procedure and debtor ids are required.
                Guid managerId;
                if (!Guid.TryParse(managerIdstr, out managerId))
                {
                    managerId = Guid.Empty;
                }
                Guid debtorIdGuid;
                if (!Guid.TryParse(debtorIdstr, out debtorIdGuid))
                {
                    throw new ArgumentException("Ошибка при попытке преобразовать в GUID", nameof(debtorIdstr));
                }

                return JsonConvert.SerializeObject(_bridge.GetPreambleParams(manprocIdguid, managerId, debtorIdGuid));
            }
            catch (Exception e)
            {
                // Every failure, including the ArgumentException thrown above, is logged and
                // turned into a null result.
                Log.Error("Произошла ошибка при получении параметров для генериции документа Разрешени на снятие ДС.", e);
            }
            return null;
        }

        public string GeneratePermissonFundDoc(string documentHtml, string saveToPathJson)
        {
            // The form is disabled and the id is returned at once, while the bridge work runs on
            // the thread pool.
            Enabled = false;
            Cursor = Cursors.WaitCursor;
            Guid commitment_id = Guid.NewGuid();

            Task.Run(() =>
            {
                SaveToPathPermissionFund path = JsonConvert.DeserializeObject<SaveToPathPermissionFund>(saveToPathJson);
                _bridge.GeneratePermissonFundDoc(documentHtml, path, PermissionFundGenaratePrintCallback);

            }).ContinueWith((t) =>
            {
                // This continuation runs on the context captured when the method was called, so
                // the form is re-enabled on its own thread. It then calls the page's success or
                // fail function with the same id as a quoted string, so the page can match the
                // outcome to its request.
                Enabled = true;
                Cursor = Cursors.Default;
                if (t.IsFaulted)
                {
                    WebBrowser.InvokeVoidScript("window.externalObj.fail", "\"" + commitment_id.ToString() + "\"");
                    Log.Error("Произошла ошибка при попытке сгенерировать разрешение о снятии ДС", t.Exception);
                    return;
                }
                WebBrowser.InvokeVoidScript("window.externalObj.success", "\"" + commitment_id.ToString() + "\"");

            }, TaskScheduler.FromCurrentSynchronizationContext());
            return commitment_id.ToString();
        }

        private void PermissionFundGenaratePrintCallback(string message)
        {
            // The message is wrapped in double quotes, with inner quotes escaped, to form a
            // JavaScript string literal: say "x" becomes "say \"x\"".
            message = "\"" + message.Replace("\"", "\\\"") + "\"";

            // это вывод в консоль
            WebBrowser.InvokeVoidScript("window.externalObj.writeGenerationLog", message);
        }

        /// <summary>
        /// Создает исходящее письмо для указанного банка
        /// </summary>
        /// <param name="bankReceiverJson">Банк</param>
        public void CreateMailOut(string bankReceiverJson)
        {
            try
            {
                BankInfo receiver = JsonConvert.DeserializeObject<BankInfo>(bankReceiverJson);
                // A JSON null means there is no receiver, and nothing is sent.
                if (receiver == null) return;

                // A progress line goes to the page's generation log before the mail record is
                // created.
                PermissionFundGenaratePrintCallback("Формируем исходящее «Разрешение на снятие денежных средств» для " + receiver.Name);

                var mailInfo = new MailOutInfo
                {
                    DocumentName = LETTER_NAME,
                    RecipientName = receiver.Name,
                    RecipientAddress = receiver.Address,
                    SendDate = DateTime.Now
                };
                _bridge.CreateMailOut(mailInfo);
            }
            catch (Exception ex)
            {
                // Errors are logged and not passed on, so the page gets no failure signal from
                // this method.
                Log.Error($"При формировании исходящего «{LETTER_NAME}» произошла ошибка:", ex);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets up the designer layout and wires the Load handler that navigates the browser to the
        /// page; the page and all its calls depend on that wiring.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FormMassiveRepayments
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(1102, 623);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMassiveRepayments";
            this.ShowIcon = true;
            this.Text = "Начисление прожиточных минимумов";
            this.Load += new System.EventHandler(this.FormMassiveRepayments_Load);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// This is the JSON shape returned by GetDebtorsListPage: the rows of one page and the
        /// total page count.
        /// </summary>
        private class DebtorLivingWagesResponse
        {
            [JsonProperty("debtorLivingWages")]
            public DebtorLivingWageInfo[] DebtorLivingWages { get; set; }

            [JsonProperty("pageCount")]
            public int PageCount { get; set; }
        }
    }
}
