using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Efrsb.Messages {
    /// <summary>
    /// Окно сведений о сообщении ЕФРСБ.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class EfrsbMessageDialog : System.Windows.Forms.Form {
        /// <summary>
        /// Стартовая страница окна
        /// </summary>
        private const string IndexPageName = "dataAboutMessageEfrsb.index.html";

        /// <summary>
        /// Статистика нажатия кнопки явки
        /// </summary>
        private const int ComeEventStatisticId = 357;

        /// <summary>
        /// Статистика поиска по номеру сообщения в ЕФРСБ
        /// </summary>
        private const int SearchByMessageNumberStatisticId = 358;

        /// <summary>
        /// Статистика нажатия кнопки "Заполнить данные из ЕФРСБ"
        /// </summary>
        private const int FillDataStatisticId = 528;

        /// <summary>
        /// Данные о сообщении (Входные данные для работы ЭФРСБ)
        /// </summary>
        private DecreeHeader message;

        /// <summary>
        /// Владелец, выполняющий операции с ЕФРСБ
        /// </summary>
        private OBVEVO.Domain.Interfaces.IEfrsbPostMessage postMessage;

        /// <summary>
        /// Флаг перехода к следующему сообщению
        /// </summary>
        public bool IsRedirected;

        /// <summary>
        /// Данные дополнительного окна
        /// </summary>
        public ViewSettings Settings = new ViewSettings();

        private System.ComponentModel.IContainer components;

        private GARTARO.WebView2Adapter.UCWebView2Container webView;

        /// <summary>
        /// The private constructor only builds the controls. The public constructor chains to it
        /// before using them.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        private EfrsbMessageDialog() :
            base() {
            this.InitializeComponent();
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public EfrsbMessageDialog(DecreeHeader messageXML, OBVEVO.Domain.Interfaces.IEfrsbPostMessage efrsbOwner, ViewSettings additionDataInfo = null) :
            this() {
            // The message must be set before Load, because the page requests it through
            // SerializeMessage.
            this.message = messageXML;
            this.PostMessage = efrsbOwner;

            // SetOwner is called on efrsbOwner, so a null owner throws here.
            this.PostMessage.SetOwner(this);

            // Without settings, the default ViewSettings is kept and the height stays unchanged.
            if (additionDataInfo != null) {
                this.Settings = additionDataInfo;
                this.ApplyAdditionalHeight();
            }
        }

        /// <summary>
        /// Данные о сообщении (Входные данные для работы ЭФРСБ)
        /// </summary>
        public DecreeHeader Message {
            get {
                return this.message;
            }
        }

        /// <summary>
        /// Владелец, выполняющий операции с ЕФРСБ
        /// </summary>
        public OBVEVO.Domain.Interfaces.IEfrsbPostMessage PostMessage {
            get {
                return this.postMessage;
            }
            set {
                this.postMessage = value;
            }
        }

        /// <summary>
        /// Увеличивает высоту формы на величину, переданную в additionDataInfo
        /// </summary>
        private void ApplyAdditionalHeight() {
            // A delta of 0 leaves the height as it is, so repeated calls have no effect.
            if (this.Settings.HeightDelta == 0) {
                return;
            }

            // Only the delta is scaled, as the form already scales its own height. At 120 DPI the
            // factor is 1.25, so a height of 400 with a delta of 100 becomes 525.
            this.Height = this.Height + ScaleToDpi(this, this.Settings.HeightDelta);
        }

        /// <summary>
        /// Пересчитывает px в dip
        /// </summary>
        private static int ScaleToDpi(System.Windows.Forms.Control control, int value) {
            if (value == 0) {
                return value;
            }

            if (control == null) {
                return value;
            }

            // Only the horizontal DPI is used for the factor. The Graphics object is disposed
            // after the read.
            using (var currentGraphics = control.CreateGraphics()) {
                var scaleFactorX = (currentGraphics.DpiX / 96f);
                return (int)(value * scaleFactorX);
            }
        }

        /// <summary>
        /// Инициализация формы EFRSBForm.
        /// </summary>
        private void OnFormLoad(object sender, System.EventArgs e) {
            // The form is exposed to the page under the name "host". Every public method here
            // becomes callable from script, which is why the class is ComVisible.
            this.webView.ObjectForScriptng = this;
            this.webView.Navigate(global::Bankruptcy.Core.AppPaths.CombineWithBase(IndexPageName));
        }

        /// <summary>
        /// Удаление формы.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Получение данных для вебстраницы в Json
        /// </summary>
        public string SerializeMessage() {
            return Newtonsoft.Json.JsonConvert.SerializeObject(this.Message);
        }

        /// <summary>
        /// Получение дополнительных данных для уведомлений в Json
        /// </summary>
        public string SerializeSettings() {
            return Newtonsoft.Json.JsonConvert.SerializeObject(this.Settings);
        }

        /// <summary>
        /// Событие явки
        /// </summary>
        public void SubmitMessage(string messageXML) {
            // The page returns the message as JSON, and it replaces the stored one before the
            // dialog closes with OK.
            this.message = Newtonsoft.Json.JsonConvert.DeserializeObject<DecreeHeader>(messageXML);
            this.PostMessage.DoSendStatisticToDatamart(ComeEventStatisticId);

            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Событие перехать к следующему уведомлению
        /// </summary>
        public void SubmitMessageWithFlag(string messageXML) {
            this.message = Newtonsoft.Json.JsonConvert.DeserializeObject<DecreeHeader>(messageXML);
            this.DialogResult = System.Windows.Forms.DialogResult.OK;

            this.IsRedirected = true;
            this.Close();
        }

        /// <summary>
        /// Событие закрытия формы
        /// </summary>
        public void Cancel() {
            // This only sets the result. The dialog is closed by its own logic after this.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Получение сведений о сообщении по номеру сообшения
        /// </summary>
        public string StartMessageLookup(string messageXML) {
            // The id is returned at once. The page uses it to match the callback that arrives
            // later.
            var messageId = Guid.NewGuid();

            var result = string.Empty;

            Task.Run(() => {
                var messageInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<DecreeHeader>(messageXML);
                // When the number is missing or not found, result stays an empty string and only a
                // notice is shown.
                if (string.IsNullOrEmpty(messageInfo.MessageNumber)) {
                    global::AmaCore.MessageDisplay.ShowInformation(this, "Номер сообщения в ЕФРСБ не указан");

                    return;
                }

                var messageRaw = this.PostMessage.GetInfoByEfrsbMessageNumber(messageInfo.MessageNumber);
                this.PostMessage.DoSendStatisticToDatamart(SearchByMessageNumberStatisticId);

                if (messageRaw != null) {
                    // Date and GUID are overwritten only when they parse, so unparsable register
                    // values keep the page's own values.
                    if (DateTime.TryParse(messageRaw.PublishDate, out var publishDate)) {
                        messageInfo.MessageDate = publishDate;
                    }

                    if (Guid.TryParse(messageRaw.MessageGUID, out var messageGuid)) {
                        messageInfo.MessageGuidText = messageGuid.ToString("D");
                    }

                    result = Newtonsoft.Json.JsonConvert.SerializeObject(messageInfo);
                    return;
                }

                global::AmaCore.MessageDisplay.ShowInformation(this, "Номер сообщения в ЕФРСБ не найден");
            }).ContinueWith(
                task => {
                    // The script runs only while the view still exists. A fault or cancellation
                    // selects the error callback.
                    if (this.webView.IsHandleCreated) {
                        var scriptAction = string.Empty;

                        if (task.IsCanceled || task.IsFaulted) {
                            scriptAction = string.Format(
                                "main_repeatSeeInfoByEfrsbErrorCallback({0}, {1});",
                                Newtonsoft.Json.JsonConvert.SerializeObject(messageId),
                                result);
                        }
                        else {
                            scriptAction = string.Format(
                                "main_repeatSeeInfoByEfrsbSuccessCallback({0}, {1});",
                                Newtonsoft.Json.JsonConvert.SerializeObject(messageId),
                                result);
                        }

                        if (!this.IsDisposed) {
                            // Completion runs on a pool thread, so the script call is marshalled
                            // to the UI thread.
                            if (this.InvokeRequired) {
                                this.webView.BeginInvoke((Action)(() => this.webView.InvokeScript(scriptAction)));
                            }
                            else {
                                this.webView.InvokeScript(scriptAction);
                            }
                        }
                    }
                });

            return Newtonsoft.Json.JsonConvert.SerializeObject(messageId);
        }

        /// <summary>
        /// Кнопка "Заполнить данные из ЕФРСБ" на форме EFRSBForm
        /// </summary>
        public string StartSendingMessage() {
            // The statistic is sent synchronously. Dispatching then runs on a pool thread and is
            // moved back to the UI thread.
            this.SendStatisticIfNeeded();

            Guid result = Guid.NewGuid();

            Task.Run(() => {
                this.DispatchEfrsbMessage();
            });

            return Newtonsoft.Json.JsonConvert.SerializeObject(result);
        }

        /// <summary>
        /// Клик по "?"
        /// </summary>
        public void OpenInstructionAsync() {
            Task.Run(() => {
                this.ShowInstruction();
            });
        }

        /// <summary>
        /// Открытие сообщения ЕФРСБ по идентификатору
        /// </summary>
        public void OpenMessageById(string messageId) {
            // The argument arrives as a JSON string literal. It is decoded first, and any value
            // that is not a GUID is ignored.
            if (Guid.TryParse(Newtonsoft.Json.JsonConvert.DeserializeObject<string>(messageId), out var messageGuid)) {
                MessageBuilder.OpenUrl(MessageBuilder.FormatIdentifier(messageGuid));
            }
        }

        /// <summary>
        /// Открытие сообщения ЕФРСБ по GUID сообщения
        /// </summary>
        public void OpenMessageByGuid(string messageGuidText) {
            if (Guid.TryParse(Newtonsoft.Json.JsonConvert.DeserializeObject<string>(messageGuidText), out var messageGuid)) {
                MessageBuilder.OpenUrl(MessageBuilder.FormatGuid(messageGuid));
            }
        }

        /// <summary>
        /// Отправка статистики по кнопке Заполнить данные из ЕФРСБ
        /// </summary>
        public void SendStatisticIfNeeded() {
            // Only these three decree types count toward the fill statistic.
            switch (this.Message.DecreeType) {
                case global::App.Efrsb.CreditorReport.CourtActKind.TerminateProceedings:
                case global::App.Efrsb.CreditorReport.CourtActKind.CompleteRestructuring:
                case global::App.Efrsb.CreditorReport.CourtActKind.CompleteAssetSale:
                    this.PostMessage.DoSendStatisticToDatamart(FillDataStatisticId);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Конструктор формы с созданием компонентов.
        /// </summary>
        private void InitializeComponent() {
            this.webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // webView
            // 
            this.webView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webView.IsAvailableBrowserWarnMessages = false;
            this.webView.IsAvailableConsoleMessages = true;
            this.webView.IsAvailableRuntimeErrorMessages = true;
            this.webView.IsBuiltInErrorPageEnabled = false;
            this.webView.IsWebBrowserContextMenuAvailable = false;
            this.webView.Location = new System.Drawing.Point(0, 0);
            this.webView.Name = "webView";
            this.webView.ObjectForScriptingName = "host";
            this.webView.Size = new System.Drawing.Size(774, 426);
            this.webView.TabIndex = 0;
            this.webView.UserAgent = "application/msword";
            // 
            // efrsbForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(774, 426);
            this.Controls.Add(this.webView);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "EFRSBForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Сведения о сообщении";
            this.Load += this.OnFormLoad;
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Заполнение данных из ЕФРСБ
        /// </summary>
        private void DispatchEfrsbMessage() {
            // Dispatching is skipped once the form is disposed. When called off the UI thread, the
            // work is rerun there through Invoke.
            if (this.IsDisposed) {
                return;
            }

            if (this.InvokeRequired) {
                this.Invoke((Action)this.DispatchEfrsbMessageCore);
                return;
            }

            global::App.Efrsb.CreditorReport.EfrsbMessageDispatcher.DispatchMessage(this.Message.MessageType, this.Message.DecreeType, this.PostMessage);
        }

        /// <summary>
        /// Заполнение данных из ЕФРСБ
        /// </summary>
        private void DispatchEfrsbMessageCore() {
            global::App.Efrsb.CreditorReport.EfrsbMessageDispatcher.DispatchMessage(this.Message.MessageType, this.Message.DecreeType, this.PostMessage);
        }

        /// <summary>
        /// Показ видео-инструкции
        /// </summary>
        private void ShowInstruction() {
            if (this.IsDisposed) {
                return;
            }

            // OpenInstruction always runs on the UI thread. The Invoke path uses the same call,
            // wrapped in ShowInstructionCore.
            if (this.InvokeRequired) {
                this.Invoke((Action)this.ShowInstructionCore);
                return;
            }

            this.PostMessage.OpenInstruction((int)this.Settings.InstructionId);
        }

        /// <summary>
        /// Показ видео-инструкции
        /// </summary>
        private void ShowInstructionCore() {
            this.PostMessage.OpenInstruction((int)this.Settings.InstructionId);
        }

        /// <summary>
        /// Данные дополнительного окна
        /// </summary>
        public class ViewSettings {
            /// <summary>
            /// Флаг того что необходимо скрыть кнопку просмотра сообщения в ЕФРСБ
            /// </summary>
            [Newtonsoft.Json.JsonProperty("hideMessageOnEfrsbBtn")]
            public bool HideMessageOnEfrsbBtn;

            /// <summary>
            /// Флаг того что необходимо скрыть кнопку поиска по номеру сообщения
            /// </summary>
            [Newtonsoft.Json.JsonProperty("hideFindByMessageNumberBtn")]
            public bool HideFindByMessageNumberBtn;

            /// <summary>
            /// Список данных дополнительного окна
            /// </summary>
            [Newtonsoft.Json.JsonProperty("additionDataInfos")]
            public List<AdditionalDataInfo> AdditionalDataInfos;

            /// <summary>
            /// Показать кнопку "Перейти к следующему сообщению"
            /// </summary>
            [Newtonsoft.Json.JsonProperty("showGoToTheNextMessageBtn")]
            public bool ShowGoToTheNextMessageBtn;

            /// <summary>
            /// Дельта высоты окна
            /// </summary>
            [Newtonsoft.Json.JsonIgnore]
            public int HeightDelta = 0;

            /// <summary>
            /// Видео-инструкция
            /// </summary>
            [Newtonsoft.Json.JsonIgnore]
            public Interop.Instruction.InstructionUrlIds InstructionId = Interop.Instruction.InstructionUrlIds.ArbitralAdministratorEfrsb;

            /// <summary>
            /// Данные дополнительного окна
            /// </summary>
            public ViewSettings() {
            }

            /// <summary>
            /// Данные дополнительного окна
            /// </summary>
            public ViewSettings(DateTime date) {
                // The number search is hidden when the date is earlier than the current local
                // time.
                this.HideFindByMessageNumberBtn = date < DateTime.Now;
            }

            /// <summary>
            /// Строка дополнительных данных
            /// </summary>
            public class AdditionalDataInfo {
                /// <summary>
                /// Отображаемое имя
                /// </summary>
                [Newtonsoft.Json.JsonProperty("displayName")]
                public string DisplayName;

                /// <summary>
                /// Отображаемое значение
                /// </summary>
                [Newtonsoft.Json.JsonProperty("displayValue")]
                public string DisplayValue;
            }
        }
    }
}
