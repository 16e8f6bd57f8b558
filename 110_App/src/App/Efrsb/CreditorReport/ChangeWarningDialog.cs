/*
 * Shows a modal informational message dialog and reports whether its option was checked.
 */
using System.Windows.Forms;

namespace App.Efrsb.CreditorReport
{
    public class ChangeWarningDialog
    {
        private const string ChangesLostText = "Внесенные ранее изменения в тексте сообщения не сохранятся после применения данных настроек.";

        /// <summary>
        /// The owner may be null. OptionChecked is read after ShowDialog returns, and the dialog is
        /// disposed afterwards.
        /// </summary>
        public static bool ShowChangeWarning(IWin32Window owner = null)
        {
            using (MessageDialog dialog = new MessageDialog(@"Применение настроек проставления даты судебного заседания невозможно в одном или нескольких добавленных сообщениях.", null, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 300))
            {
                dialog.ShowDialog(owner);
                return dialog.OptionChecked;
            }
        }
    }
}
