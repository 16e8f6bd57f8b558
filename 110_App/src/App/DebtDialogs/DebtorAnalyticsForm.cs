/*
 * Hosts an HTML page for creating or editing one debt of a bankruptcy procedure, and exposes
 * public methods that the page calls to read and write its data. One constructor loads an existing
 * debt, the first contact that matches it, and a detached snapshot of its original values. The
 * other builds a new empty debt row and contact row. ReadSignature serializes the debt to JSON for
 * the page, and Describe resolves or prepares the counterparty contact. WriteSignature parses the
 * page's JSON back into the row, inserts any new contact, saves the debt with an audit entry, and
 * may queue an analytics upload on a background worker.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using log4net;
using Newtonsoft.Json;

using OBVEVO.Analytics.Serialization;
using OBVEVO.Domain.Logs;
using OBVEVO.Domain.Search;

using Interop.Mimelio.DebtorAnalytics.Model;

using Accounts;
using AmaCore;
using App.Audit;
using App.Clients;
using App.Core;
using App.Messages;
using App.Reporting2;
using App.Resources;
using App.Views;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Dialogs;
using Reporting;

namespace App.DebtDialogs
{
    /// <summary>
    /// Marked COM-visible so its public members can be reached through COM interop rather than only
    /// from managed code.
    /// </summary>
    [ComVisible(true)]
    public class DebtorAnalyticsForm : BrowserFormBase, IValidator, IDocumentClient
    {
        private static readonly ILog Log = log4net.LogManager.GetLogger(
            typeof(DebtorAnalyticsForm));

        /// <summary>
        /// The procedure the debt belongs to; it supplies the owner, the debtor, the insert
        /// sequence and the audit key.
        /// </summary>
        private readonly Guid procedureId;
        private readonly Guid ownerId;
        private readonly Guid userId;

        /// <summary>
        /// Stays Guid.Empty for a new debt until the first WriteSignature assigns a fresh id; while
        /// empty, ReadSignature returns null.
        /// </summary>
        private       Guid debtId;
        /// <summary>
        /// The procedure's debtor row. ApplyLegalForm reads its legal form, and
        /// BuildAnalyticsRequest reads its identifiers.
        /// </summary>
        private DebtorTable.DebtorRow debtor;
        /// <summary>
        /// Holds the contact rows for this debt. A new contact is added here only when
        /// WriteSignature inserts it.
        /// </summary>
        private BankContactCollection contacts;
        /// <summary>
        /// The contact whose Id becomes the debt's OwnerId on save. Describe may replace it with a
        /// found or freshly built row.
        /// </summary>
        private BankContactCollection.ContactRow contact;
        private ManagerProcedureDataSet.ManagerProcedureRow procedure;

        public readonly     DebtorsDataSet DebtSet;
        /// <summary>
        /// The single debt row being edited. WriteSignature fills it, and ReadSignature reads it.
        /// </summary>
        public readonly DebtorsDataSet.DebtorsRow Debt;
        /// <summary>
        /// A detached copy of the debt's values taken at load, so the edit audit can compare old
        /// against new after Debt has been overwritten.
        /// </summary>
        private      DebtorsDataSet.DebtorsRow originalDebt;

        private readonly System.Web.Script.Serialization.JavaScriptSerializer serializer
            = new System.Web.Script.Serialization.JavaScriptSerializer();

        /// <summary>
        /// Set to false only by the constructor for an existing debt. It chooses between insert and
        /// update in WriteSignature.
        /// </summary>
        private bool isNew = true;
        /// <summary>
        /// Filled only when an existing debt is saved: a text summary of the submitted values and
        /// the raw balance string.
        /// </summary>
        public  string ChangeSummary = StringTable.DefaultText();
        public  string BalanceText = StringTable.DefaultText();

        private readonly IDocumentWorkspace workspace;
        /// <summary>
        /// Set by Describe when it builds a new contact, and cleared once WriteSignature has
        /// inserted that contact, so a second save does not insert it again.
        /// </summary>
        private      bool contactChanged = false;
        private            ContactFull contactFull = null;
        /// <summary>
        /// Passed to the analytics client and reported to the page by ReadText. An empty token
        /// makes ReadText mark search as unavailable.
        /// </summary>
        private readonly string token;
        private readonly bool supportIsActive;
        /// <summary>
        /// A new worker is created for every upload, so this field refers only to the most recent
        /// one.
        /// </summary>
        private BackgroundWorker analyticsWorker;
        private readonly IContactImporter importer;
        /// <summary>
        /// Records the horizontal DPI measured in ScaleForDpi.
        /// </summary>
        private float dpiX = 0.0f;
        private IContainer components;

        /// <summary>
        /// Opens an existing debt: it loads the debt by id, snapshots it, and picks its contact and
        /// the procedure's debtor.
        /// </summary>
        public DebtorAnalyticsForm(Guid procedureId, Guid debtId, Guid userId,
                   IDocumentWorkspace workspace, IContactImporter importer)
        {
            this.InitializeComponent();
            this.AdjustSizeForDpi();

            // In this constructor the workspace's read-only state serves as the support flag and
            // its title serves as the token.
            supportIsActive = workspace.IsReadOnly();
            token = workspace.Title();
            
            Text = StringTable.DebtFormCaption();

            this.debtId = debtId;
            DebtSet = OrderDataAccess.FetchByIdInTransaction(this.debtId, null);
            // The debt is taken as the first row of the fetched set, so this assumes the fetch
            // returned at least one row.
            Debt = DebtSet.Debtors[0];
            originalDebt = DebtSet.Debtors.NewDebtorsRow();
            // The cloned ItemArray keeps the snapshot independent of later edits to Debt.
            originalDebt.ItemArray = Debt.ItemArray.Clone() as object[];

            isNew = false;
            // Contacts are looked up by the debt's Code text. The first match becomes the current
            // contact; with no match, an empty row is prepared instead.
            contacts = AddressRepository.FindByOwnerText(Debt.Code, default(Guid), null);
            if (contacts.Contacts.Count > 0)
            {
                contact = contacts.Contacts[0];
            }
            else
            {
                contact = AddressRepository.NewAddressRow(contacts);
            }

            this.procedureId = procedureId;
            // The procedure supplies the owner id and the debtor id, and the debtor row is loaded
            // from that id.
            procedure = ProcedureService.LoadByIdentifier(this.procedureId).ManagerProcedures[0];
            debtor = DebtorRepository.LoadDebtorDefault(procedure.DebtorId).Debtors[0];
            this.ownerId = procedure.OwnerId;
            this.userId = userId;

            this.workspace = workspace;
            this.importer = importer;
        }

        /// <summary>
        /// Creates the form for a new debt. It adds a fresh row to an empty set, prepares an empty
        /// contact, and leaves isNew true and debtId empty.
        /// </summary>
        public DebtorAnalyticsForm(Guid procedureId, Guid userId, string token, bool supportIsActive,
                   IDocumentWorkspace workspace, IContactImporter importer)
        {
            this.InitializeComponent();
            this.AdjustSizeForDpi();

            this.supportIsActive = supportIsActive;
            this.token = token;
            
            DebtSet = new DebtorsDataSet();
            Debt = OrderDataAccess.CreateLineRow(DebtSet);
            DebtSet.Debtors.AddDebtorsRow(Debt);
            contacts = new BankContactCollection();
            contact = AddressRepository.NewAddressRow(contacts);

            this.procedureId = procedureId;
            this.userId = userId;

            this.workspace = workspace;
            this.importer = importer;
            
            procedure = ProcedureService.LoadByIdentifier(this.procedureId).ManagerProcedures[0];
            this.ownerId = procedure.OwnerId;
            debtor = DebtorRepository.LoadDebtorDefault(procedure.DebtorId).Debtors[0];
        }

        /// <summary>
        /// Shrinks the window to its 96-DPI equivalent when the screen is denser. For example, a
        /// width of 840 at 120 DPI becomes 840 / 120 × 96 = 672. ScaleForDpi later scales the form
        /// back up by the DPI ratio.
        /// </summary>
        private void AdjustSizeForDpi()
        {
            using (var g = CreateGraphics())
            {
                Int32 dpi = Convert.ToInt32(g.DpiX);
                if (dpi > 96)
                {
                    double height = (Convert.ToDouble(Height) / dpi) * 96;
                    double width = (Convert.ToDouble(Width) / dpi) * 96;

                    Height = Convert.ToInt32(height);
                    Width  = Convert.ToInt32(width);
                }
            }
            // Runs at every DPI, so at 96 DPI or less the size is simply reassigned unchanged.
            Size = new Size(Width, Height);
        }

        /// <summary>
        /// Scales the whole form by DPI / 96 (for example 144 DPI gives 1.5). It turns off
        /// automatic scaling first so the form is not scaled twice. At exactly 96 DPI it does
        /// nothing.
        /// </summary>
        private void ScaleForDpi()
        {
            float scale = 1f;
            float baseDpi = 96f;
            using (Graphics g = CreateGraphics())
            {
                dpiX = g.DpiX;
                scale = g.DpiX / baseDpi;
            }
            if (scale == 1f)
            {
                return;
            }
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            Scale(new SizeF(scale, scale));
        }

        /// <summary>
        /// Loads the debt page into the browser, attaches the context menu, logs the caption, and
        /// only then applies DPI scaling.
        /// </summary>
        private void OnFormLoad(object sender, EventArgs e)
        {
            browser.Navigate(AppPaths.DebtFormPath());

            base.HookContextMenu();
            LogInfo(Text);
            ScaleForDpi();
        }

        /// <summary>
        /// Runs on the worker thread with the request passed to RunWorkerAsync. A rethrown
        /// exception is captured by BackgroundWorker and handed to OnAnalyticsCompleted, which
        /// ignores it, so upload failures appear only in the log.
        /// </summary>
        private void OnAnalyticsDoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                DebitorAnalyticsRequest request = (DebitorAnalyticsRequest) e.Argument;
                AnalyticsClient client = new AnalyticsClient(AppConfig.GetInstance().ServiceUrl, StringTable.DefaultText(), token, null);
                client.SubmitDebtAnalytics(request);
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.AnalyticsSendErrorFormat(), ex);
                throw ex;
            }
        }

        private void OnAnalyticsCompleted(object s, RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// Queues an upload only when the request and its debtor OGRN are present, and only when
        /// the workspace is both read-only and visible. The OGRN checked here is the procedure
        /// debtor's, not the debt's.
        /// </summary>
        private void SendAnalytics(DebitorAnalyticsRequest request)
        {
            if (request == null || request.Debtor == null ||
                string.IsNullOrEmpty(request.Debtor.Ogrn))
            {
                return;
            }
            if (!workspace.IsReadOnly() || !workspace.IsVisible())
            {
                return;
            }

            analyticsWorker = new BackgroundWorker();
            analyticsWorker.DoWork += new DoWorkEventHandler(OnAnalyticsDoWork);
            analyticsWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(OnAnalyticsCompleted);
            analyticsWorker.RunWorkerAsync(request);
        }

        /// <summary>
        /// Produces the JSON the page uses to fill its fields, using the short property names below
        /// as the page's keys. Nullable columns fall back to StringTable defaults, and dates use
        /// the current culture's short date format. A new, unsaved debt yields null.
        /// </summary>
        public string ReadSignature()
        {
            string result = string.Empty;

            if (debtId.Equals(Guid.Empty))
            {
                return null;
            }

            var data = new
            {
                a      = Debt.RecordId,
                b      = new
                {
                    x = Debt.Code,
                    c = Debt.Name,
                    h = Debt.Notes,
                    i = Debt.Address
                },
                c      = new
                {
                    x = Debt.Balance,
                    y = !Debt.IsCreatedDateNull()  ? Debt.CreatedDate.ToShortDateString() : StringTable.DefaultText()
                },
                m      = !Debt.IsPhoneNull()  ? Debt.Phone : StringTable.DefaultText(),
                n      = !Debt.IsEmailNull()  ? Debt.Email : StringTable.DefaultText(),
                u      = !Debt.IsDeadlineNull()  ? Debt.Deadline.ToShortDateString() : StringTable.DefaultText(),
                fs     = !Debt.IsDescriptionNull()  ? Debt.Description : StringTable.DefaultDescription(),
                fst    = !Debt.IsRemarkNull()  ? Debt.Remark : StringTable.DefaultRemark(),
                agrfn  = !Debt.IsZipNull()  ? Debt.Zip : StringTable.DefaultText(),
                blr    = !Debt.IsIsPausedNull()  ? Debt.IsPaused : false,
                blrexc = false
            };

            result = serializer.Serialize(data);

            return result;
        }

        /// <summary>
        /// Applies the page's submitted JSON to the debt and saves it. A missing key throws
        /// KeyNotFoundException, and a wrong value type throws InvalidCastException; both are
        /// logged and rethrown to the caller. The continue flag decides whether the form closes
        /// afterwards.
        /// </summary>
        public void WriteSignature(string json)
        {
            try
            {
                var values = (Dictionary<string, object>) serializer.DeserializeObject(json);
                var debitorValues = (Dictionary<string, object>) values[StringTable.DebitorKey()];
                var amountValues = (Dictionary<string, object>) values[StringTable.AmountKey()];

                // A new debt gets a fresh id, which is also copied into debtId so that later
                // ReadSignature and ShowDetailsDialog calls see it.
                if (isNew)
                {
                    Debt.RecordId = Guid.NewGuid();
                    debtId = Debt.RecordId;
                }
                
                else
                {
                    Debt.RecordId = new Guid((string) values[StringTable.IdKey()]);
                }

                Debt.Code = (string) debitorValues[StringTable.TitleKey()];
                // Codes of 255 characters or more are cut to their first 255 characters.
                if (!string.IsNullOrEmpty(Debt.Code) &&
                    Debt.Code.Length >= 255)
                {
                    Debt.Code = Debt.Code.Substring(0, 255);
                }
                Debt.Name = (string) debitorValues[StringTable.NameKey()];
                Debt.Notes = (string) debitorValues[StringTable.LocalText702()];
                Debt.Address = (string) debitorValues[StringTable.LocalText703()];
                // The balance text has the StringTable decimal point replaced by the decimal
                // comma, then is parsed with the current culture.
                Debt.Balance = Convert.ToDouble(amountValues[StringTable.BalanceKey()].ToString().Replace(StringTable.DecimalPoint(), StringTable.DecimalComma()));
                // An empty created date or deadline leaves the existing column value unchanged
                // rather than clearing it.
                if (amountValues[StringTable.CreatedDateKey()].ToString() != string.Empty)
                {
                    Debt.CreatedDate = Convert.ToDateTime(amountValues[StringTable.CreatedDateKey()]);
                }

                Debt.Phone = (string) values[StringTable.PhoneKey()];
                Debt.Email = (string) values[StringTable.EmailKey()];
                if (values[StringTable.DeadlineKey()].ToString() != string.Empty)
                {
                    Debt.Deadline = Convert.ToDateTime(values[StringTable.DeadlineKey()]);
                }

                // By default the debt stays linked to the current contact. A contact prepared by
                // Describe is inserted only if it has an INN, and the id returned by the insert is
                // used instead.
                Guid contactId = contact.Id;
                if (!string.IsNullOrEmpty(contact.Inn) &&
                    contactChanged)
                {
                    if (!string.IsNullOrEmpty(contact.Name) && 
                        contact.Name.Length >= 255)
                    {
                        contact.Name = contact.Name.Substring(0, 255);
                    }
                    contacts.Contacts.AddContactRow(contact);
                    contactId = AddressRepository.InsertAddresses(contacts, null);
                    contactChanged = false;
                }
                // In both branches OwnerId ends up equal to contactId.
                if (Debt.IsOwnerIdNull())
                {
                    Debt.OwnerId = contactId;
                }
                else if (Debt.OwnerId != contactId)
                {
                    Debt.OwnerId = contactId;
                }

                Debt.IsPaused = (bool) values[StringTable.AnalyticsFlagKey()];

                if (isNew)
                {
                    // The new debt is numbered after the procedure's existing debts. For example,
                    // with 3 existing debts the new one gets sequence 4.
                    Debt.Sequence = OrderDataAccess.FetchByIdWithFlag(procedureId, false).Debtors.Count + 1;
                    Debt.Status = 0;
                    Debt.Fee = 0;
                    Debt.IsFlagged = false;
                    Debt.IsPrinted = false;
                    Debt.Interest = 0;
                    Debt.Ceiling = 0;
                    Debt.Rate = 0;
                    Debt.Principal = 0;
                    Debt.Limit = 0;
                    // Cycle is 1 for a positive balance and 0 otherwise. For example, a balance of
                    // 0 gives 0 and a balance of 150.5 gives 1.
                    Debt.Cycle = (Int16) (Debt.Balance > 0 ? 1 : 0);
                    Debt.Subtitle = BuildPropertyClasses();

                    ApplyLegalForm(Debt);

                    Debt.ReferenceId = procedureId;
                    OrderDataAccess.InsertAdded(DebtSet, null);

                    AuditWriter.WriteAudit(procedureId, userId, ActionType.CreateRecord, Debt, null);

                    // The workspace is reset only after a successful insert and audit.
                    workspace.Reset();
                }
                else
                {
                    OrderDataAccess.UpdateModified(DebtSet, null);

                    AuditWriter.WriteAudit(procedureId, userId, ActionType.EditRecord,
                        Debt, originalDebt);
                    // The summary uses the raw submitted strings, not the parsed column values.
                    ChangeSummary = BuildChangeSummary(
                        amountValues[StringTable.BalanceKey()].ToString(),
                        amountValues[StringTable.CreatedDateKey()].ToString(),
                        debitorValues[StringTable.TitleKey()].ToString(),
                        values[StringTable.PhoneKey()].ToString(),
                        values[StringTable.EmailKey()].ToString(),
                        values[StringTable.DeadlineKey()].ToString());
                    BalanceText = amountValues[StringTable.BalanceKey()].ToString();
                }

                if (Debt.IsPaused)
                {
                    // BuildAnalyticsRequest returns null on failure, and SendAnalytics then skips
                    // the upload.
                    SendAnalytics(BuildAnalyticsRequest());
                }

                // When continue is true the form stays open. Otherwise a new debt moves on to the
                // details dialog, and an existing one closes with OK.
                if (!(bool) values[StringTable.ContinueKey()])
                {
                    if (isNew)
                    {
                        ShowDetailsDialog();
                    }
                    else
                    {
                        DialogResult = DialogResult.OK;
                        Close();
                    }
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.SaveErrorFormat(), ex);
                throw ex;
            }
        }

        /// <summary>
        /// Parses the name found for the debtor's legal form as a short and stores it in the debt's
        /// Term. A null legal form, an empty name or non-numeric text leaves Term unchanged.
        /// </summary>
        private void ApplyLegalForm(DebtorsDataSet.DebtorsRow row)
        {
            if (!debtor.IsLegalFormNull())
            {
                var code = EntryLookup.GetName(debtor.LegalForm, false);
                if (!string.IsNullOrEmpty(code))
                {
                    short x = 0;
                    if (short.TryParse(code, out x))
                    {
                        Debt.Term = x;
                    }
                }
            }
        }

        /// <summary>
        /// Serializes a one-element array holding the property class code and name taken from
        /// StringTable. It becomes the new debt's Subtitle.
        /// </summary>
        private string BuildPropertyClasses()
        {
            gartaro.datamart.Efrsb_property_class propertyClass = new gartaro.datamart.Efrsb_property_class();
            propertyClass.code = StringTable.PropertyClassCode();
            propertyClass.name = StringTable.PropertyClassName();

            string result = serializer.Serialize(new gartaro.datamart.Efrsb_property_class[] { propertyClass });

            return result;
        }

        /// <summary>
        /// Balance and title are always written. The created date, phone, email and deadline are
        /// written only when their text is non-empty. Any exception is logged and rethrown.
        /// </summary>
        private string BuildChangeSummary(string balance, string createdDate, string title, string phone, string email, string deadline)
        {
            try
            {
                var summary = new System.Text.StringBuilder();
                
                summary.AppendFormat(StringTable.BalanceFormat(), balance);
                if (!string.IsNullOrEmpty(createdDate))
                {
                    summary.AppendFormat(StringTable.CreatedDateFormat(), createdDate);
                }
                summary.AppendFormat(StringTable.TitleFormat(), title);
                if (!string.IsNullOrEmpty(phone))
                {
                    summary.AppendFormat(StringTable.PhoneFormat(), phone);
                }
                if (!string.IsNullOrEmpty(email))
                {
                    summary.AppendFormat(StringTable.EmailFormat(), email);
                }
                if (!string.IsNullOrEmpty(deadline))
                {
                    summary.AppendFormat(StringTable.TitleFormat(), deadline);
                }

                return summary.ToString();
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.SummaryErrorText());
                throw ex;
            }
        }

        /// <summary>
        /// Builds a request containing this one debt, keyed by debtId. The debt's Notes and Address
        /// columns fill the Inn and Ogrn fields, and the balance serves as both the start and rest
        /// amount. Null debtor identifiers become empty strings, and any failure is logged and
        /// yields null.
        /// </summary>
        private DebitorAnalyticsRequest BuildAnalyticsRequest()
        {
            try
            {
                var debtData = new DebtData
                {
                    DateOfCreation = Debt.IsCreatedDateNull()
                        ? DateTime.Now.ToString(StringTable.LocalText510())
                        : Debt.CreatedDate.ToString(StringTable.LocalText510()),
                    Debitor = new Debitor
                    {
                        Inn = Debt.Notes,
                        Ogrn = Debt.Address,
                        Snils = StringTable.DefaultText(),
                        Title = Debt.Code
                    },
                    RestAmount = Debt.Balance.ToString(),
                    StartAmount = Debt.Balance.ToString()
                };

                return new DebitorAnalyticsRequest
                {
                    DebtList = new Dictionary<Guid, DebtData> { { debtId, debtData } },
                    Debtor = new Debtor
                    {
                        FullName = debtor.FullName,
                        Inn = debtor.IsInnNull() ? string.Empty : debtor.Inn,
                        Ogrn = debtor.IsOgrnNull() ? string.Empty : debtor.Ogrn,
                        Snils = debtor.IsSnilsNull() ? string.Empty : debtor.Snils
                    }
                };
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.AnalyticsRequestErrorFormat(), ex);
            }

            return null;
        }

        /// <summary>
        /// Closes the form without saving anything.
        /// </summary>
        public void ClearSignature()
        {
            Close();
        }

        /// <summary>
        /// Hides this form while the details dialog for the saved debt is open modally, then closes
        /// this form with OK whatever the dialog returned.
        /// </summary>
        public void ShowDetailsDialog()
        {
            Visible = false;
            var dialog = new DebtDetailsDialog(procedureId, debtId, ownerId, userId, workspace, importer);
            dialog.ShowDialog(this);
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Returns all contacts matching the default filter, serialized for the page.
        /// </summary>
        public string ReadTimestamp()
        {
            return ContactSearchMapper.SerializeResults(AddressRepository.LoadByFilter(StringTable.DefaultText(), null));
        }

        /// <summary>
        /// Chooses the contact for the debt from the page's contact JSON, and always returns the
        /// default text. The contact is resolved only when the JSON has no id and the chosen title
        /// differs from the debt's Code. In that case, existing contacts are searched by name, then
        /// phone, then owner text, then owner code, and the first row of the first non-empty result
        /// is used.
        /// </summary>
        public string Describe(string contactJson, string bankJson)
        {
            var values = (Dictionary<string, object>) new System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(contactJson);

            string id = values[StringTable.IdKey()].ToString();
            // The short name is preferred, and the full name is used only when the short name is
            // empty. The result is cut to 255 characters.
            string title = values[StringTable.ShortNameKey()].ToString();
            if (string.IsNullOrEmpty(title))
            {
                title = values[StringTable.FullNameKey()].ToString();
            }
            if (!string.IsNullOrEmpty(title) &&
                title.Length >= 255)
            {
                title = title.Substring(0, 255);
            }

            bool found = false;

            if (string.IsNullOrEmpty(id) &&
                Debt != null &&
                Debt.Code != title)
            {
                // The value searched here comes from the same key that WriteSignature reads into
                // Notes, and the phone search uses the key it reads into Address.
                BankContactCollection byName = AddressRepository.LoadByName(values[StringTable.LocalText702()].ToString());
                if (byName.Contacts.Count > 0)
                {
                    contact = byName.Contacts[0];
                    found = true;
                }
                else
                {
                    BankContactCollection byPhone = AddressRepository.LoadByPhone(values[StringTable.LocalText703()].ToString(), default(Guid));
                    if (byPhone.Contacts.Count > 0)
                    {
                        contact = byPhone.Contacts[0];
                        found = true;
                    }
                    else
                    {
                        BankContactCollection byText = AddressRepository.FindByOwnerText(title, default(Guid), null);
                        if (byText.Contacts.Count > 0)
                        {
                            contact = byText.Contacts[0];
                            found = true;
                        }
                        else
                        {
                            BankContactCollection byCode = AddressRepository.FindByOwnerCode(title, default(Guid));
                            if (byCode.Contacts.Count > 0)
                            {
                                contact = byCode.Contacts[0];
                                found = true;
                            }
                        }
                    }
                }

                var bankValues = (Dictionary<string, object>) new System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(bankJson);
                // With no existing match, the workspace builds a new contact from both JSON
                // inputs, and contactChanged tells WriteSignature to insert it.
                if (!found)
                {
                    contactFull = workspace.BuildContact(values);
                    contact = AddressRepository.NewAddressRow(contacts);
                    workspace.Apply(contact, contactFull, bankValues, Debt.Code);
                    contactChanged = true;
                }

                return StringTable.DefaultText();
            }

            // A contact that already has an id drops any contact built earlier, but leaves the
            // contact row and contactChanged as they are.
            if (!string.IsNullOrEmpty(id))
            {
                contactFull = null;
            }

            return StringTable.DefaultText();
        }

        /// <summary>
        /// Grants access by default. When the feature flag is on, the user's group access to the
        /// debtor analytics key decides. Any exception during the check denies access and is
        /// logged.
        /// </summary>
        public bool IsValid(string value)
        {
            var isValid = true;
            var accessKey = AccessKeys.DebtorAnalytics();

            try
            {
                if (FeatureFlags.IsFeatureEnabled)
                {
                    isValid = UserRoleChecker.HasGroupAccess(workspace.GetCurrentUser(), workspace.GetProjectGroup(), accessKey);
                }
            }
            catch (Exception ex)
            {
                isValid = false;
                Log.ErrorFormat(StringTable.AccessCheckErrorFormat(), ex);
            }

            return isValid;
        }

        /// <summary>
        /// Gives the page its search settings as JSON: the token, the search URL built from the
        /// service URL, the support flag, the version, and whether search is available, which is
        /// true only when the token is non-empty.
        /// </summary>
        public string ReadText()
        {
            var result =  JsonConvert.SerializeObject(new SearchSettings()
                                                              {
                                                                  Token = token,
                                                                  SearchUrl = string.Format(StringTable.SearchUrlFormat(), AppConfig.GetInstance().ServiceUrl),
                                                                  SupportIsActive = supportIsActive,
                                                                  SearchAvailable = !string.IsNullOrEmpty(token),
                                                                  Version = AppConfig.GetInstance().FullVersion
                                                              });

            return result;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays the form out for 96 DPI with DPI auto-scaling, a fixed 840 × 394 client area and a
        /// non-resizable border. It centres the form on its parent and attaches OnFormLoad.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new Size(840, 394);
            this.Font = new Font(StringTable.FontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Location = new Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.DebtFormName();
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.DebtFormText();
            this.Load += new EventHandler(this.OnFormLoad);
            this.ResumeLayout(false);
        }
    }
}
