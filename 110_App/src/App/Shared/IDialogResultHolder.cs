/*
 * Holds a DialogResult value that callers can both read and set.
 */
using System.Windows.Forms;

namespace App.Shared
{
	public interface IDialogResultHolder
	{
		DialogResult Result { get; set; }
	}
}
