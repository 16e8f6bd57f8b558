/*
 * Shows a web page inside a WebView2 container as a modal dialog for editing the declined forms of
 * a person's name. When the form loads, it registers itself as the page's scripting object and
 * then navigates to the page. The page then drives the dialog through the public methods: it reads
 * the current data as JSON, asks for default forms computed from the entered names, and either
 * saves or just closes. DeclensionInfo is the state shared between the caller and the page.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GARTARO.NameDeclension.Core;
using GARTARO.NameDeclension.Core.Interfaces;
using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using OBVEVO.WebForms.Helpers;

namespace GARTARO.NameDeclension.Forms.Forms
{
    /// <summary>
    /// COM visibility lets the form be handed to the page's script as its host object.
    /// </summary>
    [ComVisible(true)]
    public class FormNameDeclension : Form
    {
        private const String WEB_FORM_PATH = "declension.index.html";

        /// <summary>
        /// The getter replaces a null value with a new empty instance. Because of this, GetContent
        /// never serializes null, even after SaveData receives the JSON text null.
        /// </summary>
        public DeclensionFIOInfo DeclensionInfo { get => _declensionInfo ?? (_declensionInfo = new DeclensionFIOInfo()); set => _declensionInfo = value; }
        private DeclensionFIOInfo _declensionInfo = new DeclensionFIOInfo();
        public bool IsWomen { get; set; } = false;

        private GARTARO.WebView2Adapter.UCWebView2Container ucWV2Container;

        public FormNameDeclension()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Получить данные для отображения на форме
        /// </summary>
        public String GetContent()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(DeclensionInfo);
        }

        /// <summary>
        /// Получить склонение по умолчанию
        /// </summary>
        public String GetDefaultDeclension(String fioJSON)
        {
            IPersonDecliner<DeclensionFIOInfo, Padezh> personDecliner = DeclinerFactory.CreateForPerson();
            // The literal JSON null deserializes to null, and the page then gets null back instead
            // of a declension.
            DeclensionFIO declensionFIO = Newtonsoft.Json.JsonConvert.DeserializeObject<DeclensionFIO>(fioJSON);
            if (declensionFIO == null) return null;

            // The gender flag comes from the caller, which sets it before showing the dialog.
            DeclensionFIOInfo fio = personDecliner.GetDeclensionByName(declensionFIO.Lastname, declensionFIO.Firstname, declensionFIO.Middlename, IsWomen);
            return Newtonsoft.Json.JsonConvert.SerializeObject(fio);
        }

        public void SaveData(String dataJSON)
        {
            DeclensionInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<DeclensionFIOInfo>(dataJSON);
            // Setting DialogResult on a form shown with ShowDialog closes it and makes ShowDialog
            // return OK. CloseForm closes without setting it, so the caller does not see OK and
            // keeps its old data.
            DialogResult = DialogResult.OK;
        }

        public void CloseForm()
        {
            this.Close();
        }

        private void FormNameDeclension_Load(object sender, EventArgs e)
        {
            // The scripting object is assigned before navigation, so it is already in place when
            // the page starts loading.
            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(PathHelper.GetPath(WEB_FORM_PATH));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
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
            this.ucWV2Container.Size = new System.Drawing.Size(800, 450);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormNameDeclension
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(800, 450);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormNameDeclension";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FormNameDeclension";
            this.Load += new System.EventHandler(this.FormNameDeclension_Load);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
