using GARTARO.Data.CS.PassportDocument.Controller;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily.Heirs;
using OBVEVO.Domain.Search;
using OBVEVO.WebForms;
using OBVEVO.WebForms.AddressForm;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument;
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Debtor.Forms
{
    /// <summary>
    /// Окно с данными о наследнике должника
    /// </summary>
    [ComVisible(true)]
    public class FormDebtorHeirProps : WebBrowserFormBase, IExternalHeirProps, IExternalPassportProps
    {

        /// <summary>
        /// Объект с данными о наследнике должника
        /// </summary>
        public DebtorHeir DebtorHeir
        {
            get => _debtorHeir;
            private set { _debtorHeir = value; }
        }

        /// <summary>
        /// Объект с данными о наследнике должника
        /// </summary>
        private DebtorHeir _debtorHeir;
        private PassportDocumentController _passportDocumentController;

        /// <summary>
        /// Настройки для поиска.
        /// </summary>
        public SearchSettings SearchSubdivisionsSettings { get; set; } = new SearchSettings();

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="debtorHeir">Объект с данными о наследнике должника</param>
        public FormDebtorHeirProps(DebtorHeir debtorHeir)
        {
            if (debtorHeir == null)
            {
                throw new System.ArgumentNullException("Объект с данными наследника не инициализирован.");
            }

            InitializeComponent();

            DebtorHeir = debtorHeir;

        }
        
        #region IExternalHeirProps

        /// <summary>
        /// Редактирование адреса
        /// </summary>
        /// <param name="addressJSON">Адрес в формате json</param>
        /// <returns>Адрес в формате json</returns>
        public string EditAddress(string addressJSON)
        {
            // A null or empty JSON string makes address null here, so the initializer below
            // throws; the page must always pass an address object.
            HeirAddress address = JsonConvert.DeserializeObject<HeirAddress>(addressJSON);
            Address model = new Address
            {
                PostIndex = address.PostIndex,
                Subject = address.Region,
                City = address.City,
                Street = address.AAddress,
                RegionCode = address.RegionCode == null ? string.Empty : address.RegionCode.Value.ToString(),
            };

            FormAddress frmEdit = new FormAddress(model, null);
            // On Cancel the incoming address is serialized back unchanged, so the page can always
            // replace its copy with the result.
            if (frmEdit.ShowDialog(this) == DialogResult.OK)
            {
                address.PostIndex = frmEdit.Address.PostIndex;
                address.Region = frmEdit.Address.Subject;
                address.City = frmEdit.Address.City;
                address.AAddress = frmEdit.Address.Street;

                // Text that is not a whole number, for example "77а", clears the code rather than
                // keeping the old value.
                if (Int32.TryParse(frmEdit.Address.RegionCode, out int regionCode))
                {
                    address.RegionCode = regionCode;
                }
                else
                {
                    address.RegionCode = null;
                }
            }

            return JsonConvert.SerializeObject(address);
        }

        /// <summary>
        /// Получить данные о наследнике должника.
        /// </summary>
        /// <returns>Данные о наследнике в формате JSON.</returns>
        public string GetViewContent()
        {
            return JsonConvert.SerializeObject(DebtorHeir);
        }

        /// <summary>
        /// Сохранить данные о наследнике должника
        /// </summary>
        /// <param name="heirInfoJSON">Данные о наследнике должника в виде json</param>
        public void Save(string heirInfoJSON)
        {
            // The whole heir object is replaced by what the page sent, so fields the page omits
            // are lost from DebtorHeir.
            DebtorHeir = JsonConvert.DeserializeObject<DebtorHeir>(heirInfoJSON);

            // DialogResult is set before closing so the caller sees OK and reads the new
            // DebtorHeir.
            this.DialogResult = DialogResult.OK;
            CloseForm();
        }

        #endregion

        #region IExternalPassportProps

        /// <summary>
        /// Поиск подразделения по коду.
        /// </summary>
        /// <param name="query">Полное или частичное совпадение с названием подразделения.</param>
        /// <param name="code">Полное или частичное совпадение с кодом подразделения.</param>
        /// <returns>Данные из выборки.</returns>
        public string GetSubdivisionByQuery(string query, string code = null)
        {
            // The controller is built on first search and reused, so a Token assigned to
            // SearchSubdivisionsSettings after that search has no effect.
            if (_passportDocumentController == null)
            {
                _passportDocumentController = new PassportDocumentController(SearchSubdivisionsSettings.Token);
            }

            return JsonConvert.SerializeObject(_passportDocumentController.FindSubdivisionsByQuery(query, code));
        }

        /// <summary>
        /// Получить параметры для поиска.
        /// </summary>
        /// <returns>Параметры поика в формате JSON.</returns>
        public string GetSearchOptions()
        {
            return JsonConvert.SerializeObject(SearchSubdivisionsSettings);
        }

        #endregion

        #region Обработка событий

        private void FormDebtorHeirProps_Load(object sender, EventArgs e)
        {
            // Script errors stay visible so faults in the embedded page are not hidden.
            this.WebBrowser.ScriptErrorsSuppressed = false;
            this.WebBrowser.Navigate(PathHelper.GetPath(@"debtorHeirProps.index.html"));

            // Escape pressed inside the browser control does not reach the form's KeyDown, so it
            // is handled here as well.
            this.WebBrowser.PreviewKeyDown += WebBrowser_PreviewKeyDown;

            this.SetContextMenuItemForInputElement();
        }

        private void WebBrowser_PreviewKeyDown(object sender, System.Windows.Forms.PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // The handler is detached first so a repeated key event during closing does not
                // call CloseForm again.
                WebBrowser.PreviewKeyDown -= WebBrowser_PreviewKeyDown;
                CloseForm();
            }
        }

        private void FormDebtorHeirProps_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                CloseForm();
            }
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FormDebtorHeirProps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(714, 401);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormDebtorHeirProps";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Данные о наследнике должника";
            this.Load += new System.EventHandler(this.FormDebtorHeirProps_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormDebtorHeirProps_KeyDown);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
