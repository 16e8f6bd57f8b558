/*
 * Shows an address-editing dialog inside a web browser control and exchanges the address as JSON
 * with the page's script, using this form as the page's scripting object. The constructor stores
 * the incoming JSON and then navigates to the address page. The page calls GetViewContent to load
 * the data, then OKCloseForm or CloseForm to finish. The AddressModelString setter keeps the raw
 * string and the parsed model in step.
 */
using OBVEVO.Common;
using OBVEVO.Model.Base;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using log4net;

namespace OBVEVO.WebForms
{
    /// <summary>
    /// Форма адреса
    /// </summary>
    [ComVisible(true)]
    public class AddressForm : WebBrowserFormBase, IExternalAddressDialog
    {
        /// <summary>
        /// Created in the constructor before AddressModelString is first assigned, because the
        /// setter deserializes with it.
        /// </summary>
        private readonly JavaScriptSerializer JSSerializer;
        private AddressModel _addressModel;

        /// <summary>
        /// Адрес
        /// </summary>
        public AddressModel AddressModel
        {
            get { return _addressModel; }
            set { _addressModel = value; }
        }

        public string AddressModelString
        {
            get { return addressModelString; }
            set
            {
                try
                {
                    // Parsing happens before either field is assigned, so invalid JSON leaves both
                    // the string and the model unchanged; the error is logged and shown instead of
                    // being thrown.
                    var addressModel = JSSerializer.Deserialize<AddressModel>(value);
                    addressModelString = value;
                    AddressModel = addressModel;
                }
                catch (Exception ex)
                {
                    Logger.Error("Произошла ошибка при конвертации адреса", ex);
                    Alert.Error("Произошла ошибка при конвертации адреса", ex);
                }
            }
        }

        private string addressModelString;

        public string LicenceId
        {
            get { return licenceId; }
            set { licenceId = value; }
        }
        private string licenceId;

        public override string GetFormName()
        {
            return "addressDialog";
        }

        public string GetViewName()
        {
            return "SAddress";
        }

        public string GetViewContent()
        {
            var result = new Dictionary<string, object>();

            // When no address was given (null or empty), an empty AddressModel is serialized and
            // stored through the setter, so the page always receives an object.
            if (string.IsNullOrEmpty(AddressModelString))
            {
                AddressModelString = JSSerializer.Serialize(new AddressModel());
            }

            // DeserializeObject returns generic objects, so the address is nested as JSON in the
            // result instead of appearing as a quoted string.
            var data = JSSerializer.DeserializeObject(AddressModelString);
            result.Add("data", data);
            result.Add("isModelWithId", true);
            result.Add("isTextareaMode", false);

            return JSSerializer.Serialize(result);
        }

        /// <summary>
        /// Called from page script on confirm; if the JSON fails to parse, the dialog still closes
        /// with OK and the previous model.
        /// </summary>
        public void OKCloseForm(string addressModel)
        {
            AddressModelString = addressModel;
            DialogResult = DialogResult.OK;
            Close();
        }

        public override void  CloseForm()
        {
           DialogResult = DialogResult.Cancel;
           Close();
        }

 

        public AddressForm(string addressModel, string licenseId = "")
        {
            InitializeComponent();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;

            // Must come before the assignment below; otherwise deserialization in the setter fails
            // and is reported as a conversion error.
            JSSerializer = new JavaScriptSerializer();
            AddressModelString = addressModel;
            LicenceId = licenseId;
            WebBrowser.ScriptErrorsSuppressed = false;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            
            WebBrowser.PreviewKeyDown += new PreviewKeyDownEventHandler(AddressForm_PreviewKeyDown);
            this.ClientSize = new Size(400, 436);
            
            
            // Gives page script access to this ComVisible form's public methods.
            WebBrowser.ObjectForScripting = this;
            this.VerticalScroll.Enabled = false;
        
            this.HorizontalScroll.Enabled = false; 
            // Navigation comes last, after the model and scripting object are set, so the loaded
            // page can query its content.
            InitForm();
        }

        private void InitForm()
        {
            WebBrowser.Navigate(PathHelper.AddressIndex);
            SetContextMenuItemForInputElement();
        }
       private void InitializeComponent()
        {
            this.SuspendLayout();
            this.Name = "Адрес";
            this.ResumeLayout(false);
        }



        void AddressForm_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            // Key value 27 is Escape, which closes the form without setting DialogResult.
            if (e.KeyValue == 27)
            {
                this.Close();
            }
        }

        private static ILog Logger = LogManager.GetLogger(typeof(AddressForm));

        /// <summary>
        /// Supplies the licence id as the token, an empty string when none was passed.
        /// </summary>
        public override string GetToken()
        {
            return LicenceId;
        }
    }
}
