/*
 * Builds a MessageForm2 whose text carries one link, shows it modally over owner, and returns the
 * DialogResult of the button pressed.
 */
using System.Windows.Forms;

namespace Accounts {
    public class MessageBoxHelper {
        public static DialogResult ShowMessage(	
			IWin32Window owner, 
			string text,
			int linkStart, int linkLength, 
			string linkData,
			string caption = null,
			MessageBoxIcon icon = MessageBoxIcon.None,
			MessageBoxButtons buttons = MessageBoxButtons.OK,
			int maxWidth = 450 
		) {
			MessageForm2 form = new MessageForm2( text, linkStart, linkLength, linkData, caption, icon, buttons, maxWidth );
		DialogResult result = DialogResult.None;
			
            // A form shown with ShowDialog is not disposed on close, so the using block releases
            // it.
            using (form) {
                result = form.ShowDialog( owner );
            }

            return result;
        }
    }
}
