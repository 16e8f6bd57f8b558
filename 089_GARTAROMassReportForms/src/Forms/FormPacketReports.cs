/*
 * Dialog for batch saving of reports: a local HTML page in WebView2 reaches this form as
 * "external", reads content and filtered report lists as JSON synchronously, and asks for a save.
 * SaveReportPacket saves on a pool thread while AllowFormActions keeps the form disabled. Its
 * continuation reports window.externalObj.success or fail by task id through InvokeScript, then
 * shows warnings or opens the reports folder. The page can also drive a progress window through
 * the controller, and that window must be closed to re-enable the form. On Load the window is
 * first shrunk and moved to fit the primary screen's working area.
 */
using GARTARO.WebView2Adapter;
using GARTARO.MassReport.Interfaces;
using GARTARO.MassReport.Interfaces.PacketReports;
using Newtonsoft.Json;
using OBVEVO.Domain.MassReport.PacketReport;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using Interop.Instruction;

namespace GARTARO.MassReport.Forms.Forms
{
    /// <summary>
    /// Форма для открытия и использования сборника отчетов
    /// </summary>
    [ComVisible(true)]
    public class FormPacketReports : Form, IPacketReportsExternal
    {
        private const string WEB_PATH = "packetReports.index.html";

        /// <summary>
        /// Set once in the constructor; every page call goes through it.
        /// </summary>
        private IPacketReportsController _controllerProvider;

        private const string PROGRESS_FORM_TITLE = "Протокол выполнения выбранной операции";
        private const string PROGRESS_FORM_START_TEXT = "Определение списка необходимых действий";

        private UCWebView2Container ucWebContainer;
        private System.ComponentModel.IContainer components = null;

        public FormPacketReports(IPacketReportsController controllerProvider)
        {
            // The layout is built before the controller is stored; nothing in InitializeComponent
            // uses the controller.
            InitializeComponent();
            this._controllerProvider = controllerProvider;
        }

        #region События на стороне JS

        /// <summary>
        /// Получить весь контент для данной формы.
        /// </summary>
        public string GetContent()
        {
            // Runs on the caller's thread and returns the controller's content serialized as JSON.
            var dataContent = _controllerProvider.GetContent();
            return JsonConvert.SerializeObject(dataContent);
        }

        /// <summary>
        /// Выполняет методы фильтрации полученного списка отчётов.
        /// </summary>
        /// <param name="filtersJson">JSON-объект, содержащий фильтры.</param>
        /// <returns>Список отчётов, отобранных на основании указанных фильтров.</returns>
        public string GetFilteredReportList(string filtersJson)
        {
            // The filter JSON is bound to PacketReportFiltering; properties absent from it keep
            // their defaults.
            var jsonReportList = JsonConvert.DeserializeObject<PacketReportFiltering>(filtersJson);
            var filtered = _controllerProvider.GetFilteredList(jsonReportList);
            return JsonConvert.SerializeObject(filtered);
        }

        /// <summary>
        /// Закрытие формы.
        /// </summary>
        public void CloseForm()
        {
            // No path in this form sets OK, so the caller that showed the dialog always sees
            // Cancel.
            DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Сохранить пакет отчетов.
        /// </summary>
        /// <param name="jsonReportList">Список отчетов в формате JSON.</param>
        public string SaveReportPacket(string jsonReportList)
        {
            AllowFormActions(false);
            // The same reportList instance is used by the save and, afterwards, by
            // GetMessageForReportsWithoutFileInFS.
            var reportList = JsonConvert.DeserializeObject<List<PacketReport>>(jsonReportList);
            var task = Task.Run(() => _controllerProvider.SaveReportPacket(reportList));
            task.ContinueWith(t =>
            {
                AllowFormActions(true);
                if (!t.IsFaulted)
                {
                    // On success the page is told first; the warning for reports lacking a file
                    // and the folder opening follow on this pool thread, with this form as the
                    // warning's owner.
                    InvokeScript("window.externalObj.success", task.Id.ToString());
                    var msg = _controllerProvider.GetMessageForReportsWithoutFileInFS(reportList);
                    if (!string.IsNullOrEmpty(msg))
                        _controllerProvider.ShowWarning(msg, this);

                    _controllerProvider.OpenReportsFolder();
                }
                   
                else
                {
                    // The fail call carries no message, so the inner exception's message is shown
                    // through ShowWarning instead. That method's own AllowFormActions(false) is
                    // posted after the (true) above, so the form stays disabled until the
                    // controller's warning call returns.
                    InvokeScript("window.externalObj.fail", task.Id.ToString());
                    ShowWarning(t.Exception.InnerException.Message);
                }
            });
            return task.Id.ToString();
        }

        /// <summary>
        /// Disables the form for the length of the controller's warning call and re-enables it
        /// whatever the outcome; the returned task id is never reported to the page.
        /// </summary>
        public string ShowWarning(string message)
        {
            AllowFormActions(false);
            var task = Task.Run(() =>
            {
                // Here the warning's owner is the form's Owner rather than this form, and the call
                // runs on a pool thread.
                _controllerProvider.ShowWarning(message, Owner);
            });
            task.ContinueWith(t =>
            {
                AllowFormActions(true);
            });

            return task.Id.ToString();
        }

        #endregion

        #region Методы
        public void OpenPacketReportsInstruction()
        {
            Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.PacketReports));
        }

        /// <summary>
        /// Опеределяет метод для отправки статистики в Датамарт.
        /// </summary>
        public void SendStatisticToDatamart(int markNumber)
        {
            // Negative marks are ignored; zero and above go to the controller.
            if (markNumber < 0)
                return;

            _controllerProvider.SendStatisticToDatamart(markNumber);
        }
        
        public void ProgressFormStart()
        {
            // The form is disabled only after the progress window is started and stays disabled
            // until ProgressFormClose, so every start needs a matching close.
            _controllerProvider.ProgressFormStart(PROGRESS_FORM_TITLE, PROGRESS_FORM_START_TEXT, this, false, true);
            AllowFormActions(false);
        }

        public void ProgressFormClose()
        {
            _controllerProvider.ProgressFormClose();
            AllowFormActions(true);
        }

        public void ProgressFormShowMessage(string text)
        {
            // Leaves the form's state unchanged and only forwards text to the window opened by
            // ProgressFormStart.
            _controllerProvider.ProgressFormShowMessage(text);
        }
        #endregion
        #region Работа с WEB-формой

        /// <summary>
        /// Подгоняет размеры формы по текущему отображению при масштабировании Windows.
        /// </summary>
        private void FixWindowSizeByScale()
        {
            // Without a primary screen, size and position are left unchanged.
            if (Screen.PrimaryScreen == null)
                return;

            Rectangle workingArea = Screen.PrimaryScreen.WorkingArea;
          

            if (this.Height > workingArea.Height)
            {
                int newHeight = workingArea.Height;
                // MinimumSize is lowered first because WinForms will not set Height below it. For
                // example, with Height 980, MinimumSize.Height 900 and a working area 728 high,
                // MinimumSize.Height becomes 728 and then Height becomes 728.
                if (this.MinimumSize.Height > newHeight)
                {
                    this.MinimumSize = new Size(this.MinimumSize.Width, newHeight);
                }
                this.Height = newHeight;
            }

            if (this.Width > workingArea.Width)
            {
                // Width follows the same rule against the working area's width.
                int newWidth = workingArea.Width;
                if (this.MinimumSize.Width > newWidth)
                {
                    this.MinimumSize = new Size(newWidth, this.MinimumSize.Height);
                }
                this.Width = newWidth;
            }

            // установка позиции окна с учетом нового размера
            if (this.Left < workingArea.Left) this.Left = workingArea.Left;
            if (this.Top < workingArea.Top) this.Top = workingArea.Top;
            // Right and Bottom are checked after Left and Top; since the size now fits, this keeps
            // the window inside the area. For example, Bottom 800 against an area bottom of 728
            // with Height 700 sets Top to 28.
            if (this.Right > workingArea.Right) this.Left = workingArea.Right - this.Width;
            if (this.Bottom > workingArea.Bottom) this.Top = workingArea.Bottom - this.Height;
        }

        private void FormPacketReports_Load(object sender, EventArgs e)
        {
            ucWebContainer.ObjectForScriptng = this;
            // The size is fixed after the scripting object is set and before navigation, so the
            // page loads into the final window size.
            FixWindowSizeByScale();

            ucWebContainer.Navigate(PathHelper.GetPath(WEB_PATH));
        }
        #endregion

        #region Приватные
        private void AllowFormActions(bool enable)
        {
            // Continuations call this from pool threads; such calls are reposted to the UI thread
            // unless the form is disposed.
            if (InvokeRequired)
            {
                if (!IsDisposed)
                    BeginInvoke(new Action<bool>(AllowFormActions), enable);
                return;
            }
            var result = this;
            if (result != null)
            {
                result.Cursor = enable ? Cursors.Default : Cursors.WaitCursor;
                result.Enabled = enable;
            }
        }
        #endregion

        #region Реализация метода InvokeScript

        delegate void InvokeScriptDelegate(string script, params object[] args);

        /// <summary>
        /// Вызов скрипта.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            // Only off-UI-thread calls are posted; on the UI thread or after disposal nothing
            // runs, and the continuations that call this always run on pool threads.
            if (!IsDisposed && InvokeRequired)
                BeginInvoke(new InvokeScriptDelegate(InvokeScriptLocal), script, args);
        }

        private void InvokeScriptLocal(string script, params object[] args)
        {
            // Each argument is turned into text and quoted as a JSON string, so
            // ("window.externalObj.success", 12) gives window.externalObj.success("12"); a null
            // argument throws.
            var formattedArgs = string.Join(", ", args.Select(t => JsonConvert.SerializeObject(t.ToString())));
            var evalString = $"{script}({formattedArgs});";
            // The script is skipped while the container has no handle.
            if(ucWebContainer.IsHandleCreated)
                ucWebContainer.InvokeScript(evalString);
        }
        #endregion
        #region Автогенерированный код

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// DPI auto-scaling resizes the form from its 934 by 610 design size, and
        /// FixWindowSizeByScale then fits the result to the screen on Load.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWebContainer = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebContainer
            // 
            this.ucWebContainer.Dock = DockStyle.Fill;
            this.ucWebContainer.IsAvailableBrowserWarnMessages = false;
            this.ucWebContainer.IsAvailableConsoleMessages = true;
            this.ucWebContainer.IsAvailableRuntimeErrorMessages = true;
            this.ucWebContainer.IsBuiltInErrorPageEnabled = false;
            this.ucWebContainer.IsWebBrowserContextMenuAvailable = false;
            this.ucWebContainer.Location = new System.Drawing.Point(0, 0);
            this.ucWebContainer.Name = "ucWebContainer";
            this.ucWebContainer.ObjectForScriptingName = "external";
            this.ucWebContainer.Size = new System.Drawing.Size(934, 610);
            this.ucWebContainer.TabIndex = 0;
            this.ucWebContainer.UserAgent = "";
            // 
            // FormPacketReports
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(934, 610);
            this.Controls.Add(ucWebContainer);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormPacketReports";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Пакетное сохранение отчетов";
            this.Load += new EventHandler(this.FormPacketReports_Load);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
