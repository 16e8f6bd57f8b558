/*
 * Modal dialog that shows the address editing page in the inherited WebBrowser and exchanges one
 * address as JSON with that page's script. The page pulls its start data through GetViewContent
 * and the token through GetToken. On confirm it passes the edited JSON to OKCloseForm, which
 * stores it through the AddressModelString setter, sets DialogResult to OK and closes. The setter
 * keeps the raw string and the parsed AddressModel in step.
 */
using System;
using System.Drawing;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using log4net;
using OBVEVO.Common;
using OBVEVO.Domain.Address;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal;

namespace OBVEVO.WebForms

{
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ManagerAddressForm : WebBrowserFormBase, IExternalManagerAddressDialog
    {
        public ManagerAddressForm(string addressModel, string licenseId = "")
        {
            InitializeComponent();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            _serializer = new JavaScriptSerializer();
            AddressModelString = addressModel;
            LicenceId = licenseId;
            // Overrides the base constructor's suppression, so script errors on this page are
            // reported instead of hidden.
            WebBrowser.ScriptErrorsSuppressed = false;

            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;

            // Escape pressed inside the page closes the dialog without setting DialogResult.
            WebBrowser.PreviewKeyDown += KeyPressEvent;

            ClientSize = new Size(400, 436);
            WebBrowser.ObjectForScripting = this;
            VerticalScroll.Enabled = false;
            HorizontalScroll.Enabled = false;
            
            // The base constructor has already hooked Navigated to attach the context menu filter.
            // The call inside LoadStartPage runs before the page has loaded, and its
            // remove-then-add keeps the handler from being attached twice.
            LoadStartPage();
        }

        private void LoadStartPage()
        {
            WebBrowser.Navigate(PathHelper.AddressIndex);
            SetContextMenuItemForInputElement();
        }

        #region Methods
        private void InitializeComponent()
        {
            SuspendLayout();
            Name = "Адрес";
            ResumeLayout(false);
        }
        #endregion

        #region Members
        private static log4net.ILog _log = LogManager.GetLogger(typeof(ManagerAddressForm));

        private void KeyPressEvent(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyValue == (int)Keys.Escape)
            {
                Close();
            }
        }
        #endregion

        #region Content
        /// <summary>
        /// Модель адреса
        /// </summary>
        public AddressModel AddressModel { get; set; }
        private string _addressModelString;
        public string AddressModelString {
            get { return _addressModelString; }
            set
            {
                try
                {
                    var model = Newtonsoft.Json.JsonConvert.DeserializeObject<AddressModel>(value);
                    // The string and model are assigned only after deserialization succeeds, so a
                    // bad string leaves the previous string and model in place.
                    _addressModelString = value;
                    AddressModel = model;
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при конвертации адреса", ex);
                    Alert.Error("Произошла ошибка при конвертации адреса", ex);
                }
            }
        }

        private readonly JavaScriptSerializer _serializer;
        public string LicenceId { get; set; }
        /// <summary>
        /// Возвращает имя формы
        /// </summary>
        public override string GetFormName()
        {
            return "addressDialog";
        }
        /// <summary>
        /// Возвращает вид
        /// </summary>
        public string GetViewName()
        {
            return "SAddress";
        }
        /// <summary>
        /// Возвращает параметры отображения, включая сериализованные модели
        /// </summary>
        public string GetViewContent()
        {
            var model = new System.Collections.Generic.Dictionary<string, object>();
            // With no address yet, an empty AddressModel is serialized and stored through the
            // setter, which also sets AddressModel.
            if (string.IsNullOrEmpty(AddressModelString))
            {
                AddressModelString = _serializer.Serialize(new AddressModel());
            }
            // Deserializing to an object graph makes data nest as a JSON object, giving
            // {"data":{...},"isModelWithId":true,"isTextareaMode":false} rather than a quoted
            // string.
            var data = _serializer.DeserializeObject(AddressModelString); ;
            model.Add("data", data);
            model.Add("isModelWithId", true);
            model.Add("isTextareaMode", false);

            return _serializer.Serialize(model);
        }
        #endregion


        #region External

        /// <summary>Подтверждение закрытия формы - успешный ввод данных</summary>
        /// <param name="addressModel">Модель адреса</param>
        public void OKCloseForm(string addressModel)
        {
            // This goes through the setter. If the page's JSON fails to parse, an error is shown,
            // yet the dialog still closes with OK and keeps the previous model.
            AddressModelString = addressModel;
            DialogResult = DialogResult.OK;
            Close();
        }
        /// <summary>
        /// Закрыватие формы без выбора и ввода данных
        /// </summary>
        public override void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Получить токен
        /// </summary>
        public override string GetToken()
        {
            // Empty unless a licence id was passed to the constructor.
            return this.LicenceId;
        }
        #endregion



    }
}
