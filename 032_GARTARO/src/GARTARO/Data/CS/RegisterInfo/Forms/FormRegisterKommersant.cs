/*
 * Dialog that hosts an HTML page in a WebView2 container and hands itself over as the script
 * object. Through it the article list can be read or filtered, the form closed, and the
 * publication parameters for one mail item opened. GetDataByFilters stores both the filter
 * parameters and the resulting list, and a later OpenMassMediaPublicationForm call works with
 * those stored values. That call returns a request id at once and reports the outcome later
 * through the container's success or fail callback under the same id.
 */
using GARTARO.Data.CS.RegisterInfo.Contollers;
using GARTARO.Data.CS.RegisterInfo.Models.kommersant;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.Data.CS.RegisterInfo.Forms
{
    /// <summary>
    /// Форма "Массовая регистрация"
    /// </summary>
    [ComVisible(true)]
    public class FormRegisterKommersant : Form
    {
        
        private static readonly ILog log = LogManager.GetLogger(typeof(FormRegisterKommersant));

        const string _path = "kommersantRegister.index.html";

        Guid _userId;

        Guid _mailId;

        /// <summary>
        /// Starts as the list given to the constructor and is replaced on each filter call; GetData
        /// returns whatever is current.
        /// </summary>
        List<RegisterKommersantModel> _list;

        BackgroundWorker _bgwMassMediaPublication;

        /// <summary>
        /// Stays null until GetDataByFilters is called.
        /// </summary>
        ParamsModel _paramsModel;

        private IContainer components = null;

        private UCWebView2Container ucWebView2Container;

        /// <summary>
        /// Возвращает список статей
        /// </summary>
        public string GetData()
        {
            return JsonConvert.SerializeObject(_list);
        }

        /// <summary>
        /// Возвращает список статей по фильтрам
        /// </summary>
        public string GetDataByFilters(string props)
        {
            _paramsModel = JsonConvert.DeserializeObject<ParamsModel>(props);
            _list = RegisterKommersantController.GetByFiltersAndQuery(_paramsModel);
            return JsonConvert.SerializeObject(_list);
        }

        public void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
        }

        public string OpenMassMediaPublicationForm(string guidString)
        {
            // The parsed value goes straight into _mailId for the worker to read. A string that
            // does not parse returns an empty string and starts nothing.
            if (Guid.TryParse(guidString, out _mailId))
            {
                Guid id = Guid.NewGuid();
                _bgwMassMediaPublication = new BackgroundWorker();
                _bgwMassMediaPublication.DoWork += _bgwMassMediaPublication_DoWork;
                // The id returned to the caller is the same one handed to the worker, so the later
                // callback can be matched to this call.
                _bgwMassMediaPublication.RunWorkerAsync(id);
                return id.ToString();
            }
            return string.Empty;
        }

        private void _bgwMassMediaPublication_DoWork(object sender, DoWorkEventArgs e)
        {
            var id = (Guid)e.Argument;
            try
            {
                // The work is queued back onto the UI thread with BeginInvoke because it opens
                // forms. The worker thread only queues it, so the calling method has already
                // returned by the time it runs.
                this.BeginInvoke((MethodInvoker)delegate
                {
                    try
                    {
                        RegisterKommersantController.SetRegistrationProps(_paramsModel);

                        var model = RegisterKommersantController.OpenMassMediaForm(_mailId, _userId, _list, this, false);

                        // The opened form's result is sent back as JSON under the request id.
                        ucWebView2Container.InvokeExternalObjectSuccess(id, JsonConvert.SerializeObject(model));
                    }
                    catch (Exception uiEx)
                    {
                        log.Error("Произошла ошибка при попытке открыть форму Параметры массовой публикации", uiEx);
                        ucWebView2Container.InvokeExternalObjectFail(id, uiEx.Message);
                    }
                });
            }
            catch (Exception ex)
            {
                // Failures while queuing the work are also logged and reported as a failure for
                // the same id.
                this.BeginInvoke((MethodInvoker)delegate
                {
                    log.Error("Произошла ошибка при попытке открыть форму Параметры массовой публикации", ex);
                    ucWebView2Container.InvokeExternalObjectFail(id, ex.Message);
                });
            }
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public FormRegisterKommersant(Guid userId, List<RegisterKommersantModel> viewList)
        {
            _userId = userId;
            _list = viewList;

            InitializeComponent();
        }

        private void FormRegisterKommersant_Load(object sender, EventArgs e)
        {
            // Set before Navigate so the script object is in place when the page loads.
            ucWebView2Container.ObjectForScriptng = this;

            ucWebView2Container.Navigate(PathHelper.GetPath(_path));
            ResizeForm(); 
        }

        void ResizeForm()
        {
            // Same clamp as in the other register form: without an owner nothing changes,
            // otherwise width and height are cut to the owner's screen working area.
            if (Owner != null)
            {
                Rectangle workingArea = Screen.FromControl(Owner).WorkingArea;
                int height = Size.Height;
                int width = Size.Width;
                if (height > workingArea.Height)
                {
                    height = workingArea.Height;
                }
                if (width > workingArea.Width)
                {
                    width = workingArea.Width;
                }
                Size = new System.Drawing.Size(width, height);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ucWebView2Container = new UCWebView2Container();
            SuspendLayout();
            ucWebView2Container.Dock = DockStyle.Fill;
            ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            ucWebView2Container.IsAvailableConsoleMessages = true;
            ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            ucWebView2Container.Location = new Point(0, 0);
            ucWebView2Container.Name = "ucWebView2Container";
            ucWebView2Container.Size = new System.Drawing.Size(1101, 681);
            ucWebView2Container.TabIndex = 0;
            ucWebView2Container.UserAgent = "";
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(1101, 681);
            Controls.Add(ucWebView2Container);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormRegisterKommersant";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Регистрация объявлений из очередного номера газеты \"Коммерсантъ\"";
            Load += new EventHandler(FormRegisterKommersant_Load);
            ResumeLayout(false);
        }
    }
}
