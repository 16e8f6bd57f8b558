/*
 * Implements IConfirmDialog by passing the owner and text to MessageDialogs' info and yes/no
 * dialogs.
 */
using System.Windows.Forms;
using App.DocumentScanning;
using App.Grid;

namespace App.Browser;

internal class MessageDialogAdapter : IConfirmDialog
{
  public void ShowMessage(IWin32Window owner, string text) => MessageDialogs.ShowInfo(owner, text);

  public bool Confirm(IWin32Window owner, string text) => MessageDialogs.AskYesNo(owner, text);
}
