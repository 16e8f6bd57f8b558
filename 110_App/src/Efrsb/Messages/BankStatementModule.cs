/*
 * Connects the bank statement window to the application: the module opens the window modally, and
 * each binding it creates serves the window's callbacks. Those callbacks cover statistics events,
 * proxy settings, WebView2 data folder, error reporting and generated documents. For statement
 * accounting, the binding looks up the selected debtor's row, then shows TransactionForm2 on the
 * owner form's UI thread. The user's choices in that dialog become the returned result, and a
 * follow-up ControlPersonCache record is written when the user moves on. Calls that touch UI go
 * through _owner.Invoke, so the owner form must have a live handle for them.
 */
using System;
using System.IO;
using System.Windows.Forms;
using valvinia.mod.rmyf;
using Accounting;
using AmaCore;
using App.Calendar2;
using App.Resources;
using Reporting2;

namespace Efrsb.Messages
{
    public class BankStatementModule : valvinia.mod.rmyf.Module
    {
        /// <summary>
        /// Read only when a binding is built, so assigning a new delegate later does not reach
        /// bindings that already exist.
        /// </summary>
        public static Action<string, string, string> caught_exception;

        public static void OpenBankStatementWindow(Form form, string title, Guid requestId, Guid procedureId, IShellWindow controller)
        {
            // The window supplies the connection c; the lambda builds one binding per connection
            // and copies the current caught_exception into it.
            Открыть_форму_работы_с_банковскими_выписками_модально(title, c => new BankStatementBinding(form, c, requestId, procedureId, controller)
                { exceptionCallback = caught_exception });
        }
    }

    public class BankStatementBinding : valvinia.mod.rmyf.bind_ama.Tested_over_ama_db
    {
        private IShellWindow _controller;
        /// <summary>
        /// Used both as the Invoke target for UI work and as the parent of the transaction dialog.
        /// </summary>
        private Form _owner;
        public Action<string, string, string> exceptionCallback;

        /// <summary>
        /// Indexed by the integer value of Событие_для_статистического_учёта, so entry order must
        /// match the enum order.
        /// </summary>
        private static readonly DocumentCode[] statisticsCodes =
        {
            DocumentCode.BankStatementEvent1,
            DocumentCode.BankStatementEvent2,
            DocumentCode.BankStatementEvent3,
            DocumentCode.BankStatementEvent4,
            DocumentCode.BankStatementEvent5,
            DocumentCode.BankStatementEvent6,
            DocumentCode.BankStatementEvent7
        };

        public override string userDataFolder_для_WebView2()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.WebViewFolderName());
        }

        private static DocumentCode? GetStatisticsCode(Событие_для_статистического_учёта событие)
        {
            // For example, an event whose value is 3 maps to BankStatementEvent4, while 7 or a
            // negative value falls outside the seven entries and yields null.
            var index = (int)событие;
            if (index < 0 || index >= statisticsCodes.Length)
                return null;

            return statisticsCodes[index];
        }

        public override void зарегистрировать(Событие_для_статистического_учёта событие)
        {
            var code = GetStatisticsCode(событие);
            // Events with no mapped code are dropped without any record.
            if (code.HasValue)
            {
                ControlPersonCache.GetInstance().QueueSave(StringTable.DefaultText(), StringTable.DefaultText(), StringTable.DefaultText(), code.Value);
            }
        }

        public override bool использовать_параметры_прокси(ref string host, ref int port, ref string user, ref string password)
        {
            var settings = AppConfig.GetInstance();
            // When the flag is off the ref arguments are left as passed in, and false tells the
            // caller not to use them.
            if (!settings.UseSystemProxy)
                return false;

            host = settings.ProxyHost;
            port = settings.ProxyPort;
            user = settings.ProxyUser;
            password = settings.ProxyPassword;
            return true;
        }

        /// <summary>
        /// One generator serves every generated document of this binding; its Owner and RequestId
        /// are filled in by the constructor.
        /// </summary>
        private FileDocumentGenerator2 documentGenerator = new FileDocumentGenerator2();

        public BankStatementBinding(
            Form owner, 
            valvinia.db.IConnection dbWorkConnection, 
            Guid currentRequestId, 
            Guid currentProcedureId,
            IShellWindow controller)
            : base(dbWorkConnection, currentRequestId, currentProcedureId, () => gartaro.ConfigurationManager.AppSettings)
        {
            _owner = owner;
            _controller = controller;
            documentGenerator.Owner = owner;
            documentGenerator.RequestId = currentRequestId;
        }

        public override Результат_учёта_банковской_выписки запустить_модальный_учёт_банковской_выписки(
            valvinia.mod.rmyf.select2.baccount.Item selectedItem,
            string content,
            string bankAbv,
            string bankId)
        {
            valvinia.db.IDialect dialect = m_connection;
            // The debtor id from the selected item is not concatenated here; it is passed
            // separately as a boxed parameter.
            var sql = "select id from ama.ru_auer_ebo_data_model__DebtorInfo where fldbankruptentityid=" +
                      dialect.is_false(StringTable.FirstFlagColumn()) +
                      " and fldbankruptentitytype=" + dialect.is_false(StringTable.SecondFlagColumn()) + " and fldisactual=";

            var key = m_connection.execute_query(sql, new Box<string>(selectedItem.должник.id));
            var newUPD = new Результат_учёта_банковской_выписки();
            // Exactly one row is required; zero or several rows (say 2) give ok = false with the
            // count in the message, and no dialog is shown.
            if (key.Count != 1)
            {
                newUPD.ok = false;
                newUPD.message =
                    $"НАЙДЕНО {key.Count}о должников с ID = '{selectedItem.должник.id}'";

                return newUPD;
            }

            newUPD.ok = true;
            // The row is read through dynamic, so a missing or non-Guid id column fails only at
            // run time.
            Guid debtorId = ((dynamic)key[0]).id;
            // Control.Invoke blocks until the delegate finishes, so the flags set inside are
            // already final when newUPD is returned below.
            _owner.Invoke(new MethodInvoker(() =>
            {
                var connection = m_connection.dbconnection();
                using (var form = new TransactionForm2(m_current_user_id, debtorId, connection, _controller))
                {
                    form.ShowPendingFile(bankId);
                    form.StartPosition = FormStartPosition.CenterParent;
                    var dialogResult = form.ShowDialog(_owner);
                    // Only DialogResult.Yes means moving to the next statement; any other result
                    // leaves the flag false.
                    if (dialogResult == DialogResult.Yes)
                        newUPD.Перейти_к_следующей_выписке = true;

                    // Read after ShowDialog returns but before the using block disposes the form.
                    newUPD.Отметить_как_учтённую = form.DontShowAgainCheckBox.Checked;
                }

                // The follow-up record is written only when moving on; the checkbox chooses
                // between the accounting and cancel-accounting codes.
                if (newUPD.Перейти_к_следующей_выписке)
                {
                    DocumentCode мотив = newUPD.Отметить_как_учтённую ? DocumentCode.Учёт_банковской_выписки :
                         DocumentCode.Отмена_учёта_банковской_выписки;
                    ControlPersonCache.GetInstance().ProcessById(connection, debtorId, мотив, null);
                }
            }));

            return newUPD;
        }

        public override void Зарегистрировать_Exception(string msg, string module_name, string stack_trace)
        {
            // Without a callback, exceptions reported by the window are ignored; with one, it runs
            // on the owner's UI thread.
            if (exceptionCallback != null)
            {
                _owner.Invoke(new MethodInvoker(() =>
                {
                    exceptionCallback(msg, module_name, stack_trace);
                }));
            }
        }

        public override void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string путь, string наименование, bool открыть = false)
        {
            // Generated documents are forwarded to the shared generator, which already carries the
            // owner form and request id.
            documentGenerator.учесть_сгенерированный_документ(процедура, путь, наименование, открыть);
        }
    }
}
