/*
 * Main window of the mail preparation utility: a WebView2 page that lists mail items of an
 * archive, with this form registered as the script host object "external". Each public method is a
 * script entry point. It starts a pool-thread task and usually forwards to MailListController
 * through Invoke, so controller dialogs run on the UI thread with this form as owner. Failures are
 * logged and shown as alerts, and the page gets null, false or 0. Closing is routed through the
 * page: FormClosing cancels a user close and asks the script to handle it, and only CloseForm lets
 * the window actually close, with a DialogResult taken from the last save confirmation.
 */
using System;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;
using Newtonsoft.Json;
using MIRENOR.API.Enums;
using MIRENOR.App.Helpers;

namespace MIRENOR.App.Forms.MailList
{
    /// <summary>
    /// Lets WebView2 expose this instance to page script through AddHostObjectToScript.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public sealed class FormMailList : Form, IExternalMailList
    {
        /// <summary>
        /// Per-instance browser cache folder. It is deleted in Dispose.
        /// </summary>
        private string _cacheDir;
        private readonly string _indexHtmlPath;
        /// <summary>
        /// Holds the archive state that all script calls operate on. It is disposed together with
        /// the form.
        /// </summary>
        private readonly MailListController _mailListController;

        /// <summary>
        /// Set only by CloseForm. While false, every close attempt is cancelled and handed to the
        /// page.
        /// </summary>
        private bool _closeNoConfirm = false;
        /// <summary>
        /// Overwritten by ShowConfirmSaveWithoutValidation. CloseForm maps true to OK and false to
        /// Cancel.
        /// </summary>
        private bool _isSavedBeforeClose = true; // Изначально вызвавший должен проверить и считать, что изменения сохранены

        private System.ComponentModel.IContainer components = null;
        private Microsoft.Web.WebView2.WinForms.WebView2 webBrowser;

        private static ILog _log = LogManager.GetLogger(typeof(FormMailList));


        internal FormMailList()
        {
            // An empty or null start path falls back to the controller's parameterless
            // constructor.
            var useStartPath = !string.IsNullOrEmpty(Settings.StartArchivePath);
            _mailListController = useStartPath ? new MailListController(Settings.StartArchivePath) : new MailListController();
            InitializeComponent();
            _indexHtmlPath = System.IO.Path.Combine(Settings.WebFormRootHtmlPath, @"mirenor.app\index.html");
        }



        private async void FormMailList_Load(object sender, EventArgs e)
        {
            _cacheDir = WebBrowserHelper.GetNewFormCachePath();
            // Initialization must finish before CoreWebView2 is touched on the next line.
            await WebBrowserHelper.InitWebBrowser(webBrowser, _cacheDir);
            webBrowser.CoreWebView2.AddHostObjectToScript("external", this);
            // No query string here, so index.html opens its default page, which is the mail list.
            webBrowser.Source = new Uri(_indexHtmlPath);
        }

        // Отобразить окно с сообщением об ошибке.
        public Task ShowError(string message)
        {
            return Task.Run(() =>
            {
                // Alert and log run on the UI thread because the task body is on a pool thread.
                Invoke(new Action(() =>
                {
                    AlertHelper.Error(this, $"Произошла ошибка на форме списка писем: \"{message}\".");
                    _log.Error(message);
                }));
            });
        }

        // Отобразить окно с сообщением.
        public Task ShowMessage(string message)
        {
            return Task.Run(() =>
            {
                Invoke(new Action(() =>
                {
                    AlertHelper.Info(this, message);
                }));
            });
        }

        // Получить список отправлений в JSON.
        public Task<string> GetMailList(int offset, int count)
        {
            return Task.Run(() =>
            {
                try
                {
                    // Serializes whatever page of mail info the controller returns for the offset
                    // and count requested by the page.
                    return JsonConvert.SerializeObject(_mailListController.GetMailInfoList(offset, count));
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при загрузке содержимого архива.", ex);
                    // The page receives null and the user sees the exception message.
                    InvokeShowError("Произошла ошибка при загрузке содержимого архива:\r\n\r\n" + ex.Message);
                    return null;
                }
            });
        }

        // Открыть форму свойств выбранного письма.
        public Task OpenMailProps(int mailId)
        {
            return Task.Run(() =>
            {
                // Bound to the controller method so that Invoke can pass mailId and this form as
                // owner of the properties dialog.
                var action = new Action<int, IWin32Window>(_mailListController.OpenMailProps);
                Invoke(action, mailId, this);
            });
        }

        // Открыть форму свойств последнего письма.
        public Task OpenMailPropsLast()
        {
            // Read on the calling thread before any task starts. With 3 items the last index is 2;
            // with 0 items the warning below is shown instead.
            var last = _mailListController.GetMailInfoCount();

            if (last > 0)
            {
                return OpenMailProps(last - 1);
            }

            return Task.Run(() =>
            {
                AlertInvoker.Warning(this, "Для открытия формы свойств письма нужно добавить хотя бы одно отправление.");
            });
        }

        // Открыть форму описания ошибок валидации для заданного отправления.
        public Task OpenMailItemValidationErrorsDialog(int index, string mailInfoJson)
        {

            return Task.Run(() =>
            {
                try
                {
                    // The dialog is built on the UI thread. An exception from it is caught here,
                    // logged and shown as an error alert.
                    Invoke(new Action(() =>
                    {
                        _mailListController.ShowMailItemValidationError(index, mailInfoJson, this);
                    }));
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при формировании текста для предупреждения с описанием ошибок валидации почтового отправления.", ex);
                    InvokeShowError("Произошла ошибка при формировании текста для предупреждения с описанием ошибок валидации почтового отправления." + "\r\n\r\n" + ex.Message);
                }
            });
        }

        // Открыть форму описания состояния готовности zip архива.
        public Task ShowZipStatusDialog()
        {

            return Task.Run(() =>
            {
                try
                {
                    Invoke(new Action(() =>
                    {
                        // Runs on the UI thread so the status dialog is owned by this form.
                        _mailListController.ShowZipStatusDialog(this);
                    }));
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при отображении диалога с текстом описывающим состояние готовности к отправке ZIP архива с данными об отправлениях на сайт Почты России.", ex);
                    InvokeShowError("Произошла ошибка при отображении диалога с текстом описывающим состояние готовности к отправке ZIP архива с данными об отправлениях на сайт Почты России." + "\r\n\r\n" + ex.Message);
                }
            });
        }

        // Сохранить и провалидировать архив по запросу нажатия кнопок "Создать" или "Скачать".
        public Task<string> SaveAndValidateZip()
        {
            return Task.Run<string>(() =>
            {
                // The controller method both saves and validates. Its string result is the saved
                // file path, or null when nothing was saved.
                var saveFunc = new Func<IWin32Window, string>(_mailListController.SaveAndValidateArchive);

                try
                {
                    // Invoke returns object; a null result skips the success message and the
                    // method returns null.
                    var filePath = Invoke(saveFunc, this)?.ToString();

                    if (filePath != null)
                    {
                        Invoke(new Action(() =>
                        {
                            AlertHelper.Info(this, "Архив успешно сохранён на диск.");
                        }));

                        return filePath;
                    }

                }
                catch (FormatException ex)
                {
                    InvokeShowError("Произошла ошибка при сохранении файла архива документов по заданному пути." + "\r\n\r\n" + $"Причина ошибки: \"{ex.Message}\".");
                }
                return null;
            });
        }

        // Сохранить архив.
        // Если архив сохранён на диск, вернётся путь к файлу, иначе null.
        public Task<string> SaveZip()
        {
            return Task.Run<string>(() =>
            {
                // Same flow as SaveAndValidateZip, but through the controller's SaveArchive.
                var saveFunc = new Func<IWin32Window, string>(_mailListController.SaveArchive);

                try
                {
                    var filePath = Invoke(saveFunc, this)?.ToString();
                    if (filePath != null)
                    {
                        Invoke(new Action(() =>
                        {
                            AlertHelper.Info(this, "Архив успешно сохранён на диск.");
                        }));

                        return filePath;
                    }
                }
                catch (FormatException ex)
                {
                    InvokeShowError("Произошла ошибка при сохранении файла архива документов по заданному пути." + "\r\n\r\n" + $"Причина ошибки: \"{ex.Message}\".");
                }

                return null;
            });
        }

        // Выбрать PDF файлы и добавить почтовые отправления в архив.
        public Task<int> SelectPdfAndAddMails()
        {
            return Task.Run<int>(() =>
            {
                var selectAndAddFunc = new Func<IWin32Window, int>(_mailListController.AddNewMailInfoFromPDFList);

                // The controller's int result is passed to the page unchanged. An exception is not
                // caught and faults the task.
                return (int)Invoke(selectAndAddFunc, this);
            });
        }

        public Task<bool> SetMailCategory(string selectedMailsJSON, int mailCategory)
        {
            return Task.Run(() =>
            {
                try
                {
                    // Called directly on the pool thread, without Invoke, unlike the
                    // dialog-showing operations.
                    return _mailListController.SetMailCategory(selectedMailsJSON, mailCategory);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при изменении категории письма в отмеченных отправлениях.", ex);
                    InvokeShowError("Произошла ошибка при изменении категории письма в отмеченных отправлениях.");
                }

                return false;
            });
        }

        public Task<int?> GetMassMailCategory()
        {
            return Task.Run(() =>
            {
                try
                {
                    // Null is returned both when the controller yields null and when it throws.
                    return _mailListController.GetMassMailCategory();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при получении значения общей категории письма.", ex);
                    InvokeShowError("Произошла ошибка при получении значения общей категории письма.");
                }

                return null;
            });
        }

        public Task<bool> DeleteMails(string indexesJson)
        {
            return Task.Run(() =>
            {
                try
                {
                    var deleteMailsFunc = new Action<IWin32Window, string>(_mailListController.DeleteMails);
                    // The page receives true once the controller returns without throwing.
                    Invoke(deleteMailsFunc, this, indexesJson);

                    return true;
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при удалении отправлений.", ex);
                    InvokeShowError("Произошла ошибка при удалении отправлений.");
                }

                return false;
            });
        }

        // Показать диалог с уведомлением.
        public Task ShowWarning(string warningMessage)
        {
            return Task.Run(() =>
            {
                // AlertInvoker is called from the worker thread with this form as owner, not
                // wrapped in Invoke.
                AlertInvoker.Warning(this, warningMessage);
            });
        }

        // Показать диалог с вопросом и возвратить полученный результат.
        public Task<bool> ShowConfirm(string confirmMessage)
        {
            return Task.Run(() =>
            {
                // The Yes/No answer is passed back to the page as the task result.
                return AlertInvoker.YesNo(this, confirmMessage);
            });
        }

        // Очистить архив информации об отправлениях.
        public Task Reset()
        {
            return Task.Run(() =>
            {
                var resetFunc = new Action<IWin32Window>(_mailListController.Reset);
                try
                {
                    Invoke(resetFunc, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при создании нового архива во временной папке.", ex);
                    // Reports through AlertInvoker from the worker thread instead of
                    // InvokeShowError.
                    AlertInvoker.Error(this, "Произошла ошибка при создании нового архива во временной папке." + "\r\n\r\n" + ex.Message);
                }
            });
        }

        // Закрыть окно формы без проверки.
        public Task CloseForm()
        {
            return Task.Run(() =>
            {
                // Set before Close, so the FormClosing handler lets this close through instead of
                // cancelling it.
                _closeNoConfirm = true;
                Invoke(new Action(() =>
                {
                    // Reflects the user's last answer to ShowConfirmSaveWithoutValidation, or OK
                    // if it was never asked.
                    DialogResult = _isSavedBeforeClose ? DialogResult.OK : DialogResult.Cancel;
                    Close();
                }));
            });
        }

        // Подписать выбранные почтовые отправления (массово).
        public Task<bool> SignMails(string mailIndexesJson)
        {
            return Task.Run(() =>
            {
                var signMails = new Func<string, IWin32Window, bool>(_mailListController.SignMails);

                try
                {
                    // The controller receives the JSON index list and this form as owner. Its bool
                    // result is unboxed from Invoke.
                    return (bool)Invoke(signMails, mailIndexesJson, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла непредвиденная ошибка при массовом подписании отправлений.", ex);
                    AlertInvoker.Error(this, "Произошла непредвиденная ошибка при массовом подписании отправлений." + "\r\n\r\n" + ex.Message);
                }

                return false;
            });
        }

        // Получить информацию о стартовых настройках формы списка писем.
        public Task<string> GetFormSettings()
        {
            return Task.Run(() =>
            {
                // Gives the page the two start-up settings: whether the archive may be changed and
                // which archive to open first.
                return JsonConvert.SerializeObject(new FormMailListSettings
                {
                    CanChangeArchive = Settings.CanChangeArchive,
                    StartArchivePath = Settings.StartArchivePath
                });
            });
        }

        // Запросить у пользователя путь к zip архиву.
        public Task<string> SelectZip()
        {
            return Task.Run<string>(() =>
            {
                var selectZipFileFunc = new Func<IWin32Window, string>(_mailListController.SelectZipFile);
                try
                {
                    // A null result from the controller, or from the failure path below, reaches
                    // the page as null.
                    return (string)Invoke(selectZipFileFunc, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при выборе файла архива.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка при выборе файла архива." + "\r\n\r\n" + ex.Message);
                }

                return null;
            });
        }

        // Распаковать zip архив.
        public Task<bool> ExtractZip(string filepath)
        {
            return Task.Run<bool>(() =>
            {
                var extractZipFunc = new Func<string, IWin32Window, bool>(_mailListController.ExtractZip);
                try
                {
                    // False is returned both for the controller's own false and after an
                    // exception.
                    return (bool)Invoke(extractZipFunc, filepath, this);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при распаковке архива.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка при распаковке архива." + "\r\n\r\n" + ex.Message);
                }

                return false;
            });
        }


        // Проверить архив.
        public Task ValidateZip()
        {
            return Task.Run(() =>
            {
                // Runs on the pool thread with no Invoke and no catch, so an exception faults the
                // returned task.
                _mailListController.ValidateZip();
            });
        }

        // Проверить валиден ли архив почтовых отправлений, который предполагается к отправке на сайт Почты России.
        public Task<bool> IsValid()
        {
            return Task.Run<bool>(() =>
            {
                // Same threading as ValidateZip. The controller's answer is returned as is.
                return _mailListController.IsValid();
            });
        }

        // Отобразить диалог с уведомлением о наличии несохранённых изменений и возвратить результат.
        public Task<bool> ShowConfirmSaveWithoutValidation()
        {
            return Task.Run<bool>(() =>
            {
                var confirmSaveWithouValidation = new Func<IWin32Window, bool>(_mailListController.ShowConfirmSaveWithoutValidation);
                try
                {
                    object result = Invoke(confirmSaveWithouValidation, this);
                    // Stores the answer for CloseForm: agreeing to continue without validation
                    // makes the close report OK, declining makes it Cancel.
                    _isSavedBeforeClose = (bool)result; // Сохраняем, что пользователь разрешил закрытие формы без сохранения изменений.
                    return _isSavedBeforeClose;
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка отображении уведомления о согласии на сохранение изменений в архиве без валидации.", ex);
                    AlertInvoker.Error(this, "Произошла ошибка отображении уведомления о согласии на сохранение изменений в архиве без валидации." + "\r\n\r\n" + ex.Message);
                }
                return false;
            });
        }

        public Task OpenMIRENORGuide()
        {
            return Task.Run(() =>
            {
                // Starts the guide URL built from the MIRENORMain entry with the system's default
                // handler.
                System.Diagnostics.Process.Start(Core.Guide.GuideUrlGenerator.GenerateUrl(Core.Guide.GuidesUrls.MIRENORMain));
            });
        }

        public Task SendCreateNewToRams()
        {
            return Task.Run(() =>
            {
                // The three Send methods differ only in the statistics section passed to the
                // controller. Each runs without Invoke or catch.
                _mailListController.SendStatisticsToRams(Core.RAMS.RAMSStatisticsSections.MIRENORUtilCreateNewArchive);
            });
        }

        public Task SendOpenArchiveToRams()
        {
            return Task.Run(() =>
            {
                _mailListController.SendStatisticsToRams(Core.RAMS.RAMSStatisticsSections.MIRENORUtilOpenArchive);
            });
        }

        public Task SendAddDocumentToRams()
        {
            return Task.Run(() =>
            {
                _mailListController.SendStatisticsToRams(Core.RAMS.RAMSStatisticsSections.MIRENORUtilAddDocument);
            });
        }

        private void InvokeShowError(string errorMessage)
        {
            // Marshals the alert to the UI thread. Callers run on pool threads.
            Invoke(new Action(() =>
            {
                AlertHelper.Error(this, errorMessage);
            }));
        }

        protected override void Dispose(bool disposing)
        {
            // Looked up while webBrowser still exists, because base.Dispose below disposes child
            // controls before the cache folder is removed.
            var process = WebBrowserHelper.GetWebBrowserProcess(webBrowser);

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose( disposing );

            // Removes this instance's cache folder after the browser control is gone.
            WebBrowserHelper.DeleteWebBrowserCacheDir(process, _cacheDir);

            // The null-conditional covers a Dispose that runs when the controller was never
            // assigned.
            _mailListController?.Dispose();
        }

        private void FormMailList_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!_closeNoConfirm)
            {
                // A user close is always cancelled first, and the page's clickClose script decides
                // what happens next. Only a close after CloseForm passes this check.
                e.Cancel = true;
                Invoke(new Action(() =>
                {
                    // Runs the page script on the UI thread. The result of the asynchronous script
                    // call is not awaited.
                    webBrowser.ExecuteScriptAsync("window.app.clickClose();");
                }));
                return;
            }
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMailList));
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
            this.webBrowser.Size = new System.Drawing.Size(1264, 729);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.ZoomFactor = 1D;
            // 
            // FormMailList
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1264, 729);
            this.Controls.Add(this.webBrowser);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(1280, 720);
            this.Name = "FormMailList";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Утилита подготовки писем для Почты России";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMailList_FormClosing);
            this.Load += new System.EventHandler(this.FormMailList_Load);
            ((System.ComponentModel.ISupportInitialize)(this.webBrowser)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
