using System;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Dialogs
{
    /// <summary>
    /// The folder choice the program's forms show: a title, the root and the folder to start in,
    /// shown over the owner; the chosen folder is in SelectedPath after OK.
    /// </summary>
    public class FolderBrowserDialogEx
    {
        public string Title { get; set; }
        public string SelectedPath { get; set; }
        public Environment.SpecialFolder RootFolder { get; set; } = Environment.SpecialFolder.Desktop;
        public bool ShowNewFolderButton { get; set; } = true;
        /// <summary>Whether the path can be typed; the system's folder dialog shows its own field.</summary>
        public bool ShowEditbox { get; set; }
        public FormStartPosition StartPosition { get; set; }

        public DialogResult ShowDialog(IWin32Window owner = null)
        {
            using (var dialog = new FolderBrowserDialog
            {
                Description = Title,
                RootFolder = RootFolder,
                SelectedPath = SelectedPath,
                ShowNewFolderButton = ShowNewFolderButton
            })
            {
                var result = dialog.ShowDialog(owner);
                if (result == DialogResult.OK) SelectedPath = dialog.SelectedPath;
                return result;
            }
        }
    }
}
