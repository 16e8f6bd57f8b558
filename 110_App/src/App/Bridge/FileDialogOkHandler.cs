/*
 * Holds an owner window and a validator so that an OpenFileDialog's FileOk event can call the
 * validator with both. If the validator sets Cancel, the dialog stays open.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

#nullable enable
namespace App.Bridge;

internal class FileDialogOkHandler
{
  private IWin32Window? owner;
  private Action<IWin32Window?, OpenFileDialog, CancelEventArgs>? validator;

  public FileDialogOkHandler(IWin32Window? owner, Action<IWin32Window?, OpenFileDialog, CancelEventArgs>? validator)
  {
    this.owner = owner;
    this.validator = validator;
  }

  public void HandleFileOk(object sender, CancelEventArgs e)
  {
    if (!(sender is OpenFileDialog openFileDialog))
      return;
    this.validator?.Invoke(this.owner, openFileDialog, e);
  }
}
