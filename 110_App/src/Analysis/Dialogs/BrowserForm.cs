/*
 * The dialog hosts a web page and serves as its script bridge. Load registers the form as the
 * scripting object, and page calls then arrive through the IAsyncTextService methods. Each method
 * does its work with Task.Run: it deserializes JSON claims, hands them to the record cache and
 * returns serialized results. Anything touching the UI, such as message boxes, error reports,
 * closing and cache calls that take the form as owner, is sent back with Invoke. The saved flag,
 * set after certain saves, makes a later user close end with DialogResult.OK. Methods that catch
 * errors report them through the cache and return false or null.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;
using Newtonsoft.Json;
using GARTARO.WebView2Adapter;
using OBVEVO.Domain.Web;
using static App.Resources.StringTable;

namespace Analysis.Dialogs
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class BrowserForm : Form, global::App.Messages.IAsyncTextService
    {
        readonly ILog log = LogManager.GetLogger(typeof(BrowserForm));

        /// <summary>
        /// Создает новый экземпляр класса <see cref="BrowserForm"/>.
        /// </summary>
        /// <param name="recordCache">Кэш записей.</param>
        public BrowserForm(global::App.Messages.RecordCache recordCache)
        {
            this.recordCache = recordCache;
            InitializeComponent();
        }

        void BrowserForm_Load(object sender, EventArgs e)
        {
            // The form is registered as the script object before navigation starts, so the page
            // can reach these methods once it loads; the location comes from PathHelper applied to
            // EnB().
            webView.ObjectForScriptng = this;
            string path = PathHelper.GetPath(EnB());
            // Passing the path through Uri gives it URI form, so a local path becomes a file: URI;
            // a malformed path throws during Load.
            webView.Navigate(new Uri(path).ToString());
        }

        /// <summary>
        /// Получает текущую запись.
        /// </summary>
        /// <returns>Запись в формате JSON.</returns>
        public Task<string> GetTextAsync()
        {
            // Runs on a pool thread and reads the cache there without marshalling; exceptions are
            // not caught and fault the task.
            return Task.Run(new Func<string>(this.SerializeRecord));
        }

        /// <summary>
        /// Получает сведения о процедуре.
        /// </summary>
        /// <param name="value">Не используется.</param>
        /// <returns>Сведения о процедуре в виде массива JSON.</returns>
        public Task<string> GetTextAsync(string value)
        {
            // The argument is ignored and the result is always a one-element JSON array.
            return Task.Run(new Func<string>(this.SerializeProcedureSummary));
        }

        /// <summary>
        /// Сохраняет объект и закрывает форму.
        /// </summary>
        /// <param name="json">Объект в формате JSON.</param>
        /// <returns>Признак успешности сохранения объекта.</returns>
        public Task<bool> ValidateTextAsync(string json)
        {
            string payload = json;
            // Sets OK directly, because it is invoked only after SaveRecord succeeded; saved is
            // not touched here.
            Action closeAction = () => {
                DialogResult = DialogResult.OK;
                Close();
            };
            return Task.Run(() => {
                try
                {
                    global::App.Messages.CreditorClaim claim = Deserialize<global::App.Messages.CreditorClaim>(payload);
                    recordCache.SaveRecord(claim);
                }
                catch (Exception ex)
                {
                    // A parse or save failure is reported with the EYp() text wrapping the
                    // original exception, the form stays open and the page gets false.
                    string message = EYp();
                    this.ReportError(message, new Exception(message, ex));
                    return false;
                }
                // Invoke blocks until Close has run on the UI thread, so true is returned only
                // after the dialog is closing.
                Invoke(closeAction);
                return true;
            });
        }

        /// <summary>
        /// Сохраняет объект и получает новый объект.
        /// </summary>
        /// <param name="json">Объект в формате JSON.</param>
        /// <returns>Новый объект в формате JSON.</returns>
        public Task<string> TranslateTextAsync(string json)
        {
            return Task.Run(() => {
                global::App.Messages.CreditorClaim result = null;
                try
                {
                    global::App.Messages.CreditorClaim claim = Deserialize<global::App.Messages.CreditorClaim>(json);
                    // A null return skips the saved flag and the info message, and Serialize(null)
                    // hands the page the text "null".
                    result = recordCache.SaveAndCreateNew(claim);
                }
                catch (Exception ex)
                {
                    string message = EYp();
                    ReportError(message, new Exception(message, ex));
                    return null;
                }
                if (result != null)
                {
                    // With saved set, a later close by the user is turned into OK by
                    // BrowserForm_FormClosing.
                    saved = true;
                    ShowInfo(EYQ());
                }
                return Serialize(result);
            });
        }

        /// <summary>
        /// Метод обратного вызова, закрывающий форму.
        /// </summary>
        /// <returns>Задача.</returns>
        public Task InitializeAsync()
        {
            // Closes the form; CloseForm returns Invoke's object result, which lets it be passed
            // as a Func<object>.
            return Task.Run(new Func<object>(this.CloseForm));
        }

        /// <summary>
        /// Отображает информационное сообщение.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        /// <returns>Задача.</returns>
        public Task SaveTextAsync(string message)
        {
            // This method and the two below only show a message box; because ShowMessage uses
            // Invoke, each task completes when the user dismisses the box.
            return Task.Run(() => ShowInfo(message));
        }

        /// <summary>
        /// Отображает предупреждение.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        /// <returns>Задача.</returns>
        public Task DeleteTextAsync(string message)
        {
            return Task.Run(() => ShowWarning(message));
        }

        /// <summary>
        /// Отображает сообщение об ошибке.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        /// <returns>Задача.</returns>
        public Task ArchiveTextAsync(string message)
        {
            // Hand is the stop icon, so the page can show error-styled messages.
            return Task.Run(() => ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Hand));
        }

        /// <summary>
        /// Метод обратного вызова, выполняющий сохранение объекта с участием пользователя.
        /// </summary>
        /// <param name="json">Объект в формате JSON.</param>
        /// <returns>Задача, которая возвращает объект в формате JSON либо null.</returns>
        public Task<string> LoadTextAsync(string json)
        {
            return Task.Run(() => {
                try
                {
                    global::App.Messages.CreditorClaim claim = Deserialize<global::App.Messages.CreditorClaim>(json);
                    Func<global::App.Messages.CreditorClaim, IWin32Window, bool> trySave = recordCache.TrySaveRecord;
                    // TrySaveRecord gets the form as owner, so it runs on the UI thread; Invoke
                    // returns object, hence the cast. On true the claim is serialized back,
                    // otherwise the page gets null.
                    if ((bool)Invoke(trySave, claim, this))
                    {
                        return Serialize(claim);
                    }
                    return null;
                }
                catch (Exception ex)
                {
                    // Uses the EYq() text rather than EYp(), and any failure yields null.
                    string message = EYq();
                    ReportError(message, new Exception(message, ex));
                    return null;
                }
            });
        }

        /// <summary>
        /// Метод обратного вызова, выполняющий сохранение и обработку объекта.
        /// </summary>
        /// <param name="json">Объект в формате JSON.</param>
        /// <returns>Задача, которая возвращает сведения о сообщении в формате JSON.</returns>
        public Task<string> ConvertTextAsync(string json)
        {
            return Task.Run(() => {
                global::App.Messages.CreditorClaim claim = null;
                try
                {
                    claim = Deserialize<global::App.Messages.CreditorClaim>(json);
                    recordCache.SaveRecord(claim);
                    // saved is set before processing, so even if ProcessRecord then throws, which
                    // is not caught and faults the task, a user close still returns OK.
                    saved = true;
                }
                catch (Exception ex)
                {
                    string message = EYp();
                    ReportError(message, new Exception(message, ex));
                    return null;
                }
                Func<global::App.Messages.CreditorClaim, IWin32Window, global::App.Messages.MessageInfo2> process = recordCache.ProcessRecord;
                global::App.Messages.MessageInfo2 info = (global::App.Messages.MessageInfo2)Invoke(process, claim, this);
                return Serialize(info);
            });
        }

        /// <summary>
        /// Получает сведения о записи по идентификатору.
        /// </summary>
        /// <param name="id">Идентификатор записи.</param>
        /// <returns>Сведения в формате JSON.</returns>
        public Task<string> FormatTextAsync(string id)
        {
            string idText = id;
            return Task.Run(() => {
                try
                {
                    // A malformed id throws FormatException and a null id throws
                    // ArgumentNullException; both are reported with the EYR() text and give null.
                    Guid recordId = new Guid(idText);
                    global::App.Messages.MessageInfo2 info = recordCache.GetRecordSummary(recordId);
                    return Serialize(info);
                }
                catch (Exception ex)
                {
                    string message = EYR();
                    ReportError(message, new Exception(message, ex));
                    return null;
                }
            });
        }

        private void ShowInfo(string message)
        {
            ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        private void ShowWarning(string message)
        {
            ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        private void ReportError(string message, Exception exception)
        {
            // The cache's error reporting runs on the UI thread with the form as owner, and the
            // calling pool thread waits for it.
            Invoke(new Action(() => recordCache.ReportError(message, exception, this)));
        }

        private void ShowMessage(string message, MessageBoxButtons buttons = MessageBoxButtons.OK, MessageBoxIcon icon = MessageBoxIcon.Asterisk)
        {
            Invoke(new Action(() => {
                // The application's product name is used as the caption of every box.
                MessageBox.Show(this, message, Application.ProductName, buttons, icon);
            }));
        }

        private string Serialize(object value)
        {
            // The same date format from ci() is used for both directions, so dates go out in the
            // format the page is expected to send back.
            JsonSerializerSettings settings = new JsonSerializerSettings() {DateFormatString = ci()};
            return JsonConvert.SerializeObject(value, settings);
        }

        private T Deserialize<T>(string json)
        {
            JsonSerializerSettings settings = new JsonSerializerSettings() {DateFormatString = ci()};
            return JsonConvert.DeserializeObject<T>(json, settings);
        }

        void BrowserForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A modal form closed by its window button has Cancel, and one closed without a
            // decision has None; a result that is already set, such as OK from a save, is kept as
            // it is.
            DialogResult[] openResults = new DialogResult[] {DialogResult.None, DialogResult.Cancel};
            if (saved && e.CloseReason == CloseReason.UserClosing && openResults.Contains(DialogResult) && sender.Equals(this))
            {
                DialogResult = DialogResult.OK;
            }
        }
    }
}
