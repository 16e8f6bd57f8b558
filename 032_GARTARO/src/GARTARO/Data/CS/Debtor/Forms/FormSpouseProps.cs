/*
 * Hosts a web page inside a fixed-size dialog where the user edits a spouse record, and exposes
 * this form's public methods to that page as its scripting object. The constructor uses the given
 * spouse or creates one, takes a statistics sink and a document-scan controller from the bridge,
 * registers the form with the browser and navigates to the page. Methods that open dialogs or
 * touch files return a fresh GUID string at once. They run their work on a background task that
 * marshals UI calls back through Invoke, and report the outcome to the page as
 * window.externalObj.success or fail with that GUID. Save stores the page's JSON as the new Spouse
 * and raises a flag so that closing keeps the controller's changes; any other close cancels them.
 */
using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.Text;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.FileStore.Core.Controllers;
using GARTARO.Data.CS.PassportDocument.Controller;
using OBVEVO.Common;
using OBVEVO.Domain.DebtorFamily;
using System.Drawing;
using GARTARO.WebView2Adapter;
using log4net;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors;
using OBVEVO.WebForms.Helpers;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.Search;
using OBVEVO.Domain.Address;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument;
using OBVEVO.Domain.Interfaces;
using OBVEVO.WebForms.AddressForm;
using GARTARO.Data.CS.PassportDocument.Forms;

namespace GARTARO.Data.CS.Debtor.Forms
{
    /// <summary>
    /// The class is COM-visible, and the constructor hands this instance to the web view as the
    /// object the page reaches under the name "external".
    /// </summary>
    [ComVisible(true)]
    public class FormSpouseProps : Form, IExternalSpouseProps, IExternalPassportProps
    {
        #region Private Fields

        private ILog log = LogManager.GetLogger(typeof(FormSpouseProps));
        private readonly IDataMartStatistic _dataMartStatistic;
        /// <summary>
        /// Holds the search settings the page reads through GetSearchOptions; its Token is read
        /// once, when GetSubdivisionByQuery first creates the passport controller.
        /// </summary>
        private SearchSettings _subdivisions = new SearchSettings();
        /// <summary>
        /// Set only by Save, just before Close, so that FormSpouseProps_FormClosing can tell a
        /// saved close from a cancelled one.
        /// </summary>
        private bool _isModalWinodowClosedDueToSuccessfulSaving;
        /// <summary>
        /// Created from the bridge only outside design mode; the closing handler, Dispose and every
        /// document method use it.
        /// </summary>
        private SpouseDocScanController _spouseController;
        /// <summary>
        /// Created lazily on the first subdivision search, so a Token assigned to
        /// SearchSubdivisionsSettings after that first search is not picked up.
        /// </summary>
        public PassportDocumentController _passportController;

        private IContainer components = null;
        private UCWebView2Container WebBrowser;

        #endregion //Private Fields

        #region Public Properties

        public SearchSettings SearchSubdivisionsSettings
        {
            get => _subdivisions;
            set => _subdivisions = value;
        }

        /// <summary>
        /// The record being edited; Save replaces it with a new object built from the page's JSON.
        /// </summary>
        public Spouse Spouse { get; private set; }

        #endregion //Public Properties

        #region Constructors

        public FormSpouseProps(Spouse spouseInfo, ISpousePropsBridge bridge)
        {
            // Must run first, because the steps below use WebBrowser, which is created here.
            InitializeComponent();

            if (spouseInfo == null)
            {
                // A null spouseInfo means a new record, so it gets a fresh GUID string as its ID.
                Spouse = new Spouse
                {
                    ID = Guid.NewGuid().ToString()
                };
            }
            else
            {
                Spouse = spouseInfo;
            }

            if (!DesignMode)
            {
                // The bridge is required only at run time; in the designer it may be null and no
                // page is loaded.
                if (bridge is null)
                {
                    throw new ArgumentNullException(nameof(bridge));
                }

                _dataMartStatistic = bridge.GetDatamartStatisticsBridge();
                _spouseController = bridge.GetSpouseDocScanController(Spouse);

                // Registered before Navigate, so the form is already the scripting object when the
                // page is requested.
                this.WebBrowser.ObjectForScriptng = this;

                // Wrapping the resolved path in a Uri gives the URI string that Navigate receives.
                var url = new Uri(PathHelper.GetPath("spouseProps.index.html")).ToString();
                this.WebBrowser.Navigate(url);
            }
        }

        #endregion //Constructors

        #region Public Methods

        /// <summary>
        /// Maps the page's SpouseAddress JSON onto an Address (Region to Subject, AAddress to
        /// Street, RegionCode to its text or empty) and edits it in FormAddress. If the dialog is
        /// cancelled, the input is sent back re-serialized and unchanged; on OK the edited fields
        /// are copied back first. JSON that fails to deserialize ends in fail for this id.
        /// </summary>
        public string EditAddress(string addressJSON)
        {
            Guid id = Guid.NewGuid();

            Task.Run(() =>
            {
                var subdivisionAddress = JsonConvert.DeserializeObject<SpouseAddress>(addressJSON);

                Address address = new Address
                {
                    PostIndex = subdivisionAddress.PostIndex,
                    Subject = subdivisionAddress.Region,
                    City = subdivisionAddress.City,
                    Street = subdivisionAddress.AAddress,
                    RegionCode = subdivisionAddress.RegionCode.HasValue ? subdivisionAddress.RegionCode.Value.ToString() : string.Empty
                };

                // Invoke blocks the background task until the modal dialog closes, so the
                // serialization below sees the edited values.
                this.Invoke(new Action(() =>
                {
                    var fm = new FormAddress(address, null);

                    if (fm.ShowDialog(this) == DialogResult.OK)
                    {
                        subdivisionAddress.PostIndex = fm.Address.PostIndex;
                        subdivisionAddress.Region = fm.Address.Subject;
                        subdivisionAddress.City = fm.Address.City;
                        subdivisionAddress.AAddress = fm.Address.Street;

                        // A region code of "77" is stored as 77, while an empty or non-numeric
                        // code such as "" clears RegionCode to null.
                        if (int.TryParse(fm.Address.RegionCode, out int regionCode))
                        {
                            subdivisionAddress.RegionCode = regionCode;
                        }
                        else
                        {
                            subdivisionAddress.RegionCode = null;
                        }
                    }
                }));

                return JsonConvert.SerializeObject(subdivisionAddress);
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Произошла ошибка при открытии формы адреса."));

            return id.ToString();
        }

        /// <summary>
        /// Gives the page the current Spouse as JSON to fill its fields.
        /// </summary>
        public string GetViewContent()
        {
            return JsonConvert.SerializeObject(Spouse);
        }

        public void Save(string spouseInfoJSON)
        {
            Spouse = JsonConvert.DeserializeObject<Spouse>(spouseInfoJSON);
            // DialogResult OK tells the caller of ShowDialog that Spouse holds saved data; the
            // flag must be set before Close, because FormClosing reads it.
            DialogResult = DialogResult.OK;
            _isModalWinodowClosedDueToSuccessfulSaving = true;
            Close();
        }

        private void FormSpouseProps_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Every close that did not come from Save counts as a cancel: CloseForm, Escape and
            // the window's close button.
            if (!_isModalWinodowClosedDueToSuccessfulSaving)
            {
                _spouseController.CancelChanges();
            }
        }

        private void FormSpouseProps_Load(object sender, EventArgs e)
        {
            // Subscribed at Load, so Escape pressed while the web view has focus closes the form.
            WebBrowser.PreviewKeyDown += WebBrowser_PreviewKeyDown;
        }

        /// <summary>
        /// Runs synchronously and returns the search result serialized as JSON; code is optional
        /// and is passed on as given.
        /// </summary>
        public string GetSubdivisionByQuery(string query, string code = null)
        {
            if (_passportController == null)
            {
                _passportController = new PassportDocumentController(SearchSubdivisionsSettings.Token);
            }

            return JsonConvert.SerializeObject(_passportController.FindSubdivisionsByQuery(query, code));
        }

        public void CloseForm()
        {
            // Cancel result; because the save flag is still false, the closing handler cancels the
            // controller's changes.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// The user's yes/no choice reaches the page as a boolean through success for the returned
        /// id.
        /// </summary>
        public string ShowYesNo(string messageText)
        {
            Guid id = Guid.NewGuid();

            Task.Run(() =>
            {
                return (bool)this.Invoke(new Func<bool>(() =>
                {
                    return Alert.YesNo(this, messageText);
                }));
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Произошла ошибка при выводе всплывающего окна с подтверждением дальнейших действий."));

            return id.ToString();
        }

        public string ShowWarning(string messageText)
        {
            Guid id = Guid.NewGuid();

            Task.Run(() =>
            {
                this.Invoke(new Action(() =>
                {
                    Alert.Warning(this, messageText);
                }));

                // Returns "true" only after the warning box has been closed by the user.
                return "true";
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Произошла ошибка при выводе всплывающего окна с предупреждением."));

            return id.ToString();
        }

        public string GetSearchOptions()
        {
            return JsonConvert.SerializeObject(SearchSubdivisionsSettings);
        }

        private void FormSpouseProps_KeyDown(object sender, KeyEventArgs e)
        {
            // Closes without setting DialogResult; the closing handler still cancels the
            // controller's changes.
            if (e.KeyCode == Keys.Escape)
            {
                this.Close();
            }
        }

        private void WebBrowser_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // Unsubscribes before closing, so this handler calls Close at most once per
                // subscription.
                WebBrowser.PreviewKeyDown -= WebBrowser_PreviewKeyDown;
                Close();
            }
        }

        public void DoSendStatistic(string json)
        {
            _dataMartStatistic.DoSendStatistic(json);
        }

        /// <summary>
        /// The chosen path is UTF-8 encoded and then Base64 encoded before it goes to the page, so
        /// "ab" becomes "YWI=". No selection yields an empty string.
        /// </summary>
        public string SelectDocument()
        {
            var id = Guid.NewGuid();

            Task.Run(() =>
            {
                var result = this.Invoke(new Func<string>(() =>
                {
                    string selecterPath = _spouseController.SelectDocument(this);

                    if (!string.IsNullOrEmpty(selecterPath))
                    {
                        return Convert.ToBase64String(Encoding.UTF8.GetBytes(selecterPath));
                    }

                    return null;
                }));

                return result is null ? string.Empty : result.ToString();
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Ошибка при выборе скана документа супруга, для добавления в файловое хранилище."));

            return id.ToString();
        }

        public string CanAddDocument(string selectedPathBase64, string docType)
        {
            var id = Guid.NewGuid();

            Task.Run(() =>
            {
                string selecterPath = null;

                // Decodes the Base64 path produced by SelectDocument; an empty argument passes a
                // null path to the controller.
                if (!string.IsNullOrEmpty(selectedPathBase64))
                {
                    selecterPath = Encoding.UTF8.GetString(Convert.FromBase64String(selectedPathBase64));
                }

                var result = this.Invoke(new Func<bool>(() =>
                {
                    return _spouseController.CanAddDocument(selecterPath, docType, this);
                }));

                // Invoke returns object, so the boxed bool is unboxed here, and a null result
                // counts as false.
                return result is null ? false : (bool)result;
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Ошибка при проверке возможности добавления скана документа супруга в файловое хранилище."));

            return id.ToString();
        }

        public string AddDocument(string selectedPathBase64, string docType)
        {
            var id = Guid.NewGuid();

            Task.Run(() =>
            {
                string selecterPath = null;

                if (!string.IsNullOrEmpty(selectedPathBase64))
                {
                    selecterPath = Encoding.UTF8.GetString(Convert.FromBase64String(selectedPathBase64));
                }

                var result = this.Invoke(new Func<string>(() =>
                {
                    return _spouseController.AddDocument(selecterPath, docType, this);
                }));

                return result is null ? string.Empty : result.ToString();
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Ошибка при добавлении скана документа супруга в файловое хранилище."));

            return id.ToString();
        }

        public string CanDeleteDocument(string filename, string docType)
        {
            var id = Guid.NewGuid();

            Task.Run(() =>
            {
                // With no file name there is nothing to check, so deletion is reported as allowed
                // without asking the controller.
                if (!string.IsNullOrEmpty(filename))
                {
                    var result = this.Invoke(new Func<bool>(() =>
                    {
                        return _spouseController.CanDeleteDocument(filename, docType, this);
                    }));

                    return result is null ? false : (bool)result;
                }

                return true;
            }).ContinueWith(t => this.ReturnCachedResult(id, t, "Ошибка при проверке возможности удалении скана документа супруга из файлового хранилища."));

            return id.ToString();
        }

        public string DeleteDocument(string docType)
        {
            var id = Guid.NewGuid();

            Task.Run(() =>
            {
                var result = this.Invoke(new Func<bool>(() =>
                {
                    return _spouseController.DeleteDocument(docType, this);
                }));

                return result is null ? false : (bool)result;
            }).ContinueWith(t => this.ReturnCachedResult(id, t, $"Ошибка при удалении скана документа супруга из файлового хранилища."));

            return id.ToString();
        }

        /// <summary>
        /// Fire-and-forget: the page gets no id or result, and an exception thrown in the task is
        /// not reported.
        /// </summary>
        public void OpenDocument(string docFileName)
        {
            Task.Run(() =>
            {
                this.Invoke(new Action(() =>
                {
                    _spouseController.OpenDocument(docFileName, this);
                }));
            });
        }

        public string GetPassportScanLinkSettings()
        {
            // Tells the page to hide the passport scan link, so its text is left empty.
            var settings = new ScanLinkSettings
            {
                ShowLink = false,
                LinkText = string.Empty
            };

            return JsonConvert.SerializeObject(settings);
        }

        #endregion //Public Methods

        #region Private Methods

        private void ReturnCachedResult<T>(Guid g, Task<T> task, string errorMsg = null)
        {
            this.ReturnCachedResult<T>(g.ToString(), task, errorMsg);
        }

        /// <summary>
        /// Runs as the task's continuation, off the UI thread. A faulted task shows an error
        /// window, logs the error and calls fail with the inner exception's message, even when
        /// errorMsg was supplied for the window and the log. A task that completed calls success
        /// with its Result.
        /// </summary>
        private void ReturnCachedResult<T>(string g, Task<T> task, string errorMsg = null)
        {
            if (task.IsFaulted)
            {
                if (string.IsNullOrEmpty(errorMsg))
                {
                    errorMsg = task.Exception.InnerException.Message;
                }

                this.ShowErrorWindow(errorMsg, task.Exception.InnerException);
                log.Error(errorMsg, task.Exception.InnerException);
                this.CallJSMethod("window.externalObj.fail", g, task.Exception.InnerException.Message);
            }
            else
            {
                this.CallJSMethod("window.externalObj.success", g, task.Result);
            }
        }

        private void ShowErrorWindow(string msg, Exception ex)
        {
            // Alert needs the UI thread, and this runs from a continuation thread.
            this.Invoke((Action)(() =>
            {
                Alert.Error(this, msg, ex);
            }));
        }

        private void CallJSMethod(string methodName, params object[] val)
        {
            // Results that arrive after the form or the browser is closed or disposed are dropped
            // silently.
            if (this.IsDisposed || this.Disposing || !this.IsHandleCreated)
            {
                return;
            }

            if (!WebBrowser.IsHandleCreated || WebBrowser.IsDisposed)
            {
                return;
            }

            var javascriptCode = JavascriptCodeHelper.GetJavascriptCode(methodName, val);

            // The Action<string> type selects the one-argument overload, which then runs
            // InvokeScript on the UI thread.
            Action<string> call = CallJSMethod;
            this.Invoke(call, javascriptCode);
        }

        private void CallJSMethod(string javascriptCode)
        {
            WebBrowser.InvokeScript(javascriptCode);
        }

        #endregion //Private Methods

        #region Component Designer

        protected override void Dispose(bool disposing)
        {
            // The controller is disposed whatever the value of disposing, and before the designer
            // components.
            if (_spouseController != null)
            {
                _spouseController.Dispose();
            }

            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.WebBrowser = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // WebBrowser
            // 
            this.WebBrowser.Dock = DockStyle.Fill;
            this.WebBrowser.IsAvailableBrowserWarnMessages = false;
            this.WebBrowser.IsAvailableConsoleMessages = true;
            this.WebBrowser.IsAvailableRuntimeErrorMessages = true;
            this.WebBrowser.IsBuiltInErrorPageEnabled = false;
            this.WebBrowser.IsWebBrowserContextMenuAvailable = false;
            this.WebBrowser.Location = new Point(0, 0);
            this.WebBrowser.Name = "WebBrowser";
            this.WebBrowser.ObjectForScriptingName = "external";
            this.WebBrowser.Size = new Size(815, 492);
            this.WebBrowser.TabIndex = 0;
            this.WebBrowser.UserAgent = "";
            // 
            // FormSpouseProps
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(815, 492);
            this.Controls.Add(this.WebBrowser);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSpouseProps";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Ввод данных супруга";
            this.FormClosing += new FormClosingEventHandler(this.FormSpouseProps_FormClosing);
            this.Load += new EventHandler(this.FormSpouseProps_Load);
            this.KeyDown += new KeyEventHandler(this.FormSpouseProps_KeyDown);
            this.ResumeLayout(false);
        }

        #endregion //Component Designer
    }
}
