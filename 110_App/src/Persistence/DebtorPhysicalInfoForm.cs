using Newtonsoft.Json;
using System;
using System.Windows.Forms;

using OBVEVO.Domain.FA;
using App.Resources;
using Bankruptcy.Core;

namespace Persistence
{
    /// <summary>
    /// Форма "Сведения о финансовом состоянии должника - физического лица". Класс
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtorPhysicalInfoForm : Form
    {
        #region Константы

        /// <summary>
        /// Html-файл
        /// </summary>
        private const String HtmlFile = "infoAboutFADebtorPhysical.index.html";
        /// <summary>
        /// Высота формы
        /// </summary>
        private const Int32 FormHeight = 625;

        #endregion
        /// <summary>
        /// Сведения о финансовом состоянии должника - физического лица
        /// </summary>
        private InfoAboutFADebtorPhysicalModel model;
        /// <summary>
        /// Параметры визуального представления
        /// </summary>
        public InfoFormState state = new InfoFormState();

        /// <summary>
        /// Конструктор
        /// </summary>
        private DebtorPhysicalInfoForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="model">Сведения о финансовом состоянии должника - физического лица</param>
        /// <param name="formState">Параметры визуального представления</param>
        public DebtorPhysicalInfoForm(InfoAboutFADebtorPhysicalModel model, InfoFormState formState = null)
            :this()
        {
            // The model is held as given, not copied; GetModel returns this same object until
            // LoadModel replaces it.
            this.model = model;

            // Without a state object the default one is kept and the designer height of 675 stays;
            // only a supplied state can trigger the shorter 625 height.
            if (formState != null)
            {
                state = formState;
                // When IsRIOrUD is true the designer height is kept, so this flag selects the
                // taller layout.
                if (!state.IsRIOrUD)
                {
                    // Runs in the constructor, before the form is shown, so the page loads into
                    // the already resized client area.
                    AdjustHeight();
                }
            }
        }

        /// <summary>
        /// Настройка параметров формы
        /// </summary>
        private void AdjustHeight()
        {
            // FormHeight is a logical height at 96 DPI and is scaled here by hand before being
            // applied.
            int height = FormHeight;

            using (var gr = this.CreateGraphics())
            {
                // DpiX is the horizontal resolution; the vertical scale is assumed to match it. At
                // 144 DPI the scale is 1.5, so 625 becomes 937.
                var scale = gr.DpiX / 96.0f;
                if (scale != 1.0f)
                {
                    // Необходимо скорректировать размер формы
                    height = (Int32)(height * scale);
                }
            }
            // Only the height changes; the width keeps the value set by InitializeComponent and by
            // DPI auto scaling.
            this.ClientSize = new System.Drawing.Size(this.ClientSize.Width, height);
        }

        #region Обработчики событий

        /// <summary>
        /// Обработчика инициализации формы.
        /// </summary>
        /// <param name="sender">Источник события.</param>
        /// <param name="e">Аргументы, характерные для события.</param>
        private void FormLoaded(object sender, EventArgs e)
        {
            // The page calls the public methods of this form through the scripting object, so it
            // must be set before navigation starts; the class is ComVisible for this reason.
            webView.ObjectForScriptng = this;
            // The page file is looked up next to the application base folder, not in the current
            // directory.
            webView.Navigate(AppPaths.CombineWithBase(HtmlFile));
        }

        #endregion

        #region Методы, поддерживающие взаимодействие с Web-представлением

        /// <summary>
        /// Запрос сведений о финансовом состоянии должника - физического лица 
        /// </summary>
        /// <returns>Сведения о финансовом состоянии должника - физического лица</returns>
        public string SerializeModel()
        {
            // Called from the page; a null model serializes as the JSON literal null.
            return JsonConvert.SerializeObject(GetModel());
        }

        /// <summary>
        /// Запрос параметров визуального представления
        /// </summary>
        /// <returns>Параметры визуального представления</returns>
        public string SerializeState()
        {
            // The page reads the state as a JSON object with the key isRIOrUD.
            return JsonConvert.SerializeObject(state);
        }

        /// <summary>
        /// ОК
        /// </summary>
        /// <param name="json">Сведения о финансовом состоянии должника - физического лица</param>
        public void LoadModel(string json)
        {
            // The page's JSON replaces the model completely; a null or invalid string throws here,
            // before DialogResult is set, so the dialog stays open.
            model = JsonConvert.DeserializeObject<InfoAboutFADebtorPhysicalModel>(json);
            // DialogResult is set before Close so that callers of ShowDialog see OK.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Отмена
        /// </summary>
        public void CancelForm()
        {
            // Setting DialogResult on a modal form closes it as well, so no Close call is needed
            // here.
            this.DialogResult = DialogResult.Cancel;
        }
        #endregion

        /// <summary>
        /// Сведения о финансовом состоянии должника - физического лица
        /// </summary>
        public InfoAboutFADebtorPhysicalModel GetModel() => model;

        #region Автогенерированный код
        /// <summary>
        /// Требуется переменная конструктора.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Web-представление
        /// </summary>
        private GARTARO.WebView2Adapter.UCWebView2Container webView;

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализация компонентов формы
        /// </summary>
        private void InitializeComponent()
        {
            this.webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // Web-представление
            // 
            this.webView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webView.IsAvailableBrowserWarnMessages = false;
            this.webView.IsAvailableConsoleMessages = true;
            this.webView.IsAvailableRuntimeErrorMessages = true;
            this.webView.IsWebBrowserContextMenuAvailable = false;
            this.webView.Location = new System.Drawing.Point(0, 0);
            this.webView.Name = StringTable.bib();
            this.webView.Size = new System.Drawing.Size(784, 451);
            this.webView.TabIndex = 0;
            this.webView.UserAgent = StringTable.ao();
            //
            // InfoAboutFADebtorPhysicalForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(850, 675);
            this.Controls.Add(this.webView);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.CYu();
            this.ShowInTaskbar = false;
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.CYV();
            this.Load += new System.EventHandler(this.FormLoaded);
            this.ResumeLayout(false);
        }
        #endregion

        #region Вложенные типы

        /// <summary>
        /// Параметры визуального представления
        /// </summary>
        public class InfoFormState
        {
            /// <summary>
            /// Признак, при котором высота формы не корректируется
            /// </summary>
            [JsonProperty("isRIOrUD")]
            public Boolean IsRIOrUD;
        }
        #endregion
    }
}
