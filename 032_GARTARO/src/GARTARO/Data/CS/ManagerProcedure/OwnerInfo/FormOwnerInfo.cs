/*
 * Dialog that hosts a web page for editing registry-holder details and exchanges them with the
 * page as JSON. The page reads the current data through GetContent and returns edits through Save.
 * Save records a statistic, replaces RegistryOwner and sets DialogResult to OK. Pressing Escape in
 * the browser sets Cancel and closes the form without touching RegistryOwner. The caller reads
 * RegistryOwner after the dialog closes.
 */
using OBVEVO.Domain.Procedures;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Interfaces;
using OBVEVO.WebForms.Helpers;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Interop.Datamart;

namespace GARTARO.Data.CS.ManagerProcedure.OwnerInfo
{
    [ComVisible(true)]
    public class FormOwnerInfo : WebBrowserFormBase, IRegistryOwnerExternal
    {
        /// <summary>
        /// Starts as an empty instance so GetContent has an object to serialize when the
        /// constructor gets no argument.
        /// </summary>
        public RegistryOwner RegistryOwner { get; private set; } = new RegistryOwner();
        private IContainer components;

        public FormOwnerInfo(RegistryOwner registryOwner = null)
        {
            InitializeComponent();
            if (registryOwner != null)
            {
                RegistryOwner = registryOwner;
            }
            // Navigation starts only after RegistryOwner is assigned, so the page receives the
            // caller's data.
            WebBrowser.Navigate(PathHelper.RegistryOwner);
            this.WebBrowser.PreviewKeyDown += OnPreviewKeyDown;
        }

        private void OnPreviewKeyDown(object sender, System.Windows.Forms.PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Escape)
            {
                DialogResult = System.Windows.Forms.DialogResult.Cancel;
                CloseForm();
            }
        }

        public string GetContent()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(RegistryOwner);
        }

        public void Save(string contentJson)
        {
            DMStatisticSender.Instance.SendStatistic(
                string.Empty,
                string.Empty,
                string.Empty,
                DMStatisticSections.SectionOwnerPageMp);
            // The whole object is replaced by the page's JSON; fields missing from it take default
            // values rather than keeping earlier ones.
            RegistryOwner = Newtonsoft.Json.JsonConvert.DeserializeObject<RegistryOwner>(contentJson);
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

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
            this.SuspendLayout();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.ClientSize = new System.Drawing.Size(834, 441);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FormOwnerInfo";
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Text = "Сведения о реестродержателе";
            this.Location = new System.Drawing.Point(0, 0);
            this.ResumeLayout(false);
        }
    }
}
