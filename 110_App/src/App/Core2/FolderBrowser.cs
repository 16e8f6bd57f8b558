/*
 * Lets the caller pick a folder, choosing at show time between an OpenFileDialog switched into
 * folder-picking mode through reflection (OS major version 6 or later) and the Windows Forms
 * FolderBrowserDialog. Both paths return a FolderResult, which TryShow unpacks: it stores the path
 * whether or not the user confirmed, and the public ShowDialog overloads turn the success flag
 * into OK or Cancel. VistaFolderDialog resolves every reflected type, method, field and
 * constructor once, in static readonly fields, using names supplied by StringTable. Its calls must
 * run in a fixed order: create, prepare, set options, advise, show, unadvise.
 */
using System;
using System.Windows.Forms;
using App.Resources;

#pragma warning disable 1591

namespace App.Core2
{
    /// <summary>
    /// Provides a simple Strategy-Pattern-like link between the legacy and Vista folder browser dialog boxes.
    /// </summary>
    public class FolderBrowser
    {
        /// <summary>
        /// Provides the initial directory; the current directory is used when it is empty.
        /// </summary>
        private System.String initialDirectory;

        /// <summary>
        /// Provides the description shown by the dialog.
        /// </summary>
        private System.String description;

        /// <summary>
        /// Provides the initial directory; the current directory is used when it is empty.
        /// </summary>
        public System.String InitialDirectory
        {
            // The fallback is checked on every read, so a null or empty field tracks later changes
            // to the process's current directory; setting "" gives the same result as never
            // setting it.
            get
            {
                return !string.IsNullOrEmpty(this.initialDirectory)
                    ? this.initialDirectory
                    : System.Environment.CurrentDirectory;
            }
            set
            {
                this.initialDirectory = value;
            }
        }

        /// <summary>
        /// Provides the description shown by the dialog.
        /// </summary>
        public System.String Description
        {
            // Only null triggers the default text here, so an empty string is kept and shown
            // as-is, unlike InitialDirectory, which also treats empty as unset.
            get { return this.description ?? StringTable.DefaultBrowseDescription(); }
            set { this.description = value; }
        }

        /// <summary>
        /// Provides the folder selected in the last dialog.
        /// </summary>
        public System.String SelectedPath
        {
            // Before any dialog this is the StringTable blank text. After a cancelled legacy
            // dialog it becomes null, because TryShow copies the default FolderResult path.
            get { return this.selectedPath; }
        }

        /// <summary>
        /// Show a folder browser dialog with no owner window.
        /// </summary>
        public DialogResult ShowDialog()
        {
            // A zero handle means the dialog is shown with no owner window.
            if (!this.TryShow(System.IntPtr.Zero))
            {
                return DialogResult.Cancel;
            }

            return DialogResult.OK;
        }

        /// <summary>
        /// Show a folder browser dialog with a custom owner window.
        /// </summary>
        public DialogResult ShowDialog(IWin32Window owner)
        {
            // The owner's Handle is read directly, so a null owner throws NullReferenceException
            // before any dialog appears.
            if (!this.TryShow(owner.Handle))
            {
                return DialogResult.Cancel;
            }

            return DialogResult.OK;
        }

        private bool TryShow(System.IntPtr owner)
        {
            // The InitialDirectory and Description properties are used here rather than the
            // fields, so their fallbacks apply. On the picker path the description becomes the
            // window title.
            FolderResult result = System.Environment.OSVersion.Version.Major >= 6
                ? VistaFolderDialog.ShowFolderPicker(owner, this.InitialDirectory, this.Description)
                : ShowLegacyDialog(owner, this.InitialDirectory, this.Description);
            // This assignment happens before the success check, so every call replaces the
            // previous selection, including a cancelled one.
            this.selectedPath = result.SelectedPath;
            return result.Succeeded;
        }

        /// <summary>
        /// The New Folder button is always hidden on this path.
        /// </summary>
        private static FolderResult ShowLegacyDialog(System.IntPtr owner, System.String initialDirectory, System.String description)
        {
            var dialog = new System.Windows.Forms.FolderBrowserDialog
            {
                Description = description,
                SelectedPath = initialDirectory,
                ShowNewFolderButton = false
            };

            // The default value has Succeeded false and a null path, which is what a cancel
            // returns.
            FolderResult result = default(FolderResult);
            using (dialog)
            {
                // --------------------------------------------------------------------------------
                //  Display the dialog
                // --------------------------------------------------------------------------------
                if (dialog.ShowDialog(new WindowHandleWrapper(owner)) == System.Windows.Forms.DialogResult.OK)
                {
                    // --------------------------------------------------------------------------------
                    //  Pass back the result
                    // --------------------------------------------------------------------------------
                    result.Succeeded = true;
                    // The path is read inside the using block, before the dialog is disposed.
                    result.SelectedPath = dialog.SelectedPath;
                }
            }

            return result;
        }

        private System.String selectedPath = StringTable.BlankText();

        /// <summary>
        /// Holds the outcome of a folder selection.
        /// </summary>
        private struct FolderResult
        {
            #region Properties

            /// <summary>
            /// Both show paths start from default(FolderResult) and set only what a confirmed
            /// dialog produces.
            /// </summary>
            private bool succeeded;

            public bool Succeeded
            {
                get { return this.succeeded; }
                set { this.succeeded = value; }
            }

            private string selectedPath;

            public string SelectedPath
            {
                get { return this.selectedPath; }
                set { this.selectedPath = value; }
            }

            #endregion
        }

        /// <summary>
        /// Wraps a hack using reflection around the internals of <see cref="System.Windows.Forms.OpenFileDialog" />,
        /// to display the folder picker present on Windows Vista and above.
        /// </summary>
        private static class VistaFolderDialog
        {
            /// <summary>
            /// Used to generate a custom <see cref="System.Windows.Forms.OpenFileDialog.FileName" /> so that
            /// it doesn't conflict with the internal value.
            /// </summary>
            private const string FoldersFilter = "Folders|\n";

            /// <summary>
            /// These BindingFlags allow us to invoke private instance methods.
            /// </summary>
            private const System.Reflection.BindingFlags MemberFlags = System.Reflection.BindingFlags.Instance
                | System.Reflection.BindingFlags.Public
                | System.Reflection.BindingFlags.NonPublic;

            #region Methods

            /// <summary>
            /// With CheckFileExists and AddExtension off, the file dialog accepts a folder name
            /// without requiring an existing file or appending an extension.
            /// </summary>
            public static FolderResult ShowFolderPicker(System.IntPtr owner, System.String initialDirectory, System.String title)
            {
                // --------------------------------------------------------------------------------
                //  We pass in the information needed to get it to behave like the old
                //  type of folder browser dialog
                // --------------------------------------------------------------------------------
                var dialog = new System.Windows.Forms.OpenFileDialog
                {
                    AddExtension = false,
                    CheckFileExists = false,
                    DereferenceLinks = true,
                    Filter = StringTable.FolderFilter(),
                    InitialDirectory = initialDirectory,
                    Multiselect = false,
                    Title = title
                };

                // The native dialog object must be created first, because the preparation call,
                // SetOptions, Advise, Show and Unadvise all take it as their argument or target.
                System.Object fileDialog = CreateDialogMethod.Invoke(dialog, new System.Object[] { });
                BeforeDialogMethod.Invoke(dialog, new object[] { fileDialog });

                // The options reported by the form dialog are combined with the folder-picking
                // flag using a bitwise OR, so existing flags are kept. The reflected result is
                // unboxed as uint, so any other return type throws InvalidCastException.
                SetOptionsMethod.Invoke(fileDialog, new object[] { (uint)GetOptionsMethod.Invoke(dialog, new System.Object[] { }) | PickFoldersOption });

                // The args array is kept because MethodInfo.Invoke writes the out value back into
                // it. Element 1 starts as 0u and holds the cookie that Unadvise needs later.
                object[] adviseArgs = new object[] { EventsConstructor.Invoke(new object[] { dialog }), 0u };
                AdviseMethod.Invoke(fileDialog, adviseArgs);

                using (dialog)
                {
                    try
                    {
                        // Only a result of 0 counts as success; any other HRESULT, including the
                        // one returned when the user cancels, gives Succeeded false.
                        int hresult = (int)ShowMethod.Invoke(fileDialog, new object[] { owner });

                        // --------------------------------------------------------------------------------
                        //  The file name is the selected path within this context, not a full file name.
                        // --------------------------------------------------------------------------------
                        FolderResult result = default(FolderResult);
                        result.Succeeded = hresult == 0;
                        // Inside this dialog, FileName carries the chosen folder. It is read
                        // before the using block disposes the dialog.
                        result.SelectedPath = dialog.FileName;
                        return result;
                    }
                    finally
                    {
                        // Runs even when Show throws, detaching the events object with the cookie
                        // that Advise returned.
                        UnadviseMethod.Invoke(fileDialog, new object[] { adviseArgs[1] });
                    }
                }
            }

            #endregion

            #region Fields

            /// <summary>
            /// Every lookup below runs once, the first time the nested class is used, and all of
            /// them search the assembly that defines FileDialog.
            /// </summary>
            private static readonly System.Reflection.Assembly FormsAssembly = typeof(FileDialog).Assembly;
            /// <summary>
            /// The options, advise, unadvise and show methods are all looked up on this type, so it
            /// must resolve before they can be found.
            /// </summary>
            private static readonly System.Type FileDialogInterface = FormsAssembly.GetType(StringTable.FileDialogInterfaceTypeName());
            private static readonly System.Reflection.MethodInfo CreateDialogMethod = typeof(System.Windows.Forms.OpenFileDialog)
                    .GetMethod(StringTable.CreateDialogMethodName(), System.Reflection.BindingFlags.Instance
                        | System.Reflection.BindingFlags.Public
                        | System.Reflection.BindingFlags.NonPublic);

            private static readonly System.Reflection.MethodInfo BeforeDialogMethod = typeof(System.Windows.Forms.OpenFileDialog)
                    .GetMethod(StringTable.BeforeDialogMethodName(), System.Reflection.BindingFlags.Instance
                        | System.Reflection.BindingFlags.Public
                        | System.Reflection.BindingFlags.NonPublic);

            private static readonly System.Reflection.MethodInfo GetOptionsMethod = typeof(System.Windows.Forms.FileDialog)
                    .GetMethod(StringTable.GetOptionsMethodName(), System.Reflection.BindingFlags.Instance
                        | System.Reflection.BindingFlags.Public
                        | System.Reflection.BindingFlags.NonPublic);

            private static readonly System.Reflection.MethodInfo SetOptionsMethod = FileDialogInterface
                    .GetMethod(StringTable.SetOptionsMethodName(), System.Reflection.BindingFlags.Instance
                        | System.Reflection.BindingFlags.Public
                        | System.Reflection.BindingFlags.NonPublic);

            /// <summary>
            /// GetValue(null) reads a static field, here a member of an enum type, which is then
            /// cast to uint for the OR in ShowFolderPicker.
            /// </summary>
            private static readonly uint PickFoldersOption = (uint)FormsAssembly.GetType(StringTable.DialogOptionsTypeName())
                .GetField(StringTable.PickFoldersFieldName())
                .GetValue((System.Object)null);

            /// <summary>
            /// The constructor is matched by its single FileDialog parameter. A new events object
            /// is built from the OpenFileDialog on each show.
            /// </summary>
            private static readonly System.Reflection.ConstructorInfo EventsConstructor = FormsAssembly.GetType(StringTable.DialogEventsTypeName())
                    .GetConstructor(System.Reflection.BindingFlags.Instance
                        | System.Reflection.BindingFlags.Public
                        | System.Reflection.BindingFlags.NonPublic,
                                    null, new Type[] { typeof(FileDialog) },
                                    null);

            /// <summary>
            /// Unlike the earlier lookups, these three use the default GetMethod binding, which
            /// finds public instance and static members only.
            /// </summary>
            private static readonly System.Reflection.MethodInfo AdviseMethod = FileDialogInterface.GetMethod(StringTable.AdviseMethodName());

            private static readonly System.Reflection.MethodInfo UnadviseMethod = FileDialogInterface.GetMethod(StringTable.UnadviseMethodName());

            private static readonly System.Reflection.MethodInfo ShowMethod = FileDialogInterface.GetMethod(StringTable.ShowMethodName());

            #endregion
        }

        /// <summary>
        /// Wraps a window handle as an <see cref="System.Windows.Forms.IWin32Window" />.
        /// </summary>
        private class WindowHandleWrapper : System.Windows.Forms.IWin32Window
        {
            #region Constructors

            /// <summary>
            /// Adapts a raw handle for FolderBrowserDialog.ShowDialog, which takes an IWin32Window.
            /// A zero handle passes through unchanged.
            /// </summary>
            public WindowHandleWrapper(System.IntPtr handle)
            {
                this.handle = handle;
            }

            #endregion

            #region IWin32Window Members

            public System.IntPtr Handle
            {
                get { return this.handle; }
            }

            #endregion

            #region Properties

            private readonly System.IntPtr handle;

            #endregion
        }
    }
}
