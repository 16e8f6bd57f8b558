/*
 * Edits one address in an embedded web page and trades it with the page as JSON. The constructor
 * substitutes empty objects for a null address or null options, and adds 65 to the form height
 * when the country section is shown. On Load the form registers itself as the page's scripting
 * object and navigates to the address page. The page reads data through GetViewContent and
 * GetAddressOptions, and SetContent stores the edited address and sets DialogResult to OK;
 * CloseForm or a bare Escape sets Cancel.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.Address;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace OBVEVO.WebForms.AddressForm
{
    /// <summary>
    /// COM visibility is required before the form can be assigned as WebBrowser.ObjectForScripting.
    /// </summary>
    [ComVisible(true)]
    public class FormAddress : WebBrowserFormBase, IFormAddressExternal
    {
        public OBVEVO.Domain.Address.Address Address { get; set; }
        public AddressOptions AddressOption { get; set; }

        const int COUNTRY_SECTION_HEIGHT = 65;

        private IContainer components;

        private FormAddress()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the private constructor so the designer layout exists before
        /// FixFormSizeByOptions reads and grows Size.
        /// </summary>
        public FormAddress(OBVEVO.Domain.Address.Address address, AddressOptions addressOption = null) : this()
        {
            Address = address ?? new OBVEVO.Domain.Address.Address();
            AddressOption = addressOption ?? new AddressOptions();

            FixFormSizeByOptions();
        }

        private void FixFormSizeByOptions()
        {
            if (AddressOption.ShowCountrySection)
            {
                this.Size = new Size(this.Size.Width, this.Size.Height + COUNTRY_SECTION_HEIGHT);
            }
        }

        public String GetViewContent()
        {
            return JsonConvert.SerializeObject(Address);
        }

        public String GetAddressOptions()
        {
            return JsonConvert.SerializeObject(AddressOption);
        }

        /// <summary>
        /// Метод вызывается из браузера для сохранения контента
        /// </summary>
        /// <param name="jsonAddressContent"> Информация о полях адреса</param>
        public void SetContent(string jsonAddressContent)
        {
            // Replaces the whole Address object, so fields absent from the JSON take the new
            // object's defaults.
            this.Address = JsonConvert.DeserializeObject<OBVEVO.Domain.Address.Address>(jsonAddressContent);

            // Rebuilds AddressString from the parsed fields so it matches them.
            this.Address.AddressString = this.Address.ToReadblestring();

            DialogResult = DialogResult.OK;
        }

        public override void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
        }

        private void LoadStartPage()
        {
            // Set before Navigate so that script on the loaded page can call this form.
            WebBrowser.ObjectForScripting = this;

            WebBrowser.Navigate(PathHelper.AddressForm);

            SetContextMenuItemForInputElement();
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Only Escape with no modifier keys cancels; returning true marks the key as handled,
            // so the base class skips it.
            if (Control.ModifierKeys == Keys.None &&
                keyData == Keys.Escape)
            {
                DialogResult = DialogResult.Cancel;
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        private void FormAddress_Load(object sender, EventArgs e)
        {
            LoadStartPage();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FormAddress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(389, 339);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(405, 378);
            this.Name = "FormAddress";
            this.Text = "Адрес регистрации супруга";
            this.Load += new System.EventHandler(this.FormAddress_Load);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
