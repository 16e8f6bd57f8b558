/*
 * Maps bank data between the JSON sent by a web page, stored contact rows and BankInfo objects,
 * hosts that page in a dialog, and keeps a process-wide list of contracts. JSON text is parsed
 * into a BankRequest, which either becomes a one-line label or a BankSelection whose MainBank and
 * BranchBank are loaded from contact rows through the row's ParentId link. SaveBank writes the
 * other way, matching an existing row by BIK and name or inserting a new one, with a row whose
 * ParentId equals its own Id treated as a main bank. ContractStore holds static state that
 * ContractEntry also reads, so LoadContracts or SetContracts must run before FindActiveContract or
 * any ContractEntry.ToString call.
 */
namespace App.Dialogs2 {
    using System;
    using System.IO;
    using System.Linq;
    using Addresses;
    using AmaCore;
    using App.Bridge;
    using App.Browser;
    using App.Data4;
    using App.Mail.Tracking;
    using App.Resources;
    using App.Views2;
    using Bankruptcy.Core;
    using CreditorRegistry;
    using DataAccess;
    using OBVEVO.Domain.Bank;
    using Newtonsoft.Json;

    public static class BankMapper {
        /// <summary>
        /// Label formats used by BuildBankLabel: the first takes the account number and a name, the
        /// second the account number alone, the third the name alone.
        /// </summary>
        private const string AccountNumberFormat = "р/с {0}, {1}";
        private const string AccountNumberFormatOnlyAU = "р/с {0}";
        private const string AccountNumberFormatOnlyBranch = "{0}";
        /// <summary>
        /// Placeholder text that BuildBankLabel treats the same as empty input.
        /// </summary>
        private const string FullProclickText = "кликните, чтобы указать";

        /// <summary>
        /// / Преобразование json-строки к объекту класса BankRequest
        /// </summary>
        public static BankRequest ParseRequest(string json) {
            // Malformed JSON makes Newtonsoft throw; BuildBankLabel catches that, while other
            // callers get the exception. The JSON literal null returns null.
            return JsonConvert.DeserializeObject<BankRequest>(json);
        }

        /// <summary>
        /// Преобразование данных из json-строки в один текст
        /// </summary>
        public static string BuildBankLabel(string json) {
            // Blank input and the placeholder text return the fallback label without parsing.
            if (string.IsNullOrWhiteSpace(json) || json == FullProclickText) {
                return StringTable.BankLabelFallback();
            }

            string label;
            try {
                BankRequest request = ParseRequest(json);
                if (request == null) {
                    return StringTable.BankLabelFallback();
                }

                string accountNumber = request.AccountNumber;
                string bankMainName = request.MainName;
                string bankBranchName = request.BranchName;

                // The branch name wins over the main name: branch "B", main "M" gives "B"; branch
                // blank, main "M" gives "M".
                string name = !string.IsNullOrWhiteSpace(bankBranchName) ? bankBranchName : bankMainName;

                // With account "123" and name "B" the first format gives "р/с 123, B". With only
                // one of them present, the matching single-value format is used. With neither, the
                // fallback label is returned.
                if (!string.IsNullOrWhiteSpace(accountNumber) && !string.IsNullOrWhiteSpace(name)) {
                    label = string.Format(AccountNumberFormat, accountNumber, name);
                } else if (!string.IsNullOrWhiteSpace(accountNumber)) {
                    label = string.Format(AccountNumberFormatOnlyAU, accountNumber);
                } else if (!string.IsNullOrWhiteSpace(name)) {
                    label = string.Format(AccountNumberFormatOnlyBranch, name);
                } else {
                    label = StringTable.BankLabelFallback();
                }
            } catch {
                label = StringTable.BankLabelFallback();
            }

            return label;
        }

        /// <summary>
        /// Builds a BankInfo from one contact row. It writes back to the row: an empty DisplayName
        /// is filled with ShortName, or with Name when ShortName is empty. Legal and actual
        /// addresses are joined separately from their postal code, region, city, street and house
        /// columns.
        /// </summary>
        public static BankInfo ToBankInfo(BankContactCollection.ContactRow row) {
            if (string.IsNullOrEmpty(row.DisplayName)) {
                row.DisplayName = string.IsNullOrEmpty(row.ShortName) ? row.Name : row.ShortName;
            }

            BankInfo bankInfo = new() {
                ContactId = row.Id.ToString(),
                Name = row.DisplayName,
                INN = row.Inn,
                OGRN = row.Ogrn,
                BIK = row.Bik,
                KPP = row.Kpp,
                Address = TextUtils.JoinAddressParts(row.LegalPostalCode, row.LegalRegion, row.LegalCity, row.LegalStreet, row.LegalHouse, false),
                Addressf = TextUtils.JoinAddressParts(row.ActualPostalCode, row.ActualRegion, row.ActualCity, row.ActualStreet, row.ActualHouse, false),
                CorrespodentAccount = row.CorrespondentAccount,
                Director = row.Director
            };

            return bankInfo;
        }

        /// <summary>
        /// Extension method that copies generic record fields into BankInfo through casts to
        /// RecordBase and ExtendedRecord. Address and Addressf both receive ReferenceAlternate, and
        /// ContactId is left unset.
        /// </summary>
        public static BankInfo ToBankInfoFromCard(this DetailedRecord record) {
            BankInfo bankInfo = new() {
                Name = ((RecordBase)record).Code,
                INN = record.Category,
                OGRN = record.CategoryAlternate,
                BIK = ((RecordBase)record).CodeAlternate,
                KPP = ((ExtendedRecord)record).Reference,
                Address = ((ExtendedRecord)record).ReferenceAlternate,
                Addressf = ((ExtendedRecord)record).ReferenceAlternate,
                CorrespodentAccount = ((RecordBase)record).Description,
                Director = record.Notes
            };

            return bankInfo;
        }

        /// <summary>
        /// Copies the request's fields into a BankSelection. Only a non-empty ContactId triggers
        /// loading MainBank and BranchBank from stored contacts.
        /// </summary>
        public static BankSelection ToBankRecord(BankRequest request) {
            BankSelection selection = new() {
                ContactId = request.ContactId,
                MainName = request.MainName,
                BranchName = request.BranchName,
                Bik = request.Bik,
                CorrespondentAccount = request.CorrespondentAccount,
                AccountNumber = request.AccountNumber,
                Inn = request.Inn,
                Kpp = request.Kpp,
                Address = request.Address
            };

            if (string.IsNullOrEmpty(request.ContactId)) {
                return selection;
            }

            // new Guid throws FormatException when ContactId is not in GUID form. Only the first
            // contact row of the loaded collection is used.
            BankContactCollection.ContactRow Lys = AddressRepository.LoadByKey(new Guid(request.ContactId), null, null).Contacts.FirstOrDefault<BankContactCollection.ContactRow>();
            // A missing contact row ends the lookup with an exception rather than a partial
            // selection.
            if (Lys == null) {
                throw new ArgumentNullException(nameof(Lys));
            }

            BankInfo bankInfo = ToBankInfo(Lys);
            // A row with a ParentId different from its own Id is a branch. It becomes BranchBank,
            // and its parent row is loaded as MainBank. A null ParentId or a self-reference makes
            // the row the MainBank, matching how SaveBank marks main banks.
            if (!Lys.IsParentIdNull() && Lys.Id != Lys.ParentId) {
                selection.BranchBank = bankInfo;

                Lys = AddressRepository.LoadByKey(Lys.ParentId, null, null).Contacts.FirstOrDefault<BankContactCollection.ContactRow>();
                if (Lys == null) {
                    throw new ArgumentNullException(nameof(Lys));
                }

                BankInfo mainBankInfo = ToBankInfo(Lys);
                selection.MainBank = mainBankInfo;
            } else {
                selection.MainBank = bankInfo;
            }

            return selection;
        }

        /// <summary>
        /// Stores a bank under its BIK. The first row with that BIK whose name matches after
        /// lower-casing and trimming ("  Bank A " matches "bank a") is reused. In that case
        /// bank.Name and bank.ContactId take the stored values and only ParentId is updated.
        /// Otherwise a new row is inserted.
        /// </summary>
        public static void SaveBank(BankInfo bank, Guid? parentId = null) {
            BankContactCollection contacts = AddressRepository.LoadByAddressId(bank.BIK);
            foreach (BankContactCollection.ContactRow row in contacts.Contacts) {
                if (row.Name.ToLower().Trim() == bank.Name.ToLower().Trim()) {
                    bank.Name = row.Name;
                    bank.ContactId = row.Id.ToString();
                    // A non-empty parentId makes the matched row a branch of that parent. A null
                    // parentId or Guid.Empty falls through to make the row its own parent, which
                    // marks it as a main bank.
                    if (parentId.HasValue) {
                        if (parentId != Guid.Empty) {
                            row.ParentId = parentId.Value;
                            AddressRepository.UpdateRow(contacts, null, Guid.Empty, null);
                            return;
                        }
                    }

                    row.ParentId = row.Id;
                    AddressRepository.UpdateRow(contacts, null, Guid.Empty, null);

                    return;
                }
            }

            // No match was found, so a new row gets a fresh Guid and the bank kind, and copies the
            // BankInfo fields.
            BankContactCollection.ContactRow newRow = contacts.Contacts.NewContactRow();
            Guid id = Guid.NewGuid();

            newRow.Id = id;
            newRow.Kind = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Bank);
            newRow.Bik = bank.BIK;
            newRow.Name = bank.Name;
            newRow.CorrespondentAccount = bank.CorrespodentAccount;
            newRow.Inn = bank.INN;
            newRow.Kpp = bank.KPP;
            newRow.Ogrn = bank.OGRN;
            newRow.Director = bank.Director;

            // The single address string is split into postal code, city, street and house. The
            // same parts are written to both the legal and the actual columns.
            if (!string.IsNullOrEmpty(bank.Address)) {
                newRow.LegalPostalCode = AddressSplitter.GetPostalCode(bank.Address);
                newRow.LegalCity = AddressSplitter.GetCity(bank.Address);
                newRow.LegalStreet = AddressSplitter.GetStreet(bank.Address);
                newRow.LegalHouse = AddressSplitter.GetHouse(bank.Address);

                newRow.ActualPostalCode = AddressSplitter.GetPostalCode(bank.Address);
                newRow.ActualCity = AddressSplitter.GetCity(bank.Address);
                newRow.ActualStreet = AddressSplitter.GetStreet(bank.Address);
                newRow.ActualHouse = AddressSplitter.GetHouse(bank.Address);
            }

            // Same ParentId rule as for a matched row: a non-empty parentId links the row to that
            // parent, and anything else makes it self-parented.
            if (parentId.HasValue) {
                if (parentId != Guid.Empty) {
                    newRow.ParentId = parentId.Value;
                } else {
                    newRow.ParentId = id;
                }
            } else {
                newRow.ParentId = id;
            }

            contacts.Contacts.AddContactRow(newRow);
            // bank.ContactId is replaced by the string form of the value returned by
            // InsertAddresses.
            bank.ContactId = AddressRepository.InsertAddresses(contacts, null).ToString();
        }
    }

    /// <summary>
    /// JSON shape of a bank choice sent by the page. Each property reads the key named in its
    /// JsonProperty attribute. Fields start as empty strings, so keys missing from the JSON stay
    /// empty, while an explicit JSON null sets null.
    /// </summary>
    public class BankRequest {
        private string contactId = string.Empty;
        private string mainName = string.Empty;
        private string branchName = string.Empty;
        private string bik = string.Empty;
        private string correspondentAccount = string.Empty;
        private string accountNumber = string.Empty;
        private string inn = string.Empty;
        private string kpp = string.Empty;
        private string ogrn = string.Empty;

        private string address = string.Empty;

        [JsonProperty("bankContactId")]
        public string ContactId {
            get => this.contactId;
            set => this.contactId = value;
        }

        /// <summary>
        /// / Наименование
        /// </summary>
        [JsonProperty("bankMainName")]
        public string MainName {
            get => this.mainName;
            set => this.mainName = value;
        }

        [JsonProperty("bankBranchName")]
        public string BranchName {
            get => this.branchName;
            set => this.branchName = value;
        }

        [JsonProperty("bankBIK")]
        public string Bik {
            get => this.bik;
            set => this.bik = value;
        }

        [JsonProperty("bankCorrespondentAccount")]
        public string CorrespondentAccount {
            get => this.correspondentAccount;
            set => this.correspondentAccount = value;
        }

        /// <summary>
        /// This value is the account number that BuildBankLabel prints.
        /// </summary>
        [JsonProperty("accountNumberAU")]
        public string AccountNumber {
            get => this.accountNumber;
            set => this.accountNumber = value;
        }

        [JsonProperty("bankINN")]
        public string Inn {
            get => this.inn;
            set => this.inn = value;
        }

        [JsonProperty("bankKPP")]
        public string Kpp {
            get => this.kpp;
            set => this.kpp = value;
        }

        [JsonProperty("bankOGRN")]
        public string Ogrn {
            get => this.ogrn;
            set => this.ogrn = value;
        }

        [JsonProperty("bankAddress")]
        public string Address {
            get => this.address;
            set => this.address = value;
        }
    }

    /// <summary>
    /// Dialog that fills itself with a web view showing Index.html from the application base
    /// directory. The holder object is exposed to the page's script. The holder constructor must be
    /// used, because it sets both holder and pagePath, which OnFormLoad reads.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class BankLookupForm : System.Windows.Forms.Form {
        private readonly IFormHolder holder;
        private readonly string pagePath;
        private System.ComponentModel.IContainer components = null;
        private GARTARO.WebView2Adapter.UCWebView2Container browser;

        public BankLookupForm() {
            this.InitializeComponent();
            this.FitToScreen();
        }

        /// <summary>
        /// this() runs InitializeComponent and FitToScreen before the holder is stored and
        /// registered.
        /// </summary>
        public BankLookupForm(IFormHolder holder) : this() {
            this.holder = holder;
            this.holder.SetHeldForm(this);
            this.pagePath = Path.Combine(AppPaths.BaseDirectory(), "Index.html");
        }

        private void OnFormLoad(object sender, System.EventArgs e) {
            // The script object is assigned before Navigate starts, so it is in place before the
            // page begins loading.
            this.browser.ObjectForScriptng = this.holder;
            this.browser.Navigate(this.pagePath);
        }

        /// <summary>
        /// Shrinks the form to the primary screen's working area. MinimumSize is lowered first
        /// because WinForms keeps Height and Width at or above MinimumSize. Example: a working-area
        /// height of 300 with a minimum height of 350 first lowers the minimum to 300, then sets
        /// Height to 300.
        /// </summary>
        private void FitToScreen() {
            System.Single baseDpi = 96f;
            using (System.Drawing.Graphics graphics = this.CreateGraphics()) {
                _ = graphics.DpiX / baseDpi;
            }

            System.Drawing.Rectangle workingArea = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;
            if (this.Height > workingArea.Height) {
                if (this.MinimumSize.Height > workingArea.Height) {
                    this.MinimumSize = new System.Drawing.Size(this.MinimumSize.Width, workingArea.Height);
                }

                this.Height = workingArea.Height;
            }

            if (this.Width > workingArea.Width) {
                if (this.MinimumSize.Width > workingArea.Width) {
                    this.MinimumSize = new System.Drawing.Size(workingArea.Width, this.MinimumSize.Height);
                }

                this.Width = workingArea.Width;
            }
        }

#pragma warning disable CA1859
        protected override void Dispose(bool disposing) {
            if (disposing && this.components != null) {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
#pragma warning restore CA1859

        /// <summary>
        /// Builds a 704x361 fixed dialog centred on its parent, with the browser docked to fill it.
        /// The Load event is wired to OnFormLoad.
        /// </summary>
        private void InitializeComponent() {
            this.browser = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();

            this.browser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.browser.IsAvailableBrowserWarnMessages = false;
            this.browser.IsAvailableConsoleMessages = true;
            this.browser.IsAvailableRuntimeErrorMessages = true;
            this.browser.IsWebBrowserContextMenuAvailable = false;
            this.browser.Location = new System.Drawing.Point(0, 0);
            this.browser.Name = "wb";
            this.browser.Size = new System.Drawing.Size(704, 361);
            this.browser.TabIndex = 0;
            this.browser.UserAgent = StringTable.EmptyText();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(704, 361);
            this.Controls.Add(this.browser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "NewWebBrowser";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Подбор организации";
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.ResumeLayout(false);
        }
    }

    /// <summary>
    /// Static holder for the contract list and the selected contract, shared by every caller in the
    /// process. The list is null until SetContracts or LoadContracts runs.
    /// </summary>
    public static class ContractStore {
        private static ContractEntry currentContract;
        private static System.Collections.Generic.List<ContractEntry> contracts;
        private static bool loaded;

        public static ContractEntry GetCurrentContract() {
            return currentContract;
        }

        public static void SetCurrentContract(ContractEntry contract) {
            currentContract = contract;
        }

        public static System.Collections.Generic.List<ContractEntry> GetContracts() {
            return contracts;
        }
        public static void SetContracts(System.Collections.Generic.List<ContractEntry> value) {
            contracts = value;
        }

        public static bool GetLoaded() {
            return loaded;
        }
        public static void SetLoaded(bool value) {
            loaded = value;
        }

        /// <summary>
        /// Replaces the whole list. JSON that deserializes to null, such as "null", leaves an empty
        /// list instead. Malformed JSON throws and leaves the previous list unchanged.
        /// </summary>
        public static void LoadContracts(string json) {
            /// Преобразование строки с json-данными в объект класса
            SetContracts(JsonConvert.DeserializeObject<System.Collections.Generic.List<ContractEntry>>(json));

            if (GetContracts() == null) {
                SetContracts(new System.Collections.Generic.List<ContractEntry>());
            }
        }

        /// Преобразование из объекта в json-строку
        public static string SerializeContracts() {
            // Before any load this serializes the null list as "null".
            return JsonConvert.SerializeObject(GetContracts());
        }

        /// <summary>
        /// Picks the last contract whose end date plus one day is after now, so a contract stays
        /// active through its whole end day. Example: an end of the 10th at 00:00 becomes the 11th
        /// at 00:00, which is still after the 10th at 15:00. Needs a loaded list, because the calls
        /// run on the stored list.
        /// </summary>
        public static ContractEntry FindActiveContract() {
            int index = GetContracts().FindLastIndex(c => c.GetEnd().AddDays(1) > System.DateTime.Now);
            if (index < 0) {
                // Reached only when nothing is active. If no contract has an end date set and the
                // list is not empty, every End is MinValue, so the search on the next line returns
                // index 0.
                if (GetContracts().FindIndex(c => c.GetEnd() > System.DateTime.MinValue) < 0 && GetContracts().Count != 0) {
                    index = GetContracts().FindIndex(c => c.GetEnd() == DateTime.MinValue);
                }
            }

            // Covers an empty list, and a list whose dated contracts have all ended while at least
            // one has a date.
            if (index < 0) {
                return null; // нет нужного соглашения
            }

            ContractEntry contract = GetContracts()[index];

            return contract;
        }
    }
}
