using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Dialogs
{
	/// <summary>
	/// The folder picker the forms open to choose where documents are saved: a title, the root of
	/// the tree and the folder selected first; the chosen folder is read back from SelectedPath.
	/// </summary>
	public class FolderBrowserDialogEx : Component
	{
		public string Title { get; set; } = string.Empty;
		public Environment.SpecialFolder RootFolder { get; set; } = Environment.SpecialFolder.Desktop;
		public string SelectedPath { get; set; } = string.Empty;
		public bool ShowNewFolderButton { get; set; } = true;

		/// <summary>
		/// Kept for the callers that set them; the system folder browser shown here has its own
		/// path box and placement.
		/// </summary>
		public bool ShowEditbox { get; set; }
		public FormStartPosition StartPosition { get; set; } = FormStartPosition.WindowsDefaultLocation;

		public DialogResult ShowDialog()
		{
			return ShowDialog(null);
		}

		public DialogResult ShowDialog(IWin32Window owner)
		{
			using (var dialog = new FolderBrowserDialog())
			{
				dialog.Description = Title;
				dialog.RootFolder = RootFolder;
				dialog.SelectedPath = SelectedPath;
				dialog.ShowNewFolderButton = ShowNewFolderButton;
				DialogResult result = owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner);
				if (result == DialogResult.OK)
					SelectedPath = dialog.SelectedPath;
				return result;
			}
		}
	}
}
