/*
 * Gathers the application's message boxes and error dialogs as static methods, most titled with
 * Application.ProductName, with confirm methods returning true only for Yes or OK. Error paths log
 * through one shared log4net logger. ShowExceptionDialog also raises the UnhandledException event
 * after the user presses OK in ExceptionDialog. Subscribers live in one static delegate field that
 * is updated without locks.
 */
using System;

using System.Runtime.CompilerServices;

using System.Windows.Forms;

using System.Diagnostics;

using Microsoft.VisualBasic;

using log4net;

using System.Drawing;

using System.Runtime.InteropServices;



namespace AmaCore;



	[ComVisibleAttribute(true)]
	public sealed class MessageDisplay
	{
        /// <summary>
        /// Backing delegate for UnhandledException; it is null while nobody is subscribed.
        /// </summary>
        private static EventHandler unhandledException;
        private static ILog logger = LogManager.GetLogger(typeof(MessageDisplay));


        public static event EventHandler UnhandledException

        {

            add

            {
                // Lock-free add: read the field, combine, and swap the result in only if the field
                // still holds what was read. If another thread changed it meanwhile,
                // CompareExchange returns the newer value and the loop retries with it, so no
                // subscription is lost.
                EventHandler current = unhandledException;
                EventHandler expected;
                do

                {
                    expected = current;
                    EventHandler combined = (EventHandler)System.Delegate.Combine(expected, value);

                    current = global::System.Threading.Interlocked.CompareExchange(ref unhandledException, combined, expected);
                }
                while (current != expected);

            }



            remove

            {
                // Same retry loop as add; Delegate.Remove yields null once the last handler goes,
                // and removing a handler that was never added leaves the list unchanged.
                EventHandler current = unhandledException;
                EventHandler expected;
                do

                {
                    expected = current;
                    EventHandler reduced = (EventHandler)System.Delegate.Remove(expected, value);

                    current = global::System.Threading.Interlocked.CompareExchange(ref unhandledException, reduced, expected);
                }
                while (current != expected);

            }
        }


        public static void ShowExceptionDialog(string message, System.Exception error, IWin32Window owner = null)
        {
            var dialog = new ExceptionDialog(message, error);
            // Only an OK result raises the event; any other result just closes the dialog.
            if (dialog.ShowDialog(owner) == DialogResult.OK)
            {
                // Copying to a local stops a concurrent remove from nulling the field between the
                // check and the call.
                var handler = unhandledException;
                if (handler != null)

                {
                    // The sender is null because the class is static, and IsTerminating false
                    // tells handlers the process is not ending.
                    handler(null, new global::System.UnhandledExceptionEventArgs(error, false));
                }

            }
        }


		public static void LogAndShowError(IWin32Window owner, string message, Exception error)
		{
			// The box appears only when error is non-null and error logging is enabled; the
			// non-short-circuit & evaluates both sides even when error is null.
			var shouldShow = (global::Microsoft.VisualBasic.Information.IsNothing(error) == false) & logger.IsErrorEnabled;

			if (shouldShow)
			{
				logger.Error(message, error);

				MessageBox.Show(owner, message + global::App.Resources.StringTable.ErrorDetailsSeparator() + error.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
		}


        /// <summary>
        /// ShowError, ShowWarning and ShowInformation differ only in icon (Hand, Exclamation,
        /// Asterisk); each shows one OK box titled with the product name.
        /// </summary>
        public static void ShowError(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }


		public static void ShowWarning(IWin32Window owner, string message)

		{
			MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}
        public static void ShowWarningWithCaption(IWin32Window owner, string message, string caption)
        {
            MessageBox.Show(owner, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }


        public static void ShowInformation(IWin32Window owner, string message)
        {
            MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
        /// <summary>
        /// Logs the exception first, then shows only its Message.
        /// </summary>
        public static void ShowException(IWin32Window owner, Exception error)
        {
            logger.Error(error);

            MessageBox.Show(owner, error.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }


        public static bool ConfirmWithIcon(IWin32Window owner, string message, Icon icon)
        {
            // The owner argument is not used for this dialog; it shows in the taskbar with the
            // given icon, and only Yes counts as confirmation.
            DialogResult result = new ConfirmDialog(Application.ProductName, message) {ShowInTaskbar = true, Icon = icon}.ShowDialog();

            return result == DialogResult.Yes;
        }
        /// <summary>
        /// These Yes/No and OK/Cancel variants map only Yes or OK to true; any other button returns
        /// false.
        /// </summary>
        public static bool ConfirmYesNo(IWin32Window owner, string message)

        {
            var result = MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            return result == DialogResult.Yes;
        }
        public static bool ConfirmYesNoWithCaption(IWin32Window owner, string message, string caption)
        {
            var result = MessageBox.Show(owner, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            return result == DialogResult.Yes;
        }


        public static bool ConfirmWarning(IWin32Window owner, string message)
        {
            var result = MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);

            return result == DialogResult.Yes;
        }
        public static bool ConfirmOkCancel(IWin32Window owner, string message)
        {
            var result = MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question);
            return result == DialogResult.OK;
        }
        public static bool ConfirmOkCancelInfo(IWin32Window owner, string message)
        {
            var result = MessageBox.Show(owner, message, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
            return result == DialogResult.OK;
        }
        /// <summary>
        /// Both general messages go through ShowInformation, owned by the process main window.
        /// </summary>
        public static void ShowGeneralError()
        {
            ShowInformation(GetMainWindow(), global::App.Resources.StringTable.GeneralErrorMessage());
        }
        public static void ShowGeneralWarning()
        {
            ShowInformation(GetMainWindow(), global::App.Resources.StringTable.GeneralWarningMessage());
        }
        /// <summary>
        /// Uses the exception's Message as the dialog text, so the OK-triggered event still fires.
        /// </summary>
        public static void ShowExceptionMessage(Exception error, IWin32Window owner = null)
        {
            ShowExceptionDialog(error.Message, error, owner);
        }
        private static Control GetMainWindow()
        {
            // Control.FromHandle gives null when the main window handle belongs to no control
            // here, and the box then opens without an owner.
            return Control.FromHandle(Process.GetCurrentProcess().MainWindowHandle);
        }

        private MessageDisplay()
        {
        }
    }
