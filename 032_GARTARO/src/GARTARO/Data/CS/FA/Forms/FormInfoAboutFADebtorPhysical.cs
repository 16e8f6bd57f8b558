/*
 * Shows a fixed-size dialog whose whole client area is a WebView2 container. The container loads a
 * local HTML page, and the form hands itself to it as the scripting object when the form loads.
 * The page pulls the model and the settings as JSON through GetData and GetFormSettings, and ends
 * the dialog through OkForm or CloseForm. After OK, the caller reads the edited model from
 * GetFAInfo.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.FA;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.FA.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormInfoAboutFADebtorPhysical : Form
    {
        private const string fileName = @"infoAboutFADebtorPhysical.index.html";
        /// <summary>
        /// Client height in pixels at 96 DPI, used when IsRIOrUD is false; the designer sets 675.
        /// </summary>
        private const int actualHeight = 625;
        private InfoAboutFADebtorPhysicalModel _infoAboutFADebtorPhysical;

        public string GetData()
        {
            return JsonConvert.SerializeObject(GetFAInfo);
        }

        public string GetFormSettings()
        {
            return JsonConvert.SerializeObject(FormSettings);
        }

        /// <summary>
        /// Replaces the model with the page's JSON before closing, so GetFAInfo returns the edited
        /// copy only after OK.
        /// </summary>
        public void OkForm(string json)
        {
            _infoAboutFADebtorPhysical = JsonConvert.DeserializeObject<InfoAboutFADebtorPhysicalModel>(json);

            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Does not call Close; for a form shown with ShowDialog, setting DialogResult alone ends
        /// the modal loop.
        /// </summary>
        public void CloseForm()
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        public InfoAboutFADebtorPhysicalModel GetFAInfo => _infoAboutFADebtorPhysical;

        public FormInfoAboutFADebtorPhysicalSetting FormSettings = new FormInfoAboutFADebtorPhysicalSetting();

        private FormInfoAboutFADebtorPhysical()
        {
            InitializeComponent();
        }

        public FormInfoAboutFADebtorPhysical(
            InfoAboutFADebtorPhysicalModel faInfo,
            FormInfoAboutFADebtorPhysicalSetting settings = null)
            : this()
        {
            _infoAboutFADebtorPhysical = faInfo;

            // Without settings, the default instance with IsRIOrUD false is kept, yet the height
            // stays at the designer value.
            if (settings != null)
            {
                FormSettings = settings;

                if (!FormSettings.IsRIOrUD)
                {
                    SetHeightForm();
                }
            }
        }

        private void SetHeightForm()
        {
            var newHeight = actualHeight;

            using (var g = CreateGraphics())
            {
                // Scales by horizontal DPI: at 144 DPI the factor is 1.5 and 625 becomes 937; at
                // 120 DPI it becomes 781.
                var dpiMonitorSchale = g.DpiX / 96;

                if (dpiMonitorSchale != 1)
                {
                    newHeight = (int)(newHeight * dpiMonitorSchale);
                }
            }

            ClientSize = new Size(ClientSize.Width, newHeight);
        }

        private void FormInfoAboutFADebtorPhysical_Load(object sender, EventArgs e)
        {
            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(OBVEVO.WebForms.Helpers.PathHelper.GetPath(fileName));
        }

        private System.ComponentModel.IContainer components = null;
        private GARTARO.WebView2Adapter.UCWebView2Container ucWV2Container;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ucWV2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.Size = new System.Drawing.Size(784, 451);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormInfoAboutFADebtorPhysical
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(850, 675);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormInfoAboutFADebtorPhysical";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Сведения о проведении анализа финансового состояния должника";
            this.Load += new System.EventHandler(this.FormInfoAboutFADebtorPhysical_Load);
            this.ResumeLayout(false);
        }

        public class FormInfoAboutFADebtorPhysicalSetting
        {
            [JsonProperty("isRIOrUD")]
            public bool IsRIOrUD = false;
        }
    }
}
