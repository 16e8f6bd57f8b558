/*
 * Drives the creditor statement dialog. The dialog is a web page in a WebView2 container, and the
 * page calls this form's public methods as its scripting object. Each call runs on a thread-pool
 * task, exchanges JSON with the page and leaves storage to StatementPropsController. Message
 * boxes, child dialogs and closing are sent back to the UI thread through Invoke. The flag
 * _isCreditorStatementSaved is set by SaveAndCreateNew and OpenEfrsbDemandProps, and CloseForm and
 * FormClosing read it so that a dialog closed after any successful save still reports OK.
 */
using GARTARO.CreditorRegistry.Controllers;
using GARTARO.CreditorRegistry.ExternalInterfaces;
using GARTARO.CreditorRegistry.Models;
using Newtonsoft.Json;
using OBVEVO.Domain.Web;
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;

namespace GARTARO.CreditorRegistry.Forms
{
    /// <summary>
    /// Форма заявления кредитора.
    /// </summary>
    [ComVisible(true)]
    public partial class FormStatementProps : Form, IStatementPropsView
    {
        public FormStatementProps(StatementPropsController controller)
        {
            _ctl = controller;

            InitializeComponent();
        }

        /// <summary>
        /// Логгер.
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(FormStatementProps));

        private StatementPropsController _ctl;

        /// <summary>
        /// Records that a statement has already been stored while the form stays open. It is never
        /// reset, so once any save succeeds the caller receives OK however the form is later
        /// closed.
        /// </summary>
        private bool _isCreditorStatementSaved = false;

        #region Обработчики формы

        private void FormStatementProps_Load(object sender, EventArgs e)
        {
            // Set before Navigate so the page's scripts can reach the form's methods as soon as
            // the page loads.
            WebBrowser.ObjectForScriptng = this;

            string path = PathHelper.GetPath(@"registry.statements.index.html");
            // The resolved path is passed through Uri so the container receives a URI string
            // rather than a bare file path.
            WebBrowser.Navigate(new Uri(path).ToString());
        }

        #endregion

        #region Методы для вызова из js

        public Task<string> GetViewContent()
        {
            // Runs off the UI thread so the page gets a task to await. Reading the controller's
            // statement needs no Invoke because it touches no controls.
            return Task.Run(()=>
            {
                var creditorStatement = _ctl.CreditorStatement;
                return Serialize(creditorStatement);
            });
        }

        public Task<string> GetProcedures(string query)
        {
            return Task.Run(()=>
            {
                var procedureInfo = _ctl.GetCurrentProcedureInfo();
                var procedureInfoStr = Serialize(procedureInfo);
                // Wraps the single procedure object in brackets, so {…} becomes [{…}]. The page
                // receives a one-element JSON array.
                return $"[{procedureInfoStr}]";
            });
        }

        public Task<bool> Save(string statementJson)
        {
            return Task.Run(()=>
            {
                // A deserialization or save failure shows the error and returns false. The form
                // stays open so the user can retry.
                try
                {
                    var statementInfo = Deserialize<CreditorStatementInfo>(statementJson);
                    _ctl.Save(statementInfo);
                }
                catch(Exception ex)
                {
                    var errorStr = "Произошла ошибка при сохранении заявления кредитора, попробуйте сохранить его повторно.";
                    InvokeShowError(errorStr, new Exception(errorStr, ex));

                    return false;
                }

                // Closing has to happen on the UI thread. Invoke blocks this task until the form
                // has set OK and closed, so true is returned only afterwards.
                Invoke(new Action(()=>
                {
                    DialogResult = DialogResult.OK;
                    Close();
                }));

                return true;
            });
        }

        public Task<string> SaveAndCreateNew(string statementJson)
        {
            return Task.Run(()=>
            {
                CreditorStatementInfo creditorStatementInfo = null;
                try
                {
                    var statementInfo = Deserialize<CreditorStatementInfo>(statementJson);
                    creditorStatementInfo = _ctl.SaveAndCreateNew(statementInfo);
                }
                catch (Exception ex)
                {
                    var errorStr = "Произошла ошибка при сохранении заявления кредитора, попробуйте сохранить его повторно.";
                    InvokeShowError(errorStr, new Exception(errorStr, ex));

                    return null;
                }

                // A null result from the controller leaves the flag unchanged and shows no
                // message. Serialize then sends the JSON text "null" to the page.
                if (creditorStatementInfo != null)
                {
                    _isCreditorStatementSaved = true;
                    InvokeShowInfo("Заявление кредитора успешно сохранено.");
                }

                return Serialize(creditorStatementInfo);
            });
        }

        public Task CloseForm()
        {
            return Task.Run(()=>
            {
                // Invoke blocks until the close has run on the UI thread. The form returns OK only
                // if an earlier call stored the statement, otherwise the existing DialogResult is
                // kept.
                return Invoke(new Action(()=>
                {
                    if (_isCreditorStatementSaved)
                    {
                        DialogResult = DialogResult.OK;
                    }
                    Close();
                }));
            });
        }

        public Task ShowInfo(string messageText)
        {
            return Task.Run(()=>
            {
                InvokeShowInfo(messageText);
            });
        }

        public Task ShowWarning(string messageText)
        {
            return Task.Run(()=>
            {
                InvokeShowWarning(messageText);
            });
        }

        public Task ShowError(string messageText)
        {
            return Task.Run(()=>
            {
                // Uses a plain error message box, not the controller's error display, because
                // there is no exception to pass along.
                InvokeShowMessage(messageText, MessageBoxButtons.OK, MessageBoxIcon.Error);
            });
        }

        public Task<string> OpenFormRevocationMark(string statementJson)
        {
            return Task.Run(()=>
            {
                try
                {
                    var statementInfo = Deserialize<CreditorStatementInfo>(statementJson);
                    // Wrapping the controller method in a delegate lets Invoke run its modal
                    // dialog on the UI thread with this form as owner. Invoke returns the bool
                    // boxed, hence the cast.
                    var function = new Func<CreditorStatementInfo, IWin32Window, bool>(_ctl.OpenFormRevocationMark);
                    var isSaved = (bool)Invoke(function, statementInfo, this);
                    
                    if (isSaved)
                    {
                        // The same statementInfo object that was handed to the dialog is
                        // serialized back to the page.
                        return Serialize(statementInfo);
                    }

                    return null;
                }
                catch (Exception ex)
                {
                    var errorStr = "Произошла ошибка при работе с формой \"Работа с заявленным требованием\".";
                    InvokeShowError(errorStr, new Exception(errorStr, ex));

                    return null;
                }
            });
        }

        public Task<string> OpenEfrsbDemandProps(string statementJson)
        {
            return Task.Run(()=>
            {
                CreditorStatementInfo statementInfo = null;
                try
                {
                    // The statement is stored, and the flag set, before the EFRSB dialog opens. If
                    // storing fails, the dialog is never shown and the page gets null.
                    statementInfo = Deserialize<CreditorStatementInfo>(statementJson);
                    _ctl.Save(statementInfo);
                    _isCreditorStatementSaved = true;
                }
                catch(Exception ex)
                {
                    var errorStr = "Произошла ошибка при сохранении заявления кредитора, попробуйте сохранить его повторно.";
                    InvokeShowError(errorStr, new Exception(errorStr, ex));

                    return null;
                }

                var function = new Func<CreditorStatementInfo, IWin32Window, CreditorStatementEfrsbInfo>(_ctl.OpenEfrsbDemandProps);
                var efrsbInfo = (CreditorStatementEfrsbInfo)Invoke(function, statementInfo, this);
                return Serialize(efrsbInfo);
            });
        }

        public Task<string> GetEfrsbMessageInfo(string statementIdStr)
        {
            return Task.Run(()=>
            {
                try
                {
                    // A malformed id string makes the Guid constructor throw. The catch below then
                    // reports it and returns null.
                    var statementId = new Guid(statementIdStr);
                    var efrsbInfo = _ctl.GetEfrsbInfo(statementId);
                    return Serialize(efrsbInfo);
                }
                catch(Exception ex)
                {
                    var errorStr = "Произошла ошибка при получении данных связанного сообщения ЕФРСБ.";
                    InvokeShowError(errorStr, new Exception(errorStr, ex));
                    return null;
                }
            });
        }

        #endregion

        #region Закрытые методы

        /// <summary>
        /// Показать сообщение в Task.
        /// </summary>
        private void InvokeShowInfo(string messageText)
        {
            InvokeShowMessage(messageText, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Показать предупреждение в Task.
        /// </summary>
        private void InvokeShowWarning(string messageText)
        {
            InvokeShowMessage(messageText, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Показывает ошибку исключения в потоке Task.
        /// </summary>
        private void InvokeShowError(string messageText, Exception ex)
        {
            // Showing the error is left to the controller, with this form as owner. Invoke keeps
            // the calling task waiting until the message is dismissed.
            Invoke(new Action(() =>
            {
                _ctl.ShowError(messageText, ex, this);
            }));
        }

        /// <summary>
        /// Показать сообщение в Task.
        /// </summary>
        private void InvokeShowMessage(string messageText, MessageBoxButtons buttons = MessageBoxButtons.OK,
            MessageBoxIcon icon = MessageBoxIcon.Information)
        {
            Invoke(new Action(()=>
            {
                // The application's product name is used as the caption for every message shown by
                // this form.
                MessageBox.Show(this, messageText, Application.ProductName, buttons, icon);
            }));
        }

        /// <summary>
        /// Сериализация объекта в JSON строку.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        private string Serialize(object obj)
        {
            // Dates are written as day.month.year, so day 5 of month 3 becomes "05.03." plus a
            // four-digit year. The time of day is not written.
            var settings = new JsonSerializerSettings()
            {
                DateFormatString = "dd.MM.yyyy"
            };

            var json = JsonConvert.SerializeObject(obj, settings);

            return json;
        }

        /// <summary>
        /// Десериализация объекта из JSON строки.
        /// </summary>
        private T Deserialize<T>(string json)
        {
            var settings = new JsonSerializerSettings()
            {
                DateFormatString = "dd.MM.yyyy"
            };

            // Uses the same date format as Serialize so dates round-trip with the page. Malformed
            // JSON throws, and each caller above catches and reports it.
            var value = JsonConvert.DeserializeObject<T>(json, settings);

            return value;
        }

        #endregion

        private void FormStatementProps_FormClosing(object sender, FormClosingEventArgs e)
        {
            // None and Cancel are the results a plain close would otherwise leave. After a save
            // they are replaced by OK so the caller knows data changed.
            var cancelResults = new DialogResult[] {DialogResult.None, DialogResult.Cancel};
            // Applies only to a user-initiated close of this form itself. A result already set to
            // OK or anything else is left alone.
            if (_isCreditorStatementSaved && e.CloseReason == CloseReason.UserClosing
                    && cancelResults.Contains(DialogResult) && sender.Equals(this))
            {
                DialogResult = DialogResult.OK;
            }
        }
    }
}
