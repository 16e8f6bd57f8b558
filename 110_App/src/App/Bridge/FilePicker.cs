/*
 * Shows a single-file open dialog filtered to a list of allowed extensions. The FileOk handler
 * checks the extension before the dialog closes. For an unlisted extension it asks the user, keeps
 * the dialog open on refusal and sets acceptedAnyway on approval. PickFile returns the chosen
 * name, or an empty string if the first dialog is cancelled.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using App.Browser;
using App.DocumentScanning;
using App.Resources;

#nullable enable
namespace App.Bridge;

internal class FilePicker
{
  private string[] allowedExtensions = new string[4]
  {
    StringTable.BLU(),
    StringTable.aai(),
    StringTable.aaJ(),
    StringTable.aaK()
  };
  private IConfirmDialog notifier = new MessageDialogAdapter();
  /// <summary>
  /// Set in ValidateSelectedFile and not cleared anywhere in this class.
  /// </summary>
  private bool acceptedAnyway;

  public string[] AllowedExtensions
  {
    get => this.allowedExtensions;
    set => this.allowedExtensions = value;
  }

  public IConfirmDialog Notifier
  {
    get => this.notifier;
    set => this.notifier = value;
  }

  public string PickFile(IWin32Window? owner = null)
  {
    string fileName = string.Empty;
    using (OpenFileDialog ofd = new OpenFileDialog())
    {
      ofd.RestoreDirectory = true;
      string extensions = this.JoinExtensions(this.AllowedExtensions);
      ofd.Filter = StringTable.bfs() + extensions + StringTable.bfT();
      ofd.Multiselect = false;
      ofd.CheckFileExists = true;
      ofd.CheckPathExists = true;
      ofd.AutoUpgradeEnabled = true;
      FileDialogOkHandler handler = new FileDialogOkHandler(owner, new Action<IWin32Window?, OpenFileDialog, CancelEventArgs>(this.ValidateSelectedFile));
      ofd.FileOk += new CancelEventHandler(handler.HandleFileOk);
      while (ofd.ShowDialog(owner) == DialogResult.OK)
      {
        fileName = ofd.FileName;
        // Leaves the loop when the file passed the check or the user accepted an unlisted
        // extension; otherwise the dialog is shown again.
        if (this.IsAllowedExtension(fileName) || this.acceptedAnyway)
          break;
      }
      ofd.FileOk -= new CancelEventHandler(handler.HandleFileOk);
    }
    return fileName;
  }

  protected virtual bool IsAllowedExtension(string fileName)
  {
    // GetExtension keeps the leading dot and the result is lowercased, so a list entry matches
    // only if it is written in that form. A file with no extension yields an empty string.
    return this.AllowedExtensions.Contains<string>(Path.GetExtension(fileName).ToLower());
  }

  protected string JoinExtensions(string[] extensions)
  {
    return string.Join(StringTable.aeE(), extensions.Select<string, string>(extension => StringTable.Oc() + extension));
  }

  protected virtual void ValidateSelectedFile(
    IWin32Window? owner,
    OpenFileDialog? dialog,
    CancelEventArgs? e)
  {
    if (this.IsAllowedExtension(dialog.FileName))
      return;
    string upper = string.Join(StringTable.LocalText487(), this.AllowedExtensions).ToUpper();
    if (!this.Notifier.Confirm(owner, StringTable.bft() + upper + StringTable.bfU()))
    {
      e.Cancel = true;
    }
    else
    {
      this.acceptedAnyway = true;
    }
  }
}
