using System.Windows.Forms;

namespace MIRENOR.App.Core.Alert
{
    /// <summary>
    /// Сообщения пользователю о ошибках, вопросах или другой важной информации.
    /// </summary>
    class Alert : IAlert
    {
        /// <summary>
        /// Отобразить информацию.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        public void Info(IWin32Window owner, string message)
        {
            // The product name is used as the title of every message box.
            MessageBox.Show(owner, message, Application.ProductName,
                MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Отобразить ошибку.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        public void Error(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Application.ProductName,
                MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>
        /// Отобразить предупреждение.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        public void Warning(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Application.ProductName,
                MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Отобразить диалог с кнопками <b>Да</b> и <b>Нет</b>.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        /// <returns>Результат выбора пользователя. <b>true</b> если выбор <b>Да</b>, в противном случае <b>false</b>.</returns>
        public bool YesNo(IWin32Window owner, string message)
        {
            // Closing the dialog without choosing counts as No.
            DialogResult res = MessageBox.Show(owner, message, Application.ProductName,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            return res == DialogResult.Yes ? true : false;
        }

        /// <summary>
        /// Отобразить предупреждающий диалог с кнопками <b>Да</b> и <b>Нет</b>.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        /// <returns>Результат выбора пользователя. <b>true</b> если выбор <b>Да</b>, в противном случае <b>false</b>.</returns>
        public bool YesNoWarning(IWin32Window owner, string message)
        {
            DialogResult res = MessageBox.Show(owner, message, Application.ProductName,
                MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

            return res == DialogResult.Yes ? true : false;
        }
    }
}
