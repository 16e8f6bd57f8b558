/*
 * Shows a fixed information warning in a modal dialog with a checkbox and returns whether the user
 * chose not to see it again.
 */
using System.Windows.Forms;
using App.Declension.Extensions;

namespace Interop.Elrolor.Controller
{
    public class MessageWithCheckBoxController
    {
        private const string MessageTextWarningAboutPatternChange =
            "Внесенные ранее изменения в тексте сообщения не сохранятся после применения данных настроек.";

        public static bool ShowInfoAboutEditMessageByUser(IWin32Window owner = null)
        {
            const string _messageText = MessageTextWarningAboutPatternChange;

            const string _checkBoxText = null;

            const MessageBoxIcon _icon = MessageBoxIcon.Information;

            const MessageBoxButtons _buttons = MessageBoxButtons.OK;

            const int _width = 300;

            // The dialog is modal, so DontShowAgain is read after the user closes it and before
            // disposal.
            using (var messageBox = new MessageDialogs.CheckBoxMessageDialog(_messageText, _checkBoxText, _icon, _buttons, _width))
            {
                messageBox.ShowDialog(owner);

                return messageBox.DontShowAgain;
            }
        }
    }
}
