using System;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;
using Microsoft.Web.WebView2.WinForms;
using Newtonsoft.Json;
using MIRENOR.App.Core.FileCache;
using MIRENOR.App.Core.ZIP;
using MIRENOR.App.Domain;
using MIRENOR.App.Helpers;

namespace MIRENOR.App.Forms.MailProps
{
    /// <summary>
    /// Форма - свойства письма для АИС РПО.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public sealed class FormMailProps : Form, IExternalMailProps
    {
        /// <summary>
        /// Контроллер формы.
        /// </summary>
        private MailPropsController _controller;
        /// <summary>
        /// Логгер.
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(FormMailProps));
        /// <summary>
        /// Путь к каталогу с кэшем "процесса" WebView 2 для данного экзмепляра формы.
        /// </summary>
        private string _cacheDir;
        /// <summary>
        /// Путь к файлу index.html.
        /// </summary>
        private readonly string _indexHtmlPath;
        /// <summary>
        /// Флаг, содержащий возможность закрытия формы в данный момент (это невозможно сделать, например, во время сохранения данных на сервер).
        /// </summary>
        private bool _isAvailableClose = true;

        /// <summary>
        /// Приватный конструктор - получает необходимые ссылки и инициализирует html-страницу формы.
        /// </summary>
        private FormMailProps()
        {
            InitializeComponent();
            // Relative path to the page bundle under the configured web root. The page is loaded
            // as a local file URI.
            _indexHtmlPath = Path.Combine(Settings.WebFormRootHtmlPath, "mirenor.app\\index.html");
        }

        /// <summary>
        /// Конструктор для нового письма.
        /// </summary>
        /// <param name="dataWorker">Данные во временном хранилище.</param>
        /// <param name="zipController">Данные о формируемом ZIP-файле.</param>
        internal FormMailProps(IFileCacheWorker<MailInfo> dataWorker, ZipController zipController) : this()
        {
            // New letter: the controller starts without existing data.
            _controller = new MailPropsController(dataWorker, zipController);
        }

        /// <summary>
        /// Конструктор для редактирования письма, уже присутствующего во временном хранилище.
        /// </summary>
        /// <param name="dataWorker">Данные во временном хранилище.</param>
        /// <param name="mailInfo">Данные текущего отправления.</param>
        /// <param name="zipController">Данные о формируемом ZIP-файле.</param>
        internal FormMailProps(IFileCacheWorker<MailInfo> dataWorker, int currentIndex, MailInfo mailInfo, ZipController zipController) : this()
        {
            // Editing: currentIndex is the position of mailInfo among the stored letters. It is
            // later used by ToPrevMail, ToNextMail and GetCurrentIndex.
            _controller = new MailPropsController(dataWorker, currentIndex, mailInfo, zipController);
        }

        /// <summary>
        /// Событие перед отображением формы.
        /// </summary>
        private async void FormMailProps_Load(object sender, System.EventArgs e)
        {
            // A fresh cache folder is created for every form instance; Dispose deletes it.
            _cacheDir = WebBrowserHelper.GetNewFormCachePath();

            // Выполняем дополнительные настройки для браузера.
            await WebBrowserHelper.InitWebBrowser(webBrowser, _cacheDir);
            WebBrowserHelper.HidePdfButtons(webBrowser);

            // Must run before navigation, so the page's scripts find the "external" host object
            // when they start. The class is ComVisible(true) because WebView2 exposes host objects
            // through COM. Every public method below can be called from JavaScript.
            webBrowser.CoreWebView2.AddHostObjectToScript("external", this);

            string source = new Uri(_indexHtmlPath).ToString();
            // The page query parameter tells the shared index.html which view to render.
            webBrowser.Source = new Uri(source + "?page=mail_props");
        }

        /// <summary>
        /// Возвращает данные для отображения на форме (JavaScript-стороне).
        /// </summary>
        /// <returns>JSON-объект со списком элементов на форме, их типов и значений.</returns>
        public Task<string> GetViewContent()
        {
            // Host-object calls come from the page, and each returns a Task that the page awaits
            // as a promise. Work that does not touch controls runs on a pool thread; anything that
            // shows UI is marshalled back with Invoke.
            return Task.Run(() =>
            {
                var mailInfo = _controller.GetCurrentItem();
                // Gives null to the page when there is no current letter.
                return mailInfo != null ? JsonConvert.SerializeObject(mailInfo) : null; 
            });
        }

        /// <summary>
        /// Возвращает путь к файлу с сопроводительным письмом.
        /// </summary>
        /// <returns>Путь к файлу.</returns>
        public Task<string> GetPdfUrl()
        {
            return Task.Run(() =>
            {
                return _controller.GetPdfUrl();
            });
        }

        /// <summary>
        /// Обновляет данные о текущем письме (непосредственное обновление).
        /// </summary>
        /// <returns>Пустой объект-задание JavaScript.</returns>
        public Task UpdateMailInfo(string mailInfoJson)
        {
            // Blocks closing the form from the moment the update starts. The flag is cleared in
            // ContinueWith whether the update succeeds or throws, so a failure cannot lock the
            // form open for good.
            _isAvailableClose = false;
            return Task.Run(() =>
            {
                // The controller may show message boxes with this form as owner, so the update
                // runs on the UI thread. The pool thread waits until it finishes.
                this.Invoke((Action)(() =>
                {
                    _controller.UpdateMailInfo(mailInfoJson, this);
                }));
            }).ContinueWith(t =>
            {
                _isAvailableClose = true;
                t.GetAwaiter().GetResult();
            });
        }

        /// <summary>
        /// Отображает сообщение об ошибке на текущей форме.
        /// </summary>
        public Task ShowError(String message)
        {
            return Task.Run(() =>
            {
                this.Invoke((Action) (() =>
                {
                    // The message is shown and also written to the log.
                    AlertHelper.Error(this, "Произошла ошибка на форме списка писем: \"" + message + "\".");
                    _log.Error(message);
                }));                
            });
        }

        /// <summary>
        /// Отображает произвольное сообщение на текущей форме.
        /// </summary>
        public Task ShowMessage(string message)
        {
            return Task.Run(() =>
            {
                this.Invoke((Action) (() =>
                {
                    AlertHelper.Info(this, message);
                }));
            });
        }

        /// <summary>
        /// Открывает доп. форму для ввода доп. сведений.
        /// </summary>
        /// <returns>JSON-строка с данными доп. формы.</returns>
        public Task<string> OpenFormMailAdditionalProps(string mailInfoJSON)
        {
            
            // Invoke both marshals the call to the UI thread and returns the controller's result
            // as object. ToString turns it back into the JSON string, and null stays null.
            return Task.Run(() =>
            {
                Func<string, IWin32Window, string> formActionWithoutParam = _controller.OpenFormMailAdditionalProps;
                try
                {
                    var res = this.Invoke(formActionWithoutParam, mailInfoJSON, this);
                    return res?.ToString();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при открытии формы доп. сведений.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка при открытии формы доп. сведений.\r\n\r\n" + ex.Message);
                    return null;
                }

            });
        }

        /// <summary>
        /// Генерирует файл открепленной ЭЦП.
        /// </summary>
        /// <returns>Возвращает true, если файл ЭП был создан.</returns>
        public Task<bool> GenerateSignature()
        {
            return Task.Run(() =>
            {
                Func<IWin32Window, bool> formAction = _controller.GenerateSignature;
                try
                {
                    // The cast expects the controller to return a bool. A failed cast lands in the
                    // catch below and is reported as a signing error.
                    return (bool)this.Invoke(formAction, this);
                }
                catch (Exception ex)
                {
                    AlertInvoker.Error(this, "Произошла ошибка при подписании документа.\r\n\r\n" + ex.Message);
                    return false;
                }
            });
        }

        /// <summary>
        /// Отображет диалоговое окно со статистикой по файлу ZIP.
        /// </summary>
        public Task ShowZipStatusMessage()
        {
            return Task.Run(() =>
            {
                this.Invoke((Action)(() =>
                {
                    _controller.ShowZipStatusDialog(this);
                }));
            });
        }

        /// <summary>
        /// Проверяет, готов ли файл ZIP для отправки.
        /// </summary>
        /// <returns>Возвращает true, если файл ZIP готов для отправки.</returns>
        public Task<bool> ZipIsReady()
        {
            return Task.Run(() =>
            {
                return _controller.IsZipValid();
            });
        }

        /// <summary>
        /// Проверяет, готов ли файл ZIP для отправки без учета текущего отправления из формы.
        /// </summary>
        /// <returns>Возвращает true, если файл ZIP готов для отправки.</returns>
        public Task<bool> ZipIsReadyNoCurrent()
        {
            return Task.Run(() =>
            {
                return _controller.IsZipValidWithoutCurrent();
            });
        }

        /// <summary>
        /// Закрывает текущую форму.
        /// </summary>
        public Task CloseForm()
        {
            return Task.Run(() =>
            {
                // BeginInvoke only queues Close and returns at once, so the page's call completes
                // before the form and its browser start to tear down. FormClosing can still cancel
                // the close.
                this.BeginInvoke((Action)(Close));
            });
        }

        /// <summary>
        /// Отображает предупреждающее сообщение.
        /// </summary>
        /// <param name="message">Предупреждающее сообщение.</param>
        public Task ShowWarning(string message)
        {
            return Task.Run(() =>
            {
                // AlertInvoker already marshals to the UI thread, so no extra Invoke is needed
                // here.
                AlertInvoker.Warning(this, message);
            });
        }

        /// <summary>
        /// Отображает сообщение, подтверждающее действие.
        /// </summary>
        /// <param name="message">Сообщение.</param>
        public Task<bool> ShowConfirm(string message)
        {
            return Task.Run(() =>
            {
                // Resolves to true only when the user presses "yes".
                return AlertInvoker.YesNo(this, message);
            });
        }

        /// <summary>
        /// Удаляет данные о присоединённой ЭЦП.
        /// </summary>
        public Task<bool> DeleteSignature()
        {
            return Task.Run(() =>
            {
                Func<IWin32Window, bool> formActionWithoutParam = _controller.DeleteSignature;
                try
                {
                    return (bool)this.Invoke(formActionWithoutParam, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении файла подписи.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка при удалении файла подписи.\r\n\r\n" + ex.Message);
                    return false;
                }                
            });

        }

        /// <summary>
        /// Удаляет данные текущего отправления и закрывает форму.
        /// </summary>
        public Task<bool> DeleteMail()
        {
            return Task.Run(() =>
            {
                Func<IWin32Window, bool> formAction = _controller.DeleteMail;
                try
                {
                    return (bool)this.Invoke(formAction, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении данных отправления.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка удалении данных отправления.\r\n\r\n" + ex.Message);
                    return false;
                }                
            });
        }

        /// <summary>
        /// Возвращает количество общее отправлений для формирования ZIP-файла.
        /// </summary>
        /// <returns>Количество отправлений.</returns>
        public Task<int> GetMailsCount()
        {
            return Task.Run(() =>
            {
                return _controller.GetMailsCount();
            });
        }

        /// <summary>
        /// Загружает данные открепленной ЭЦП из файла пользователя.
        /// </summary>
        public Task<bool> LoadSignatureFromFile()
        {
            return Task.Run(() =>
            {
                Func<IWin32Window, bool> formAction = _controller.LoadSignatureFromFile;
                try
                {
                    return (bool)this.Invoke(formAction, this);
                }
                catch (Exception ex)
                {
                    AlertInvoker.Error(this, "Произошла ошибка при загрузке файла откреплённой ЭЦП.\r\n\r\n" + ex.Message);
                    return false;
                }
            });
        }

        /// <summary>
        /// Загружает данные документа PDF из файла пользователя.
        /// </summary>
        public Task<bool> LoadPdfFromFile()
        {
            return Task.Run(() =>
            {
                Func<IWin32Window, bool> formAction = _controller.LoadPDFFromFile;
                try
                {
                    return (bool)this.Invoke(formAction, this);
                }
                catch (Exception ex)
                {
                    AlertInvoker.Error(this, "Произошла ошибка при загрузке файла документа PDF.\r\n\r\n" + ex.Message);
                    return false;
                }
            });
        }

        /// <summary>
        /// Создаёт новое письмо с данными приложения.
        /// </summary>
        public Task<bool> CreateNewFromPdfFile()
        {
            return Task.Run(() =>
            {
                Func<IWin32Window, bool> formAction = _controller.CreateNewFromPdfFile;
                try
                {
                    return (bool)this.Invoke(formAction, this);
                }
                catch (Exception ex)
                {
                    AlertInvoker.Error(this, "Произошла ошибка при добавлении файла документа PDF и создании отправления.\r\n\r\n" + ex.Message);
                    return false;
                }
            });
        }

        /// <summary>
        /// Возвращает значение используемого ранее значения, использовать ли общий адрес возврата (общеее для всех писем).
        /// </summary>
        /// <returns>Используемый ранее общий адрес возврата отправлений.</returns>
        public Task<bool> GetValueUseGeneralAddressReturn()
        {
            // Runs directly on a pool thread; the controller call shows no UI.
            return Task.Run(new Func<bool>(_controller.GetValueUseGeneralAddressReturn));
        }

        /// <summary>
        /// Задает возможность использования общего адреса возврата и выбранный общий адрес возврата.
        /// </summary>
        /// <param name="newUseGeneralAddressReturn">Использовать ли общий адрес возврата</param>
        /// <param name="currentAddressReturn">Текущий указанный адрес возврата</param>
        public Task<bool> SetUseGeneralAddressReturn(bool newUseGeneralAddressReturn, string currentAddressReturn)
        {
            return Task.Run(() =>
            {
                Func<bool, string, IWin32Window, bool> formAction = _controller.SetUseGeneralAddressReturn;
                try
                {
                    // The form is passed as the owner so that any dialog the controller opens is
                    // modal to this window.
                    return (bool)this.Invoke(formAction, newUseGeneralAddressReturn, currentAddressReturn, this);
                }
                catch(Exception ex)
                {
                    _log.Error("Произошла ошибка при изменении общего адреса возврата отправлений.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка при изменении общего адреса возврата отправлений.");
                    return false;
                }
            });
        }

        /// <summary>
        /// Opens the validation error list for the letter given as JSON. Failures are logged and
        /// reported, and the page's promise still resolves.
        /// </summary>
        public Task OpenMailItemValidationErrorsDialog(string mailInfoJson)
        {
            return Task.Run(() =>
            {
                Action<string, IWin32Window> formAction = _controller.OpenMailItemValidationErrorsDialog;
                try
                {
                    this.Invoke(formAction, mailInfoJson, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при отображении списка ошибок валидации отправления.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка при отображении списка ошибок валидации отправления.");
                }
            });
        }


        /// <summary>
        /// Moves to the previous stored letter on a pool thread. The bool comes straight from the
        /// controller.
        /// </summary>
        public Task<bool> ToPrevMail()
        {
            return Task.Run(() =>
            {
                return _controller.ToPrevMail();
            });
        }

        /// <summary>
        /// Moves to the next stored letter; the bool comes straight from the controller.
        /// </summary>
        public Task<bool> ToNextMail()
        {
            return Task.Run(() =>
            {
                return _controller.ToNextMail();
            });
        }

        public Task<int> GetCurrentIndex()
        {
            return Task.Run(() =>
            {
                return _controller.GetCurrentIndex();
            });
        }

        /// <summary>
        /// Обработка закрытия формы.
        /// </summary>
        private void FormMailProps_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // Closing is refused while UpdateMailInfo is still saving. Otherwise the form could be
            // disposed under a pending Invoke on its handle.
            if(!_isAvailableClose)
            {
                AlertHelper.Warning(this, "В данный момент выполняется сохранение данных текущего отправления, попробуйте закрыть форму снова, чуть позже.");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// The browser process has to be captured before base.Dispose, because afterwards the
        /// WebView2 core is gone and its process id can no longer be read.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Запоминаем процесс WebBrowser.
            var webBrowserProcess = WebBrowserHelper.GetWebBrowserProcess(webBrowser);

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // This disposes the WebView2 control, which starts shutting down its browser process,
            // so waiting for that exit can only succeed after this line.
            base.Dispose(disposing);

            // После того, как форма закроется и процессы перестанут использовать данный каталог, он будет удален.
            WebBrowserHelper.DeleteWebBrowserCacheDir(webBrowserProcess, _cacheDir);
        }

        #region Код, автоматически созданный конструктором Windows Forms

        private System.ComponentModel.IContainer components = null;
        private WebView2 webBrowser;

        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.webBrowser = new Microsoft.Web.WebView2.WinForms.WebView2();
            ((System.ComponentModel.ISupportInitialize)(this.webBrowser)).BeginInit();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.AllowExternalDrop = true;
            this.webBrowser.CreationProperties = null;
            this.webBrowser.DefaultBackgroundColor = System.Drawing.Color.White;
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(1264, 681);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.ZoomFactor = 1D;
            // 
            // FormMailProps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1264, 681);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1280, 720);
            this.Name = "FormMailProps";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Письмо для отправки сервисом \"Отправка\" Почты России";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMailProps_FormClosing);
            this.Load += new System.EventHandler(this.FormMailProps_Load);
            ((System.ComponentModel.ISupportInitialize)(this.webBrowser)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
