/*
 * Shows a modal warning that earlier manual edits to the message text are lost when the settings
 * are applied, and reports whether the user asked not to see it again.
 */
using System.Windows.Forms;

namespace Interop.Elrolor.Controller
{
    public class MessageWithCheckBoxController
    {
        private const string EditWarningText = "Внесенные ранее изменения в тексте сообщения не сохранятся после применения данных настроек.";

        public static bool ShowInfoAboutEditMessageByUser(IWin32Window owner = null)
        {
            using (var dialog = new A.CheckBoxMessageDialog(EditWarningText, null, MessageBoxIcon.Asterisk, MessageBoxButtons.OK, 300))
            {
                dialog.ShowDialog(owner);

                // The flag is read inside the using block, before the dialog is disposed.
                return dialog.DontShowAgain;
            }
        }
    }
}
