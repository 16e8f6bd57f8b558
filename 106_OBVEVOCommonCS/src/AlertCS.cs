using System;
using System.Windows.Forms;
using log4net;
using OBVEVO.Common.CS.Forms;

namespace OBVEVO.Common.CS
{
	/// <summary>
	/// The message boxes of the C# libraries: each shows its text over the given owner (or unowned
	/// when the owner is null) under the product's caption and returns the user's answer. Errors are
	/// logged; ShowErrorBox opens the error dialog with the exception's details.
	/// </summary>
	public static class AlertCS
	{
		private static readonly ILog log = LogManager.GetLogger(typeof(AlertCS));

		private static DialogResult Show(IWin32Window owner, string message, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return MessageBox.Show(owner, message, Application.ProductName, buttons, icon);
		}

		public static void Warning(IWin32Window owner, string message)
		{
			Show(owner, message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}

		public static void Info(IWin32Window owner, string message)
		{
			Show(owner, message, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		public static bool YesNo(IWin32Window owner, string message)
		{
			return Show(owner, message, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
		}

		public static bool OkCancelInfo(IWin32Window owner, string message)
		{
			return Show(owner, message, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK;
		}

		/// <summary>Logs the error, then shows the message with the error's own text below it.</summary>
		public static void Error(IWin32Window owner, string message, Exception ex)
		{
			log.Error(message, ex);
			string text = message;
			if (ex != null && !string.IsNullOrEmpty(ex.Message) && ex.Message != message)
				text += Environment.NewLine + Environment.NewLine + ex.Message;
			Show(owner, text, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		public static void ShowErrorBox(IWin32Window owner, Exception exception)
		{
			log.Error(exception.Message, exception);
			using (FormErrorCS form = new FormErrorCS(exception))
			{
				form.ShowDialog(owner);
			}
		}
	}
}
