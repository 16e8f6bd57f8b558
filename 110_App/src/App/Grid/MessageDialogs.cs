/*
 * Static helpers that show Windows Forms message boxes and exception dialogs titled with
 * Application.ProductName, and log errors through log4net when an exception is given. The ask and
 * confirm methods turn the pressed button into a bool.
 */
namespace App.Grid
{
    using App.Core2;
    using App.Resources;
    using log4net;
    using System;
    using System.Windows.Forms;

    public sealed class MessageDialogs
    {
        private static ILog log = LogManager.GetLogger(typeof(MessageDialogs));

        public static void ShowError(string message, Exception exception)
        {
            ShowErrorWithOwner(null, message, exception);
        }

        public static void ShowErrorWithOwner(IWin32Window owner, string message, Exception exception)
        {
            // Logging needs both a non-null exception and the error level enabled. A null
            // exception still shows the box, and exception?.Message then adds nothing after
            // StringTable.Kl().
            if ((exception != null) && log.IsErrorEnabled)
            {
                log.Error(message, exception);
            }
            MessageBox.Show(owner, message + StringTable.Kl() + exception?.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }

        public static void ShowWarning(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        public static void ShowInfo(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        public static bool AskYesNo(IWin32Window owner, string message)
        {
            // True only for Yes; any other result counts as no.
            return (MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes);
        }

        public static bool ConfirmOkCancel(IWin32Window owner, string message)
        {
            // True only for OK, so Cancel or closing the box gives false.
            return (MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK);
        }

        public static bool ConfirmOkCancelInfo(IWin32Window owner, string message)
        {
            return (MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) == DialogResult.OK);
        }

        public static void ShowLastMessage()
        {
            ShowInfo(null, StringTable.KM());
        }

        public static void ShowExceptionDialog(Exception exception)
        {
            // ShowDialog blocks until the dialog closes. The owned variant passes owner to
            // ShowDialog, and the optional variant passes option to the dialog's constructor.
            new ExceptionDialog(exception).ShowDialog();
        }

        public static void ShowExceptionDialogOwned(IWin32Window owner, Exception exception)
        {
            new ExceptionDialog(exception).ShowDialog(owner);
        }

        public static void ShowExceptionDialogOptional(Exception exception, bool option)
        {
            new ExceptionDialog(exception, option).ShowDialog();
        }

        /// <summary>
        /// Private, so the class serves only as a holder for static methods.
        /// </summary>
        private MessageDialogs()
        {
        }
    }
}
