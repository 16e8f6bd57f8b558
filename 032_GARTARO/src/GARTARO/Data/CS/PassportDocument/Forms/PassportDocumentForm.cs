/*
 * A fixed-size WinForms dialog that, on load, navigates its WebBrowser to
 * PathHelper.PassportPropsForm so a page can enter passport data. It is ComVisible, and its public
 * methods return JSON strings for that page. Subdivision searches are forwarded to
 * PassportDocumentController. SaveContent parses the page's passport JSON, copies it into the
 * controller's PassportInfo, and sets DialogResult OK. A scan-link click raises
 * PassportScanLinkClicked, and whatever the handlers leave in the event args is stored and sent
 * back to the page.
 */
using System;
using System.Windows.Forms;
using Newtonsoft.Json;
using OBVEVO.Domain.Search;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument;
using GARTARO.Data.CS.PassportDocument.Controller;
using log4net;
using PassportInfo = OBVEVO.Domain.PassportDocument.PassportInfo;
using System.Runtime.InteropServices;


namespace GARTARO.Data.CS.PassportDocument.Forms
{
    /// <summary>
    /// ComVisible lets COM clients, such as the WebBrowser script bridge, reach the public members.
    /// </summary>
    [ComVisible(true)]
    public class PassportDocumentForm : WebBrowserFormBase, IExternalPassportDocument, IExternalPassportProps
    {
        private readonly PassportDocumentController _controller;
        /// <summary>
        /// Chooses the form height and is reported to the page by GetIsShortMode.
        /// </summary>
        private readonly bool _isShortMode;
        private readonly bool _supportIsActive;
        private readonly string _token;
        /// <summary>
        /// Heights in pixels, before any DPI scaling in ApplyUiScale.
        /// </summary>
        private const int SHORT_SIZE_HEIGHT = 390;
        private const int NORMAL_SIZE_HEIGHT = 445;
        /// <summary>
        /// Starts from the settings and is rewritten after each ClickPassportScanLink.
        /// </summary>
        private bool _showFormPassportScanLink;
        private string _formPassportScanLinkText;
        private log4net.ILog _log = LogManager.GetLogger(typeof(PassportDocumentForm));
        private System.ComponentModel.IContainer components = null;


        public event EventHandler<PassportScanLinkClickedEventArgs> PassportScanLinkClicked;

        public PassportInfo PassportInfo => _controller.PassportInfo;
        
        /// <summary>
        /// The public constructors chain here, so designer setup runs before their own assignments.
        /// </summary>
        private PassportDocumentForm()
        {
            InitializeComponent();
        }

        public PassportDocumentForm(string token, bool supportIsActive, bool isShortMode = false) : this()
        {
            _controller = new PassportDocumentController(token);
            _token = token;

            _isShortMode = isShortMode;
            _supportIsActive = supportIsActive;
            // Set after InitializeComponent, so this height replaces the designer's ClientSize
            // height.
            Height = isShortMode ? SHORT_SIZE_HEIGHT : NORMAL_SIZE_HEIGHT;
        }

        public PassportDocumentForm(SettingsPassportDocumentForm frmSettings) 
            : this(frmSettings?.Token, frmSettings.SupportIsActive, frmSettings.IsShortMode)
        {
            // The caller's Passport object itself becomes the controller's PassportInfo, so the
            // page shows its values and SaveContent writes back into it.
            _controller.PassportInfo = frmSettings.Passport;
            _showFormPassportScanLink = frmSettings.ShowFormPassportScanLink;
            _formPassportScanLinkText = frmSettings.FormPassportScanLinkText;
        }

        public string GetIsShortMode()
        {
            // Serializes to "true" or "false".
            return JsonConvert.SerializeObject(_isShortMode);
        }

        public string GetSubdivisionByCode(string code)
        {
            return JsonConvert.SerializeObject(_controller.FindSubdivisionsByCode(code));
        }

        public string GetSubdivisionByQuery(string query, string code = null)
        {
            return JsonConvert.SerializeObject(_controller.FindSubdivisionsByQuery(query, code));
        }

        public string GetViewContent()
        {
            return JsonConvert.SerializeObject(_controller.PassportInfo);
        }

        public string GetPassportScanLinkSettings()
        {
            return JsonConvert.SerializeObject(new ScanLinkSettings
            {
                ShowLink = _showFormPassportScanLink,
                LinkText = _formPassportScanLinkText
            });
        }

        /// <summary>
        /// Bad JSON falls back to a visible link with default text. Handlers may change the args,
        /// and the values left after the event are stored and echoed back; with no handler, the
        /// page's own values are echoed.
        /// </summary>
        public string ClickPassportScanLink(string linkSettingsJSON)
        {
            ScanLinkSettings linkSettings = null;
            try
            {
                linkSettings = JsonConvert.DeserializeObject<ScanLinkSettings>(linkSettingsJSON);
            }
            catch (Exception e)
            {
                _log.Error("Произошла ошибка при десериализации параметров ссылки скана паспорта.", e);
                linkSettings = new ScanLinkSettings
                {
                    ShowLink = true,
                    LinkText = "Добавить паспорт"
                };
            }

            var args = new PassportScanLinkClickedEventArgs()
            {
                FormPassportScanLinkText = linkSettings.LinkText,
                ShowFormPassportScanLink = linkSettings.ShowLink
            };
            PassportScanLinkClicked?.Invoke(this, args);
            _showFormPassportScanLink = args.ShowFormPassportScanLink;
            _formPassportScanLinkText = args.FormPassportScanLinkText;
            linkSettings.ShowLink = args.ShowFormPassportScanLink;
            linkSettings.LinkText = args.FormPassportScanLinkText;
            return JsonConvert.SerializeObject(linkSettings);
        }
        
        public void SaveContent(string passportData)
        {
            var passport = JsonConvert.DeserializeObject<PassportInfo>(passportData);
            _controller.WritePassportInfo(passport);
            // Setting DialogResult on a modal WinForms dialog closes it.
            DialogResult = DialogResult.OK;
        }

        private void PassportDocumentForm_Load(object sender, EventArgs e)
        {
            WebBrowser.Navigate(PathHelper.PassportPropsForm);
            SetContextMenuItemForInputElement();
            SendScreenToGoogleAnalitycs(Text);
            ApplyUiScale();
        }

        /// <summary>
        /// SearchAvailable is true only when a non-empty token was given; SearchUrl is always
        /// empty.
        /// </summary>
        public string GetSearchOptions()
        {
            return JsonConvert.SerializeObject(new SearchSettings()
            {
                Token = _token,
                SearchUrl = "",
                SupportIsActive = _supportIsActive,
                SearchAvailable = !String.IsNullOrEmpty(_token),
            });
        }

        private void ApplyUiScale()
        {
            // At 144 DPI the factor is 1.5, and the form is scaled by 1.5 in both directions.
            float uiScale = 1;
            float standartDpi = 96F;
            using (var graphics = CreateGraphics())
            {
                uiScale = graphics.DpiX / standartDpi;
            }
            if (uiScale == 1)
            {
                //no scale no problems!
                return;
            }
            // AutoScaleMode stays None so that only this manual scale applies.
            AutoScaleMode = AutoScaleMode.None;
            this.Scale(new System.Drawing.SizeF(uiScale, uiScale));
        }

        protected override void Dispose(bool disposing)
        {
            // Drops subscribers so that handlers no longer reference the disposed form.
            this.PassportScanLinkClicked = null;
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // PassportDocumentForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(570, 417);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PassportDocumentForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Ввод паспортных данных";
            this.Load += new System.EventHandler(this.PassportDocumentForm_Load);
            this.ResumeLayout(false);
        }
    }
}
