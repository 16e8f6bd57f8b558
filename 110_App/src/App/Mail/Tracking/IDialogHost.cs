/*
 * Holds a Windows Forms DialogResult that callers read and set.
 */
using System.Windows.Forms;

namespace App.Mail.Tracking
{
	public interface IDialogHost
	{
		DialogResult Result { get; set; }
	}
}
