using System.Windows.Forms;

namespace MIRENOR.App.Core.Alert
{
    /// <summary>
    /// Сообщения пользователю о ошибках, вопросах или другой важной информации.
    /// </summary>
    interface IAlert
    {
        /// <summary>
        /// Отобразить информацию.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        void Info(IWin32Window owner, string message);

        /// <summary>
        /// Отобразить ошибку.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        void Error(IWin32Window owner, string message);

        /// <summary>
        /// Отобразить предупреждение.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        void Warning(IWin32Window owner, string message);

        /// <summary>
        /// Отобразить диалог с кнопками <b>Да</b> и <b>Нет</b>.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        /// <returns>Результат выбора пользователя. <b>true</b> если выбор <b>Да</b>, в противном случае <b>false</b>.</returns>
        bool YesNo(IWin32Window owner, string message);

        /// <summary>
        /// Отобразить предупреждающий диалог с кнопками <b>Да</b> и <b>Нет</b>.
        /// </summary>
        /// <param name="owner">Родительское окно, которое владеет этим окном сообщения.</param>
        /// <param name="message">Текст сообщения для отображения.</param>
        /// <returns>Результат выбора пользователя. <b>true</b> если выбор <b>Да</b>, в противном случае <b>false</b>.</returns>
        bool YesNoWarning(IWin32Window owner, string message);
    }
}
