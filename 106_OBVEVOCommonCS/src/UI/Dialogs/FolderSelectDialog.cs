using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Dialogs
{
	/// <summary>
	/// The folder picker the living-wage repayments and the packet requests open: a title, the folder it starts in,
	/// Show with its owner, and the folder chosen.
	/// </summary>
	public class FolderSelectDialog
	{
		public string Title { get; set; }

		public string InitialDirectory { get; set; }

		public string DirectoryPath { get; private set; }

		public DialogResult Show(IWin32Window owner)
		{
			using (var dialog = new FolderBrowserDialog { Description = Title, SelectedPath = InitialDirectory ?? string.Empty })
			{
				DialogResult result = dialog.ShowDialog(owner);
				if (result == DialogResult.OK)
				{
					DirectoryPath = dialog.SelectedPath;
				}
				return result;
			}
		}
	}
}
