/*
 * Browser-hosted WinForms dialog for editing passport data, marked COM-visible. Its public methods
 * take and return JSON strings. GetStatus returns the current passport, and Translate and
 * ReadConfig run subdivision lookups through SubdivisionSearch. GetCaption and FormatStatus
 * exchange link settings, and SetStatus stores the edited passport and closes the dialog with OK.
 * FormatStatus raises ResultSubmitted before storing the result, so a subscriber can change it
 * first.
 */
using OBVEVO.Domain.Search;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Drawing;
using System.Windows.Forms;
using Newtonsoft.Json;
using App.Contracts;
using App.Dialogs2;
using App.Resources;
using App.Views;
using Bankruptcy.Core;

namespace App.Forms {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class PassportForm : BrowserFormBase, IFormWorkflow, IConfigReader {
        private readonly SubdivisionSearch _структура;
        private readonly bool _supportIsActive;
        private readonly bool _отказВыдачиСведений;
        private readonly string _searchToken;
        /// <summary>
        /// Form heights: 390 when the refusal flag is set, otherwise 445. They override the
        /// designer's client size.
        /// </summary>
        private const int base_height = 445;
        private const int low_height = 390;
        private bool _confirmationRefusalOfPersonalDataProcessing;
        private string _agreementDate;
        public event EventHandler<PassportFormResult> ResultSubmitted;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Hides the base member of the same name with new, returning the passport held by
        /// _структура. The load handler calls the base version explicitly.
        /// </summary>
        public new PassportInfo HookContextMenu {
            get { return _структура.Passport; }
        }

        /// <summary>
        /// Обработчик события загрузки формы
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void interfaceBrowser_ОбработкаЗагрузкиИнтерфейса(object sender, EventArgs e) {
            // Navigates to the form page, runs the base hook, logs the window title, then applies
            // DPI scaling.
            interfaceBrowser.Navigate(AppPaths.СтраницаФормы());
            base.HookContextMenu();
            LogInfo(Text);
            DpiScaling();
        }        
        
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(PassportForm));

        private PassportForm() {
            InitializeComponent();
        }

        /// <summary>
        /// Creates the search object from the token, then chooses the height from the refusal flag.
        /// </summary>
        public PassportForm(string searchToken, bool supportIsActive, bool отказВыдачиСведений = false) : this() {
            _структура = new SubdivisionSearch(searchToken);
            _searchToken = searchToken;
            _отказВыдачиСведений = отказВыдачиСведений;
            _supportIsActive = supportIsActive;
            Height = отказВыдачиСведений ? low_height : base_height;
        }

        /// <summary>
        /// Passes the handler's SearchAvailable as the refusal flag. It then copies the passport
        /// and the link state (IsDialogOpen and Notes) into the search object and fields created by
        /// the chained constructor.
        /// </summary>
        public PassportForm(PassportData handler) : this(handler?.Token, handler.SupportIsActive, handler.SearchAvailable) {
            _структура.Passport = handler.Passport;
            _confirmationRefusalOfPersonalDataProcessing = handler.IsDialogOpen;
            _agreementDate = handler.Notes;
        }

        /// <summary>
        /// Returns the refusal flag as the JSON literal true or false.
        /// </summary>
        public string GetHint() {
            return JsonConvert.SerializeObject(_отказВыдачиСведений);
        }

        public string Translate(string urlSSMV) {
            return JsonConvert.SerializeObject(_структура.GetSubdivisions(urlSSMV));
        }

        public string ReadConfig(string region, string urlSSMV = null) {
            return JsonConvert.SerializeObject(_структура.Search(region, urlSSMV));
        }

        public string GetStatus() {
            return JsonConvert.SerializeObject(_структура.Passport);
        }

        public string GetCaption() {
            return JsonConvert.SerializeObject(
                new LinkSettings {
                    ShowLink = _confirmationRefusalOfPersonalDataProcessing,
                    LinkText = _agreementDate
                });
        }

        /// <summary>
        /// If the JSON cannot be parsed, the error is logged and the defaults are ShowLink true and
        /// the default text. ResultSubmitted subscribers may change the result. Those possibly
        /// changed values are kept for later GetCaption calls and echoed back as JSON. With no
        /// subscriber, the input values come back unchanged.
        /// </summary>
        public string FormatStatus(string linkSettings) {
            LinkSettings settings = null;
            try {
                settings = JsonConvert.DeserializeObject<LinkSettings>(linkSettings);
            } catch (Exception ex) {
                log.Error(StringTable.LinkSettingsError(), ex);
                settings = new LinkSettings { ShowLink = true, LinkText = StringTable.DefaultLinkText() };
            }
            var result = new PassportFormResult();
            result.Note = settings.LinkText;
            result.Submitted = settings.ShowLink;
            ResultSubmitted?.Invoke(this, result);
            _confirmationRefusalOfPersonalDataProcessing = result.Submitted;
            _agreementDate = result.Note;
            settings.ShowLink = result.Submitted;
            settings.LinkText = result.Note;
            return JsonConvert.SerializeObject(settings);
        }

        /// <summary>
        /// Setting DialogResult closes a form shown modally, with OK.
        /// </summary>
        public void SetStatus(string passport) {
            _структура.CopyPassportFrom(JsonConvert.DeserializeObject<PassportInfo>(passport));
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Метод отправляет данные в интерфейсную часть
        /// </summary>
        /// <returns></returns>
        public string SerializeSearchSettings() {
            // SearchAvailable is true only for a non-empty token. SearchUrl is always sent empty.
            var sSettings = new SearchSettings {
                Token = _searchToken,
                SearchUrl = string.Empty,
                SupportIsActive = _supportIsActive,
                SearchAvailable = !string.IsNullOrEmpty(_searchToken)
            };

            return JsonConvert.SerializeObject(sSettings);
        }

        /// <summary>
        /// Метод масштабирует окно в соответствии с системными настройками масштабирования окон
        /// </summary>
        private void DpiScaling() {
            // The scale is the screen's horizontal DPI over 96. For example, 144 DPI gives 1.5 and
            // the form is scaled by 1.5, while at 96 nothing changes. AutoScaleMode is set to None
            // so WinForms does not scale again.
            var dpiScaling = 1f;
            var baseScreenLogicalDpi = 96f;
            using (Graphics bounds = CreateGraphics())
                dpiScaling = (bounds.DpiX / baseScreenLogicalDpi);

            if (dpiScaling == 1) return;

            AutoScaleMode = AutoScaleMode.None;
            Scale(new SizeF(dpiScaling, dpiScaling));
        }

        protected override void Dispose(bool disposing) {
            // Dropping the handlers releases references to subscribers.
            ResultSubmitted = null;
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.SuspendLayout();
            // 
            // PassportForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(570, 417);
            this.Font = new System.Drawing.Font(StringTable.FontName(), 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.PassportFormName();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.PassportFormText();
            this.Load += new System.EventHandler(this.interfaceBrowser_ОбработкаЗагрузкиИнтерфейса);
            this.ResumeLayout(false);
        }
    }
}
