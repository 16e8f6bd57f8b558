/*
 * A TextWriter that shows written text in a small ProgressDialog form instead of a stream. Each
 * Write overload reduces to Write(string), which queues the dialog's ShowMessage on the form's own
 * thread through BeginInvoke. Text reaches the form only after ShowDialog has shown it and while
 * it is not yet disposed; text written before or after that is dropped. Title maps to the form
 * caption, and Close closes the form.
 */
using System;
using System.Text;
using System.IO;
using System.Windows.Forms;
using log4net;

namespace AMAOfficeAddinInstaller
{
    /// <summary>
    /// Маленькое окошко c сообщением. Используется для оповещения пользователя о ходе работы на экране.
    /// </summary>
    public class ProgressDialogMessageWriter : TextWriter
    {
        public override Encoding Encoding
        {
            get
            {
                // Reports the OEM code page of the current thread's culture, the same page
                // GetProcessStartInfo uses to decode RegAsm and CasPol output.
                int page = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.OEMCodePage;
                return System.Text.Encoding.GetEncoding(page);
            }
        }

        private static readonly ILog _log = LogManager.GetLogger(typeof(ProgressDialogMessageWriter));

        private ProgressDialog _pDlg = null;
        /// <summary>
        /// Конструктор класса
        /// </summary>
        public ProgressDialogMessageWriter()
        {
            _pDlg = new ProgressDialog();
            _pDlg.Text = string.Empty;
            _pDlg.StartPosition = FormStartPosition.CenterScreen;
        }

        /// <summary>
        /// Заголовок
        /// </summary>
        public string Title
        {
            get { return _pDlg.Text; }
            set { _pDlg.Text = value; }
        }

        /// <summary>
        /// Показать диалоговое окно
        /// </summary>
        public void ShowDialog()
        {
            _pDlg.Show();
        }

        /// <summary>
        /// Закрыть диалоговое окно
        /// </summary>
        public void CloseD()
        {
            _pDlg.Close();
        }

        /// <inheritdoc cref="CloseD" />
        public override void Close()
        {
            CloseD();
        }

        /// <summary>
        /// Показать текст сообщения
        /// </summary>
        /// <param name="message">Сообщение</param>
        public override void Write(string message)
        {
            ShowMessageAsync(message);
        }

        /// <inheritdoc cref="Write(string)" />
        public override void Write(string format, params object[] args)
        {
            // Formats first, so a message such as "{0,-20}{1,-40}" arrives at Write(string)
            // already padded.
            Write(string.Format(format, args));
        }

        /// <inheritdoc cref="Write(string)" />
        public override void WriteLine(string message)
        {
            Write(message + Environment.NewLine);
        }

        /// <inheritdoc cref="Write(string, Object[])" />
        public override void WriteLine(string format, params object[] args)
        {
            // The newline is added to the format before formatting, so the form receives one
            // finished line per call.
            string tempFormat = format + Environment.NewLine;
            Write(string.Format(tempFormat, args));
        }

        private void ShowMessageAsync(string message)
        {
            if (DialogIsAlive())
            {
                Action<string> deleg = _pDlg.ShowMessage;
                // BeginInvoke returns without waiting, so the worker thread from
                // StartActionAndWait is not blocked while the UI thread draws the message.
                _pDlg.BeginInvoke(deleg, new object[] {message});
            }
        }

        private bool DialogIsAlive()
        {
            // The handle exists only after Show, so this check drops messages written before the
            // dialog appears instead of marshalling them to a form without a window.
            return _pDlg != null && !_pDlg.IsDisposed && _pDlg.IsHandleCreated;
        }
    }
}
