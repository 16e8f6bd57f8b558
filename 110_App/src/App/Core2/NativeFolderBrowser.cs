using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using App.Resources;

#pragma warning disable 1591

namespace App.Core2
{
    /// <summary>
    /// Implements a folder browser dialog on top of the native shell browse dialog.
    /// </summary>
    public class NativeFolderBrowser
    {
        /// <summary>
        /// Provides the root folder of the tree.
        /// </summary>
        private System.Environment.SpecialFolder rootFolder;

        /// <summary>
        /// Provides the selected path.
        /// </summary>
        private string selectedPath;

        /// <summary>
        /// Whether the dialog shows the New Folder button.
        /// </summary>
        private bool showNewFolderButton;

        /// <summary>
        /// Provides the location of the dialog when it opens.
        /// </summary>
        private System.Windows.Forms.FormStartPosition startPosition;

        /// <summary>
        /// Provides the caption for the dialog.
        /// </summary>
        private string description;

        /// <summary>
        /// Whether the dialog has the edit box (the "Folder name:" textbox).
        /// </summary>
        private bool showEditBox;

        /// <summary>
        /// Provides the root folder of the tree.
        /// </summary>
        public System.Environment.SpecialFolder RootFolder
        {
            get { return this.rootFolder; }
            set { this.rootFolder = value; }
        }

        /// <summary>
        /// Provides the selected path.
        /// </summary>
        public System.String SelectedPath
        {
            get { return this.selectedPath; }
            set { this.selectedPath = value; }
        }

        /// <summary>
        /// Whether the dialog shows the New Folder button.
        /// </summary>
        public System.Boolean ShowNewFolderButton
        {
            get { return this.showNewFolderButton; }
            set { this.showNewFolderButton = value; }
        }

        /// <summary>
        /// Provides the location of the dialog when it opens.
        /// </summary>
        public System.Windows.Forms.FormStartPosition StartPosition
        {
            get { return this.startPosition; }
            set { this.startPosition = value; }
        }

        /// <summary>
        /// Provides the caption for the dialog.
        /// </summary>
        public System.String Description
        {
            get { return this.description; }
            set { this.description = value; }
        }

        /// <summary>
        /// Whether the dialog has the edit box (the "Folder name:" textbox).
        /// </summary>
        public System.Boolean ShowEditBox
        {
            get { return this.showEditBox; }
            set { this.showEditBox = value; }
        }

        public NativeFolderBrowser()
        {
            this.Description = StringTable.DefaultFolderDescription();
            this.RootFolder = System.Environment.SpecialFolder.Desktop;
            this.ShowEditBox = false;
            this.ShowNewFolderButton = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation;
        }

        /// <summary>
        /// Shows the dialog.
        /// </summary>
        /// <param name="owner">Parent window for the dialog.</param>
        public DialogResult ShowDialog(IWin32Window owner)
        {
            // The settings are copied into unmanaged memory so the shell can hand them back to
            // BrowseCallback as lpData; the callback reads this copy, not the properties of this
            // instance.
            BrowseDialogState state = new BrowseDialogState(this, owner.Handle);
            IntPtr hMem = Marshal.AllocHGlobal(Marshal.SizeOf(state));
            // The struct holds ByValTStr strings, so the title and path are written inline into
            // the block. Passing true releases whatever the fresh block appears to hold before the
            // write.
            Marshal.StructureToPtr(state, hMem, true);

            NativeMethods.BrowseInfo browseInfo = default(NativeMethods.BrowseInfo);
            browseInfo.Image = 0;
            browseInfo.Owner = owner.Handle;
            // A nonzero result means the special folder could not be resolved. A Zero root then
            // lets the shell start from its default root instead of reading a half-filled value.
            if (NativeMethods.SHGetSpecialFolderLocation(owner.Handle, (int)RootFolder, ref browseInfo.Root) != 0)
            {
                browseInfo.Root = System.IntPtr.Zero;
            }

            // The shell's title text is left blank. The caption is set on the window itself in
            // OnInitialized, from the state block.
            browseInfo.Title = StringTable.BlankText();

            // --------------------------------------------------------------------------------
            //  Dialog flags
            // --------------------------------------------------------------------------------
            browseInfo.Flags = 1u;       // BIF_RETURNONLYFSDIRS
            // Flag 1 lets the dialog return only file-system folders, so virtual items such as
            // Control Panel cannot be confirmed.
            if (ShowEditBox)
            {
                browseInfo.Flags |= 16u;  // BIF_EDITBOX
            }

            // The New Folder button is shown by default, so it has to be turned off explicitly
            // whenever it is not wanted.
            if (!ShowNewFolderButton)
            {
                browseInfo.Flags |= 512u; // BIF_NONEWFOLDERBUTTON
            }

            // --------------------------------------------------------------------------------
            //  Callback and its data
            // --------------------------------------------------------------------------------
            browseInfo.Callback = new NativeMethods.BrowseCallbackProc(BrowseCallback);
            // The callback receives this pointer unchanged as lpData on every notification.
            browseInfo.Param = hMem;

            // This starts at Zero so that the finally block can release it even when
            // SHBrowseForFolder throws before assigning.
            IntPtr iFileDialogPtr = IntPtr.Zero;
            try
            {
                iFileDialogPtr = NativeMethods.SHBrowseForFolder(ref browseInfo);

                // --------------------------------------------------------------------------------
                //  Get path
                // --------------------------------------------------------------------------------
                StringBuilder path = new StringBuilder(260);

                // SHBrowseForFolder returns a null ID list on Cancel. The path lookup then fails
                // and control falls through to the Cancel result. The 260-character buffer matches
                // the classic MAX_PATH limit.
                if (NativeMethods.SHGetPathFromIDList(iFileDialogPtr, path))
                {
                    SelectedPath = path.ToString();
                    return System.Windows.Forms.DialogResult.OK;
                }
            }
            finally
            {
                // The shell allocates the returned ID list with the COM task allocator, so it is
                // released the same way. Freeing a Zero pointer does nothing.
                Marshal.FreeCoTaskMem(iFileDialogPtr);
            }

            return System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Handles the notifications of the shell browse dialog.
        /// </summary>
        /// <param name="hwnd">The window handle of the browse dialog.</param>
        /// <param name="message">The notification code.</param>
        /// <param name="lParam">Notification data.</param>
        /// <param name="lpData">Data passed in when the dialog was created.</param>
        /// <returns>Always 0.</returns>
        private int BrowseCallback(System.IntPtr hwnd, int message, System.IntPtr lParam, System.IntPtr lpData)
        {
            // Notification 1 is BFFM_INITIALIZED and 2 is BFFM_SELCHANGED. All other notifications
            // are ignored. The callback always returns 0.
            switch (message)
            {
                case 1:
                {
                    // The removed style bits are cleared before the layout work in OnInitialized,
                    // so that the window's frame no longer carries them when it is resized.
                    int style = NativeMethods.GetWindowLong(hwnd, NativeMethods.GwlStyle);
                    style &= ~NativeMethods.RemovedStyle;
                    NativeMethods.SetWindowLong(hwnd, NativeMethods.GwlStyle, style);

                    style = NativeMethods.GetWindowLong(hwnd, NativeMethods.GwlExStyle);
                    style &= ~NativeMethods.RemovedExStyle;
                    NativeMethods.SetWindowLong(hwnd, NativeMethods.GwlExStyle, style);

                    // Layout only runs once the dialog window exists, which is why it is deferred
                    // to the initialization notification.
                    OnInitialized(hwnd, lpData);
                }

                break;

                // On a selection change, lParam is the ID list of the newly selected item.
                case 2:
                {
                    bool isValid = false;

                    StringBuilder buffer = new StringBuilder(260);
                    // Items with no file-system path, such as virtual folders, fail here and stay
                    // invalid.
                    if (NativeMethods.SHGetPathFromIDList(lParam, buffer))
                    {
                        isValid = true;
                        string selected = buffer.ToString();
                        // The path text goes into control 14148, which is the control positioned
                        // as the title label in OnInitialized.
                        NativeMethods.SetWindowText(NativeMethods.GetDlgItem(hwnd, 14148), selected);
                    }

                    // --------------------------------------------------------------------------------
                    //  Get folder attributes
                    // --------------------------------------------------------------------------------
                    NativeMethods.ShFileInfo info = new NativeMethods.ShFileInfo();
                    // SHGFI_PIDL tells SHGetFileInfo that the first argument is an ID list rather
                    // than a path string.
                    NativeMethods.SHGetFileInfo(lParam, 0U, ref info, System.Runtime.InteropServices.Marshal.SizeOf(info), NativeMethods.ShgfiAttributes | NativeMethods.ShgfiPidl);

                    // --------------------------------------------------------------------------------
                    //  Is this a library or mapped drive?
                    // --------------------------------------------------------------------------------
                    if ((info.Attributes & NativeMethods.LibraryOrDriveAttribute) == NativeMethods.LibraryOrDriveAttribute)
                    {
                        isValid = false;
                    }

                    // --------------------------------------------------------------------------------
                    //  Updating the button state.
                    // --------------------------------------------------------------------------------
                    if (!isValid)
                    {
                        // OK is only ever disabled here. Selecting a valid item afterwards does
                        // not re-enable it in this callback.
                        NativeMethods.EnableWindow(NativeMethods.GetDlgItem(hwnd, 1), false);
                    }
                }

                break;
            }

            return 0;
        }

        /// <summary>
        /// Configures the dialog upon initialization.
        /// </summary>
        private void OnInitialized(System.IntPtr hwnd, System.IntPtr data)
        {
            // Without the state block there is nothing to apply, so the shell's default layout
            // stays.
            if (data == System.IntPtr.Zero)
            {
                return;
            }

            object page = Marshal.PtrToStructure(data, typeof(BrowseDialogState));
            if (page == null)
            {
                return;
            }

            BrowseDialogState pageData = (BrowseDialogState)page;

            #region Get Control Handles

            // The tree container is located first by its dialog ID, then by window class name, and
            // finally by a fallback class among the dialog's children. If all three fail, no
            // layout is applied.
            var dialogControlHandle = NativeMethods.GetDlgItem(hwnd, 14145);
            if (dialogControlHandle == System.IntPtr.Zero)
            {
                dialogControlHandle = NativeMethods.FindWindowEx(System.IntPtr.Zero, System.IntPtr.Zero, StringTable.TreeContainerClassName(), System.IntPtr.Zero);
                if (dialogControlHandle == System.IntPtr.Zero)
                {
                    dialogControlHandle = NativeMethods.FindWindowEx(hwnd, System.IntPtr.Zero, StringTable.TreeContainerFallbackClassName(), System.IntPtr.Zero);
                }
            }

            if (dialogControlHandle == System.IntPtr.Zero)
            {
                return;
            }

            #endregion

            #region Configure the Dialog

            // 1127 is WM_USER + 103, the wide-character BFFM_SETSELECTION. A wParam of 1 says the
            // lParam is a path string rather than an ID list.
            NativeMethods.SendMessage(hwnd, 1127, 1, pageData.SelectedPath);
            NativeMethods.SetWindowText(hwnd, pageData.WindowTitle);

            // center over parent
            if (pageData.StartPosition == System.Windows.Forms.FormStartPosition.CenterParent)
            {
                // Centering runs before the resize further down, so the enlarged window grows to
                // the right and downward from the centered position.
                CenterWindow(hwnd, pageData.OwnerHandle);
            }

            // center over screen
            else if (pageData.StartPosition == System.Windows.Forms.FormStartPosition.CenterScreen)
            {
                CenterWindow(hwnd, NativeMethods.GetDesktopWindow());
            }

            #endregion

            #region Title Customizations

            NativeMethods.Rect dialogRectangleClient;
            NativeMethods.Rect titleRectangleClient = new NativeMethods.Rect();
            var titleLabelHandle = NativeMethods.GetDlgItem(hwnd, 14148);
            if (titleLabelHandle != System.IntPtr.Zero)
            {
                // The title rectangle is only measured when the edit box is shown. Otherwise it
                // stays zero-sized, and the later height arithmetic adds nothing for it.
                if (pageData.ShowEditBox)
                {
                    NativeMethods.GetWindowRect(titleLabelHandle, out titleRectangleClient);
                    NativeMethods.ScreenToClient(titleLabelHandle, ref titleRectangleClient);
                }
                else
                {
                    // Without the edit box the label is hidden, but its handle is still non-null,
                    // so the code below still positions it.
                    NativeMethods.ShowWindow(titleLabelHandle, 0);
                }
            }

            #endregion

            #region Controls Configuration

            // --------------------------------------------------------------------------------
            //  Enlarge the dialog to make room for the title
            // --------------------------------------------------------------------------------
            NativeMethods.GetWindowRect(hwnd, out dialogRectangleClient);
            // This adds a 20-pixel margin on each side. For example, a 300 by 400 window becomes
            // 340 by 430, plus the title height and 5 pixels more when the label exists.
            dialogRectangleClient.Right += 2 * 20;
            dialogRectangleClient.Bottom += 30;
            if (titleLabelHandle != System.IntPtr.Zero)
            {
                dialogRectangleClient.Bottom += titleRectangleClient.Height() + 5;
            }

            // --------------------------------------------------------------------------------
            //  Apply the new size
            // --------------------------------------------------------------------------------
            NativeMethods.MoveWindow(hwnd, dialogRectangleClient, true);

            // --------------------------------------------------------------------------------
            //  Get new client area
            // --------------------------------------------------------------------------------
            NativeMethods.GetClientRect(hwnd, out dialogRectangleClient);

            // --------------------------------------------------------------------------------
            //  Coordinates for controls in relation to the dialog window
            // --------------------------------------------------------------------------------
            int titleMarginTop = 10; // margin for the top of the title

            int margin = 10;      // standard margin in pixels

            // --------------------------------------------------------------------------------
            //  Position the Cancel button
            // --------------------------------------------------------------------------------
            NativeMethods.Rect cancelButtonRectangle = new NativeMethods.Rect();
            var cancelButtonHandle = NativeMethods.GetDlgItem(hwnd, DialogControlIds.CancelButtonId);
            if (cancelButtonHandle != System.IntPtr.Zero)
            {
                // --------------------------------------------------------------------------------
                //  Calculate window area of the Cancel button
                // --------------------------------------------------------------------------------
                NativeMethods.GetWindowRect(cancelButtonHandle, out cancelButtonRectangle);
                NativeMethods.ScreenToClient(hwnd, ref cancelButtonRectangle);
                // The button is anchored to the bottom-right corner. With a 400 by 300 client and
                // a 75 by 23 button, it lands at (315, 267).
                cancelButtonRectangle = new NativeMethods.Rect(dialogRectangleClient.Right - (cancelButtonRectangle.Width() + margin),
                                                  dialogRectangleClient.Bottom - (cancelButtonRectangle.Height() + titleMarginTop),
                                                  cancelButtonRectangle.Width(), cancelButtonRectangle.Height());

                // --------------------------------------------------------------------------------
                //  Set the window location
                // --------------------------------------------------------------------------------
                NativeMethods.MoveWindow(cancelButtonHandle, cancelButtonRectangle, false);
            }

            // --------------------------------------------------------------------------------
            //  Position the OK button
            // --------------------------------------------------------------------------------
            NativeMethods.Rect okButtonRectangle = new NativeMethods.Rect();
            var okButtonHandle = NativeMethods.GetDlgItem(hwnd, DialogControlIds.OkButtonId);
            if (okButtonHandle != System.IntPtr.Zero)
            {
                // --------------------------------------------------------------------------------
                //  Calculate window area of the OK button
                // --------------------------------------------------------------------------------
                NativeMethods.GetWindowRect(okButtonHandle, out okButtonRectangle);
                NativeMethods.ScreenToClient(hwnd, ref okButtonRectangle);
                // The OK button sits left of Cancel on the same row. Using the same example, its
                // left edge is 315 - (75 + 10) = 230.
                okButtonRectangle = new NativeMethods.Rect(cancelButtonRectangle.Left - (cancelButtonRectangle.Width() + margin),
                              cancelButtonRectangle.Top,
                               okButtonRectangle.Width(), okButtonRectangle.Height());

                // --------------------------------------------------------------------------------
                //  Set the window location
                // --------------------------------------------------------------------------------
                NativeMethods.MoveWindow(okButtonHandle, okButtonRectangle, false);
            }

            // New Folder button
            var newFolderButtonHandle = NativeMethods.GetDlgItem(hwnd, 14150);
            // ShowWindow on a Zero handle simply fails, so this branch is harmless when the shell
            // created no such button.
            if (!pageData.ShowNewFolderButton)
            {
                // Hides the existing New Folder button
                NativeMethods.ShowWindow(newFolderButtonHandle, 0);
            }
            else if (newFolderButtonHandle == System.IntPtr.Zero)
            {
                // --------------------------------------------------------------------------------
                //  Create a New Folder button
                // --------------------------------------------------------------------------------
                newFolderButtonHandle = NativeMethods.CreateWindowEx(0u, StringTable.ButtonClassName(), StringTable.NewFolderCaption(), 0x50010000u, margin,
                                       okButtonRectangle.Top, 105, okButtonRectangle.Height(), hwnd, new System.IntPtr(14150), Process.GetCurrentProcess().Handle, System.IntPtr.Zero);
            }

            // Without a title label, the tree starts just below the top margin.
            int currentTop = titleMarginTop;

            // --------------------------------------------------------------------------------
            //  Set the rectangle location of the title label
            // --------------------------------------------------------------------------------
            if (titleLabelHandle != System.IntPtr.Zero)
            {
                int currentLeft = margin;
                int titlePaneLength = dialogRectangleClient.Width() - (2 * margin);

                // --------------------------------------------------------------------------------
                //  Set the rectangle location of the title icon
                //  but we have to check to make sure there's an icon first.
                // --------------------------------------------------------------------------------
                var titleIconHandle = NativeMethods.GetDlgItem(hwnd, 14146);
                if (titleIconHandle != System.IntPtr.Zero)
                {
                    string title = StringTable.TitleIconText();

                    NativeMethods.SetWindowText(titleIconHandle, title);

                    // The text extent is measured with the control's own font, so the icon area
                    // fits its caption. The old font is selected back before the DC is released.
                    System.IntPtr titleDC = NativeMethods.GetDC(titleIconHandle);
                    System.IntPtr hFont = NativeMethods.SendMessage(titleIconHandle, 0x0031u /*WM_GETFONT*/, System.IntPtr.Zero, System.IntPtr.Zero);
                    System.IntPtr oldFont = NativeMethods.SelectObject(titleDC, hFont);

                    var size = new System.Drawing.Size();
                    NativeMethods.GetTextExtentPoint32(titleDC, title, title.Length, out size);

                    NativeMethods.SelectObject(titleDC, oldFont);
                    NativeMethods.ReleaseDC(titleIconHandle, titleDC);

                    // The icon is centered vertically against the title label's height. For
                    // example, a label 20 high and text 14 high gives a top of 10 + 3 = 13.
                    var titleIconRectangle = new NativeMethods.Rect(margin, titleMarginTop + ((titleRectangleClient.Height() - size.Height) / 2),
                                            size.Width, size.Height);
                    NativeMethods.MoveWindow(titleIconHandle, titleIconRectangle, false);

                    currentLeft += titleIconRectangle.Width();
                    titlePaneLength -= titleIconRectangle.Width();
                }

                // --------------------------------------------------------------------------------
                //  Set the rectangle location of the title label
                // --------------------------------------------------------------------------------
                titleRectangleClient = new NativeMethods.Rect(currentLeft, titleMarginTop, titlePaneLength, titleRectangleClient.Height());
                NativeMethods.MoveWindow(titleLabelHandle, titleRectangleClient, false);

                // The tree starts 5 pixels below the title, which matches the 5 pixels added to
                // the window height earlier.
                currentTop = titleRectangleClient.Bottom + 5;
            }

            // --------------------------------------------------------------------------------
            //  Set the rectangle location of the dialog control
            // --------------------------------------------------------------------------------
            var dialogControlRectangle = new NativeMethods.Rect(margin, currentTop, dialogRectangleClient.Width() - (2 * margin),
                                             dialogRectangleClient.Bottom - (currentTop + (2 * titleMarginTop) + okButtonRectangle.Height()));
            NativeMethods.MoveWindow(dialogControlHandle, dialogControlRectangle, false);

            #endregion
        }

        /// <summary>
        /// Centers a window over another window.
        /// </summary>
        private void CenterWindow(System.IntPtr window, System.IntPtr parent)
        {
            NativeMethods.Rect rectA;
            NativeMethods.GetWindowRect(window, out rectA);

            NativeMethods.Rect rectB;
            NativeMethods.GetWindowRect(parent, out rectB);

            // Both offsets are half the size difference and can be negative when the window is
            // larger than the parent. For example, a 400 by 300 window over an 800 by 600 parent
            // at (100, 50) lands at (300, 200).
            int x = (rectB.Width() - rectA.Width()) / 2;
            int y = (rectB.Height() - rectA.Height()) / 2;

            NativeMethods.Rect rectC = new NativeMethods.Rect(rectB.Left + x, rectB.Top + y, rectA.Width(), rectA.Height());
            NativeMethods.MoveWindow(window, rectC, true);
        }

        /// <summary>
        /// Carries the dialog settings to the browse callback.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct BrowseDialogState
        {
            /// <summary>
            /// Provides the caption for the dialog.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string WindowTitle;

            /// <summary>
            /// Provides the selected path.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string SelectedPath;

            /// <summary>
            /// Whether the dialog has the edit box.
            /// </summary>
            public bool ShowEditBox;

            /// <summary>
            /// Whether the dialog shows the New Folder button.
            /// </summary>
            public bool ShowNewFolderButton;

            /// <summary>
            /// Provides the location of the dialog when it opens.
            /// </summary>
            public FormStartPosition StartPosition;

            /// <summary>
            /// Provides the parent window for the dialog.
            /// </summary>
            public IntPtr OwnerHandle;

            /// <summary>
            /// Copies the settings of a dialog.
            /// </summary>
            /// <param name="dialog">The dialog whose settings are copied.</param>
            /// <param name="parentHwnd">Provides the parent window for the dialog.</param>
            public BrowseDialogState(NativeFolderBrowser dialog, IntPtr parentHwnd)
            {
                // This is a snapshot taken when the dialog opens. Property changes made while it
                // is showing are not seen by the callback.
                WindowTitle = dialog.Description;
                SelectedPath = dialog.SelectedPath;
                ShowNewFolderButton = dialog.ShowNewFolderButton;
                ShowEditBox = dialog.ShowEditBox;
                StartPosition = dialog.StartPosition;
                OwnerHandle = parentHwnd;
            }
        }

        /// <summary>
        /// Identifiers of the controls on the browse dialog.
        /// </summary>
        private struct DialogControlIds
        {
            public const int TreeViewId = 14148;
            public const int PathLabelId = 14146;
            public const int ContainerId = 14145;
            public const int NewFolderButtonId = 14150;
            public const int OkButtonId = 1;
            public const int CancelButtonId = 2;
        }
    }
}
