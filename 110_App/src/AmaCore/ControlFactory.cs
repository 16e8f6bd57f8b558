/*
 * Collects static helpers used across the application. Factories build preconfigured WinForms
 * labels, link labels and picture boxes that share one default font. A weak-reference registry
 * counts live objects per type for debug logging. P/Invoke declarations and wrappers cover shell
 * file operations, directory probing, token elevation and stock icons. OsInfo turns the runtime's
 * reported OS version into a numeric code and checks WMI data for virtual-machine markers,
 * LogFileWriter appends lines to a text file, and ZipHelper packs a byte array into a single-entry
 * in-memory zip and reads it back.
 */
using App.Resources;
using ICSharpCode.SharpZipLib.Zip;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Management;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace AmaCore
{
    /// <summary>
    /// The factory methods apply the given layout settings and, when width is 0, size the control
    /// to its PreferredSize, which is read only after text, font and image are assigned.
    /// </summary>
    [ComVisible(true)]
    public sealed class ControlFactory
    {
        // Methods
        public static string JoinGroupTitles(Xceed.Grid.Collections.ReadOnlyGroupList groups)
        {
            // A null or empty group list gives an empty string; otherwise each non-empty title is
            // followed by a line break, so titles "A", "" and "B" give "A", newline, "B", newline,
            // with a trailing break.
            string result;

            if ((groups == null) || (((Xceed.Utils.Collections.ListBase)groups).Count == 0))
            {
                result = string.Empty;
            }
            else
            {
                StringBuilder builder = new StringBuilder();
                IEnumerator enumerator = null;
                try
                {
                    // The enumerator is disposed in finally when it implements IDisposable, even
                    // if a cast or a title lookup throws partway through.
                    enumerator = ((IEnumerable)groups).GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        // Every element must be an Xceed.Grid.Group; any other element type throws
                        // InvalidCastException.
                        Xceed.Grid.Group group = (Xceed.Grid.Group)enumerator.Current;
                        string title = ControlFactory.GetGroupTitle(group);
                        if (!string.IsNullOrEmpty(title))
                        {
                            builder.AppendLine(title);
                        }
                    }
                }
                finally
                {
                    if (enumerator is IDisposable)
                    {
                        ((IDisposable)enumerator).Dispose();
                    }
                }
                result = builder.ToString();
            }
            return result;
        }

        /// <summary>
        /// A null group gives an empty string; otherwise the title is read through the group's
        /// GroupBase view.
        /// </summary>
        public static string GetGroupTitle(Xceed.Grid.Group group)
        {
            string result;
            if (group != null)
            {
                Xceed.Grid.GroupBase groupBase = group;
                result = groupBase.Title;
            }
            else
            {
                result = string.Empty;
            }
            return result;
        }

        /// <summary>
        /// With bold set, a new bold Font is derived from the supplied font, or from DefaultFont
        /// when none is given; without bold, the supplied font or DefaultFont is used as is. Width
        /// 0 means the preferred width, which is measured after text and font are set so that it
        /// reflects them.
        /// </summary>
        public static Label CreateLabel(string text, Color foreColor, DockStyle dock = DockStyle.Left, Font font = null, ContentAlignment textAlign = ContentAlignment.MiddleLeft, bool bold = false, int width = 0, Padding padding = default(Padding))
        {
            Label label = new Label
            {
                Text = text,
                ForeColor = foreColor,
                Dock = dock,
                TextAlign = textAlign,
                Padding = padding
            };
            if (bold)
            {
                label.Font = (font == null) ? new Font(ControlFactory.DefaultFont, FontStyle.Bold) : new Font(font, FontStyle.Bold);
            }
            else
            {
                label.Font = font ?? ControlFactory.DefaultFont;
            }
            label.Width = (width == 0) ? label.PreferredSize.Width : width;
            return label;
        }

        /// <summary>
        /// Same as the color overload, with black text.
        /// </summary>
        public static Label CreateLabel(string text, DockStyle dock = DockStyle.Left, Font font = null, ContentAlignment textAlign = ContentAlignment.MiddleLeft, bool bold = false, int width = 0, Padding padding = default(Padding))
        {
            return ControlFactory.CreateLabel(text, Color.Black, dock, font, textAlign, bold, width, padding);
        }

        /// <summary>
        /// A null cursor falls back to Cursors.Default, the image is centered in the box, and width
        /// 0 takes the preferred width computed from the assigned image and padding.
        /// </summary>
        public static PictureBox CreatePictureBox(Image image, Cursor cursor = null, DockStyle dock = DockStyle.Left, object tag = null, int width = 0, Padding padding = default(Padding))
        {
            PictureBox pictureBox = new PictureBox
            {
                Image = image,
                Dock = dock,
                SizeMode = PictureBoxSizeMode.CenterImage,
                Tag = tag,
                Cursor = (cursor ?? Cursors.Default),
                Padding = padding
            };
            pictureBox.Width = (width == 0) ? pictureBox.PreferredSize.Width : width;
            return pictureBox;
        }

        /// <summary>
        /// Colors that are not passed stay default(Color), which is Color.Empty; a null font falls
        /// back to DefaultFont, and width 0 sizes the control to its preferred width.
        /// </summary>
        public static LinkLabel CreateLinkLabel(string text, DockStyle dock = DockStyle.Left, Font font = null, Color activeLinkColor = default(Color), Color visitedLinkColor = default(Color), Color linkColor = default(Color), int width = 0, ContentAlignment textAlign = ContentAlignment.MiddleLeft, object tag = null)
        {
            LinkLabel linkLabel = new LinkLabel
            {
                Text = text,
                Dock = dock,
                Font = (font ?? ControlFactory.DefaultFont),
                ActiveLinkColor = activeLinkColor,
                VisitedLinkColor = visitedLinkColor,
                TextAlign = textAlign,
                LinkColor = linkColor,
                Tag = tag
            };
            linkLabel.Width = (width == 0) ? linkLabel.PreferredSize.Width : width;
            return linkLabel;
        }

        /// <summary>
        /// Puts the string form of the Tag on the clipboard and does nothing when Tag is null;
        /// control itself must not be null, and the EventArgs argument is not used.
        /// </summary>
        public static void CopyTagToClipboard(Control control, EventArgs e)
        {
            if (control.Tag != null)
            {
                MyServices2.Computer.Clipboard.SetText(control.Tag.ToString());
            }
        }

        /// <summary>
        /// Creates a new ToolTip on every call and gives the control the click-to-copy hint text
        /// from StringTable.
        /// </summary>
        public static void AttachTooltip(Control control, EventArgs e)
        {
            new ToolTip().SetToolTip(control, StringTable.ClickToCopyHint());
        }

        /// <summary>
        /// Behaves exactly like CopyTagToClipboard: the Tag's ToString goes to the clipboard, and a
        /// null Tag is skipped.
        /// </summary>
        public static void CopyValueToClipboard(Control control, EventArgs e)
        {
            if (control.Tag != null)
            {
                MyServices2.Computer.Clipboard.SetText(control.Tag.ToString());
            }
        }

        // Fields
        private static readonly ILog Log = LogManager.GetLogger(typeof(ControlFactory));
        /// <summary>
        /// Shared 11-point font in the StringTable family, used whenever a caller passes no font to
        /// the label or link label factories.
        /// </summary>
        private static readonly Font DefaultFont = new Font(StringTable.DefaultFontFamily(), 11f);
    }



    /// <summary>
    /// Records objects through weak references grouped by runtime type name, so tracking does not
    /// keep them alive, and on request logs how many are still alive per type. The public members
    /// lock on the tracker itself, and the private cleanup helpers run only inside that lock.
    /// </summary>
    [ComVisible(true)]
    public class WeakObjectTracker
    {
        // Methods
        public WeakObjectTracker()
        {
            referencesByType = new Dictionary<string, List<WeakReference>>();
            trackedHashes = new Hashtable();
        }

        /// <summary>
        /// Creates the shared instance on the first call and returns that same one afterwards; the
        /// public constructor still allows separate trackers.
        /// </summary>
        public static WeakObjectTracker GetInstance()
        {
            if (WeakObjectTracker.instance == null)
            {
                WeakObjectTracker.instance = new WeakObjectTracker();
            }
            return WeakObjectTracker.instance;
        }

        /// <summary>
        /// A null target throws NullReferenceException at GetType. Tracking one object twice adds a
        /// second weak reference, so it counts twice in the logged totals, while its hash code is
        /// stored only once.
        /// </summary>
        public void Track(object target)
        {
            lock (this)
            {
                // Type.ToString gives the namespace-qualified name, so types with the same short
                // name in different namespaces are counted separately.
                string typeName = target.GetType().ToString();
                int hash = target.GetHashCode();
                if (!trackedHashes.ContainsKey(hash))
                {
                    trackedHashes.Add(hash, null);
                }
                WeakReference reference = new WeakReference(RuntimeHelpers.GetObjectValue(target));
                if (referencesByType.ContainsKey(typeName))
                {
                    referencesByType[typeName].Add(reference);
                }
                else
                {
                    List<WeakReference> list = new List<WeakReference> { reference };
                    referencesByType.Add(typeName, list);
                }
            }
        }

        /// <summary>
        /// Matching is by hash code alone, so a different object with an equal hash code also
        /// reports true, and a hash stays recorded after its object is collected because nothing
        /// removes entries from trackedHashes.
        /// </summary>
        public bool IsTracked(object target)
        {
            bool flag;
            lock (this)
            {
                flag = (target != null) && trackedHashes.ContainsKey(target.GetHashCode());
            }
            return flag;
        }

        /// <summary>
        /// Does nothing unless debug logging is enabled. Otherwise it forces a full collection,
        /// prunes references whose targets are gone, then logs a header and one line per type with
        /// its surviving count; types with no survivors are removed first, so they never appear.
        /// </summary>
        public void LogLiveObjects()
        {
            lock (this)
            {
                if (log.IsDebugEnabled)
                {
                    this.CollectGarbage();
                    this.RemoveDeadReferences();
                    log.Debug(StringTable.LiveObjectsHeader());
                    Dictionary<string, List<WeakReference>>.KeyCollection.Enumerator enumerator =
                        referencesByType.Keys.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        string typeName = enumerator.Current;
                        log.DebugFormat(StringTable.LiveObjectsLineFormat(), typeName, referencesByType[typeName].Count);
                    }
                }
            }
        }

        /// <summary>
        /// The second collection reclaims objects whose finalizers ran during the wait, which the
        /// first pass could only queue for finalization.
        /// </summary>
        private void CollectGarbage()
        {
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
        }

        private void RemoveDeadReferences()
        {
            // The IsNotAlive predicate is built once, cached in DeadReferenceFilter and reused for
            // every list.
            foreach (List<WeakReference> list in referencesByType.Values)
            {
                Predicate<WeakReference> predicate = WeakObjectTracker.DeadReferenceFilter.CachedPredicate;
                if (WeakObjectTracker.DeadReferenceFilter.CachedPredicate == null)
                {
                    predicate = new Predicate<WeakReference>(WeakObjectTracker.DeadReferenceFilter.Instance.IsNotAlive);
                    WeakObjectTracker.DeadReferenceFilter.CachedPredicate = predicate;
                }
                list.RemoveAll(predicate);
            }
            // Keys are copied into a list first because removing entries while enumerating the
            // dictionary's live key collection would throw InvalidOperationException.
            List<string> keys = referencesByType.Keys.ToList<string>();
            foreach (string typeName in keys)
            {
                if (referencesByType[typeName].Count == 0)
                {
                    referencesByType.Remove(typeName);
                }
            }
        }

        // Fields
        private ILog log = LogManager.GetLogger(typeof(WeakObjectTracker));
        /// <summary>
        /// Maps each type name to the weak references recorded for it; lists are pruned, and
        /// emptied keys dropped, only during LogLiveObjects.
        /// </summary>
        private Dictionary<string, System.Collections.Generic.List<WeakReference>> referencesByType;
        /// <summary>
        /// Hash codes of every object ever passed to Track, stored as keys with null values and
        /// read only by IsTracked.
        /// </summary>
        private Hashtable trackedHashes;
        private static WeakObjectTracker instance;

        /// <summary>
        /// Holds a single instance and the lazily built predicate that RemoveDeadReferences passes
        /// to List.RemoveAll.
        /// </summary>
        [Serializable]
        internal sealed class DeadReferenceFilter
        {
            // Methods
            static DeadReferenceFilter()
            {
                Instance = new WeakObjectTracker.DeadReferenceFilter();
            }
            public DeadReferenceFilter()
            {
            }

            internal bool IsNotAlive(WeakReference reference)
            {
                return !reference.IsAlive;
            }

            // Fields
            public static readonly WeakObjectTracker.DeadReferenceFilter Instance;
            public static Predicate<WeakReference> CachedPredicate;
        }
    }

    /// <summary>
    /// Win32 P/Invoke declarations together with the structures, enums and constants they take; the
    /// private constructor leaves only static members in use.
    /// </summary>
    [ComVisible(true)]
    public sealed class NativeMethods
    {
        // Nested Types
        [Serializable, StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        public struct FindFileData
        {
            // Fields
            public int FileAttributes;
            public System.Runtime.InteropServices.ComTypes.FILETIME CreationTime;
            public System.Runtime.InteropServices.ComTypes.FILETIME LastAccessTime;
            public System.Runtime.InteropServices.ComTypes.FILETIME LastWriteTime;
            public int SizeHigh;
            public int SizeLow;
            public int Reserved0;
            public int Reserved1;

            /// <summary>
            /// The two name fields are marshaled as inline fixed-size character arrays of 260 and
            /// 14 characters, using the Auto character set from the struct layout.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260), Microsoft.VisualBasic.VBFixedString(260)]
            public string FileName;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 14), Microsoft.VisualBasic.VBFixedString(14)]
            public string AlternateFileName;
        }

        public enum FindExInfoLevel
        {
            // Fields
            Standard,
            Basic,
            Max
        }

        public struct ShFileOpStruct
        {
            // Fields
            public IntPtr Hwnd;
            public int Function;
            public string From;
            public string To;
            public int Flags;
            public long AnyOperationsAborted;
            public IntPtr NameMappings;
            public string ProgressTitle;
        }

        /// <summary>
        /// Flags passed to SHGetStockIconInfo; GetStockIcon passes only Icon and then reads the
        /// handle from StockIconInfo.Icon.
        /// </summary>
        internal enum StockIconFlags : uint
        {
            // Fields
            LargeIcon = 0,
            Icon = 0x100,
            OverlayIndex = 0x4000,
            LinkOverlay = 0x8000,
            Selected = 0x10000,
            Normal = 0,
            SmallIcon = 1,
            ShellIconSize = 4
        }

        /// <summary>
        /// Size must hold the marshaled size of this struct before the call, which GetStockIcon
        /// sets with Marshal.SizeOf.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        internal struct StockIconInfo
        {
            // Fields
            public uint Size;
            public IntPtr Icon;
            public int SysImageIndex;
            public int IconIndex;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]

            public string Path;
        }

        public enum HTMLHelpCommand
        {
            // Fields
            HH_DISPLAY_TOPIC,
            HH_DISPLAY_TOC,
            HH_DISPLAY_INDEX,
            HH_DISPLAY_SEARCH,
            HH_HELP_CONTEXT = 15,
            HH_CLOSE_ALL = 18
        }

        public enum FindExSearchOp
        {
            // Fields
            NameMatch
        }
        public struct ShFileInfo
        {
            // Fields
            public IntPtr Icon;
            public int IconIndex;
            public int Attributes;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string DisplayName;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string TypeName;
        }
        /// <summary>
        /// GetVersionEx reads OsVersionInfoSize to learn the layout of the buffer, so it has to be
        /// set to the struct's size before the call.
        /// </summary>
        public struct OsVersionInfoEx
        {
            // Fields
            public int OsVersionInfoSize;
            public int MajorVersion;
            public int MinorVersion;
            public int BuildNumber;
            public int PlatformId;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string ServicePackVersion;
            public int ServicePackMajor;
            public int ServicePackMinor;
            public int SuiteMask;
            public byte ProductType;
            public byte Reserved;
        }
        /// <summary>
        /// Ids passed to SHGetStockIconInfo; GetStockIcon maps each supported MessageBoxIcon value
        /// to one of them.
        /// </summary>
        internal enum StockIconId : uint
        {
            Question = 23,
            Warning = 0x4e,
            Information = 0x4f,
            Error = 80
        }

        // Methods
        [DllImport("USER32.DLL", EntryPoint = "SetForegroundWindow")]
        public static extern int SetForegroundWindow(IntPtr hWnd);

        [DllImport("USER32.DLL", EntryPoint = "ShowWindow")]
        public static extern bool ShowWindow(IntPtr hWnd, int cmdShow);

        [DllImport("USER32.DLL", EntryPoint = "BringWindowToTop")]
        public static extern bool BringWindowToTop(IntPtr hWnd);

        [DllImport("USER32.DLL", EntryPoint = "MessageBeep")]
        public static extern int MessageBeep(int type);

        [DllImport("kernel32.dll", EntryPoint = "GetVersionEx")]
        public static extern bool GetVersionEx(ref NativeMethods.OsVersionInfoEx versionInfo);

        [DllImport("kernel32.dll", EntryPoint = "GetUserDefaultLCID")]
        public static extern int GetUserDefaultLCID();

        [DllImport("UXTHEME.DLL", EntryPoint = "GetCurrentThemeName", ExactSpelling = true, CharSet = CharSet.Unicode)]
        public static extern int GetCurrentThemeName(StringBuilder themeFileName, int themeFileNameLength, StringBuilder colorName, int colorNameLength, StringBuilder sizeName, int sizeNameLength);

        [DllImport("USER32.DLL", EntryPoint = "EnumWindows")]
        public static extern int EnumWindows(NativeMethods.EnumWindowsProc callback, int lParam);

        [DllImport("USER32.DLL", EntryPoint = "GetClassName")]
        public static extern int GetClassName(IntPtr hWnd, StringBuilder className, int maxCount);

        [DllImport("USER32.DLL", EntryPoint = "SendMessage")]
        public static extern bool SendMessage(IntPtr hWnd, int msg, int wParam, int lParam);

        [DllImport("USER32.DLL", EntryPoint = "DestroyIcon")]
        public static extern int DestroyIcon(IntPtr hIcon);

        [DllImport("HHCTRL.OCX", EntryPoint = "HtmlHelp", CharSet = CharSet.Auto)]
        public static extern int HtmlHelp(IntPtr caller, string file, int command, int data);

        [DllImport("kernel32.dll", EntryPoint = "FindFirstFile", CharSet = CharSet.Auto)]
        public static extern IntPtr FindFirstFile(string fileName, ref NativeMethods.FindFileData findFileData);

        [DllImport("kernel32.dll", EntryPoint = "FindFirstFileEx")]
        public static extern IntPtr FindFirstFileEx(string p0, NativeMethods.FindExSearchOp p1, IntPtr p2, NativeMethods.FindExInfoLevel p3, IntPtr p4, long p5);

        [DllImport("kernel32.dll", EntryPoint = "FindNextFile", CharSet = CharSet.Auto)]
        public static extern bool FindNextFile(IntPtr findHandle, ref NativeMethods.FindFileData findFileData);

        [DllImport("kernel32.dll", EntryPoint = "FindClose")]
        public static extern bool FindClose(IntPtr findHandle);

        [DllImport("kernel32.dll", EntryPoint = "GetDiskFreeSpaceEx")]
        public static extern long GetDiskFreeSpaceEx(string directoryName, ref long freeBytesAvailable, ref long totalBytes, ref long totalFreeBytes);

        [DllImport("shell32.dll", EntryPoint = "SHGetFileInfo", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern IntPtr SHGetFileInfo([MarshalAs(UnmanagedType.VBByRefStr)] ref string path, int fileAttributes, ref NativeMethods.ShFileInfo fileInfo, int fileInfoSize, int flags);

        [DllImport("shell32.dll", EntryPoint = "SHFileOperation", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern long SHFileOperation(ref NativeMethods.ShFileOpStruct fileOp);

        [DllImport("shfolder.dll", EntryPoint = "SHGetFolderPath", CharSet = CharSet.Auto)]
        internal static extern int SHGetFolderPath(IntPtr hwndOwner, int folder, IntPtr token, int flags, StringBuilder path);

        [DllImport("advapi32.dll", EntryPoint = "GetTokenInformation")]
        internal static extern bool GetTokenInformation(IntPtr tokenHandle, int tokenInformationClass, ref int tokenInformation, int tokenInformationLength, ref int returnLength);

        [DllImport("advapi32.dll", EntryPoint = "SetTokenInformation")]
        internal static extern bool SetTokenInformation(IntPtr tokenHandle, uint tokenInformationClass, ref int tokenInformation, int tokenInformationLength);

        [DllImport("advapi32", EntryPoint = "OpenProcessToken")]
        internal static extern bool OpenProcessToken(IntPtr processHandle, int desiredAccess, ref IntPtr tokenHandle);

        [DllImport("kernel32.dll", EntryPoint = "GetCurrentProcess")]
        internal static extern IntPtr GetCurrentProcess();

        [DllImport("shell32.dll", EntryPoint = "SHGetStockIconInfo")]
        internal static extern int SHGetStockIconInfo(NativeMethods.StockIconId iconId, NativeMethods.StockIconFlags flags, ref NativeMethods.StockIconInfo iconInfo);

        /// <summary>
        /// Imported by ordinal rather than by name; IsOsFeatureAvailable is its only caller here.
        /// </summary>
        [DllImport("shlwapi.dll", EntryPoint = "#437", SetLastError = true)]
        private static extern bool IsOS(int os);

        private NativeMethods()
        {
        }

        /// <summary>
        /// Puts high into the upper 16 bits by multiplying by 65536 and adds low, so low 2 and high
        /// 1 give 65538. The checked context throws OverflowException when the result leaves the
        /// int range, for example with high 32768, and low is added as is without masking.
        /// </summary>
        public static int MakeLong(int low, int high)
        {
            return checked(high * 65536 + low);
        }

        /// <summary>
        /// Fills a 260-character buffer through SHGetFolderPath for the given folder id and returns
        /// the text written there, which is a folder path and not a window class name.
        /// </summary>
        public static string GetWindowClassName(int folder)
        {
            StringBuilder builder = new StringBuilder(260);
            NativeMethods.SHGetFolderPath(IntPtr.Zero, folder, IntPtr.Zero, 0, builder);
            return builder.ToString();
        }

        /// <summary>
        /// Returns the result of the ordinal import for OsFeatureCode; any exception, such as a
        /// missing DLL or entry point, gives false, and ProjectData records and then clears it in
        /// the Visual Basic Err state.
        /// </summary>
        internal static bool IsOsFeatureAvailable()
        {
            bool flag;
            try
            {
                flag = IsOS(OsFeatureCode);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                flag = false;
                ProjectData.ClearProjectError();
            }
            return flag;
        }

        // Fields
        public const int Value30 = 30;
        public const int Value513 = 513;
        public const int Value514 = 514;
        public const int Value1 = 1;
        public const int Value2 = 2;
        public const int Value4 = 4;
        public const int Value8 = 8;
        public const int Value0 = 0;
        public const int Value1B = 1;
        public const int Value1C = 1;
        public const int Value2B = 2;
        public const int Value3 = 3;
        public const int Value3B = 3;
        public const int Value4B = 4;
        public const int Value5 = 5;
        public const int Value6 = 6;
        public const int Value7 = 7;
        public const int Value8B = 8;
        public const int Value9 = 9;
        public const int Value10 = 10;
        public const int Value11 = 11;
        public const int Value11B = 11;
        public const int Value1D = 1;
        public const int Value2C = 2;
        public const int Value4C = 4;
        public const int Value16 = 16;
        public const int Value32 = 0x20;
        public const int Value64 = 0x40;
        public const int Value128 = 0x80;
        public const int Value256 = 0x100;
        public const int Value512 = 0x200;
        public const int Value1024 = 0x400;
        public const int Value2048 = 0x800;
        public const int Value4096 = 0x1000;
        public const int Value8192 = 0x2000;
        public const int Value256B = 0x100;
        public const int Value1E = 1;
        public const int Value0B = 0;
        public const int Value2D = 2;
        public const int Value3C = 3;
        public const int Value1F = 1;
        public const int Value4D = 4;
        public const int Value64B = 0x40;
        public const int Value128B = 0x80;
        public const int Value16B = 0x10;
        public const int Value4E = 4;
        public const int Value256C = 0x100;
        private const int OsFeatureCode = 29;

        /// <summary>
        /// Callback type for EnumWindows, called once for each top-level window with the lParam
        /// given to EnumWindows.
        /// </summary>
        public delegate int EnumWindowsProc(IntPtr hWnd, int lParam);

    }

    /// <summary>
    /// Static wrappers over NativeMethods calls and the shell; the private constructor prevents
    /// instances.
    /// </summary>
    [ComVisible(true)]
    public sealed class ShellHelper
    {
        // Methods
        private ShellHelper()
        {
        }

        /// <summary>
        /// Builds a SHFileOperation request for path, with From and To ending in
        /// StringTable.PathListTerminator, no owner window and no progress title, and returns true
        /// only when the call returns zero.
        /// </summary>
        public static bool DeleteFolder(string path)
        {
            NativeMethods.ShFileOpStruct operation = default(NativeMethods.ShFileOpStruct);
            operation.Hwnd = IntPtr.Zero;
            operation.Function = 3;
            operation.From = path + StringTable.PathListTerminator();
            operation.To = StringTable.PathListTerminator();
            operation.Flags = 80;
            operation.NameMappings = IntPtr.Zero;
            operation.ProgressTitle = null;
            return NativeMethods.SHFileOperation(ref operation) == 0L;
        }

        public static bool HasSubdirectory(string path)
        {
            NativeMethods.FindFileData findData = default(NativeMethods.FindFileData);
            // FindFirstFile receives path joined with the search pattern from StringTable; a
            // handle equal to IntPtr.Zero ends the search with false.
            IntPtr handle = NativeMethods.FindFirstFile(Path.Combine(path, StringTable.LocalText433()), ref findData);
            if (handle.Equals(IntPtr.Zero))
            {
                return false;
            }
            try
            {
                // The do-while checks the entry that FindFirstFile returned before asking
                // FindNextFile for more, so a listing with a single entry is still examined.
                do
                {
                    // The current and parent directory entries are skipped by a binary,
                    // case-sensitive comparison; the first other entry with attribute bit 16 set
                    // returns true.
                    if ((Operators.CompareString(findData.FileName, StringTable.CurrentDirectoryEntry(), false) != 0) && (Operators.CompareString(findData.FileName, StringTable.ParentDirectoryEntry(), false) != 0) && ((findData.FileAttributes & 16) != 0))
                    {
                        return true;
                    }
                }
                while (NativeMethods.FindNextFile(handle, ref findData));
                return false;
            }
            finally
            {
                // Runs on both return paths, so the search handle is closed whether a match was
                // found or the listing ran out.
                NativeMethods.FindClose(handle);
            }
        }

        /// <summary>
        /// With UseShellExecute set, the shell opens path with its associated program, so documents
        /// and folders can be opened as well as executables.
        /// </summary>
        public static void OpenWithShell(string path)
        {
            new Process
            {
                StartInfo = new ProcessStartInfo(path)
                {
                    UseShellExecute = true
                }
            }.Start();
        }

        /// <summary>
        /// Reads token information class 20 into a 4-byte int, and any nonzero value gives true. A
        /// failed query throws a plain Exception whose message ends with the code from
        /// Marshal.GetLastWin32Error.
        /// </summary>
        public static bool IsTokenElevated(IntPtr token)
        {
            bool elevated = false;
            int size = 4;
            int value = 0;
            if (!NativeMethods.GetTokenInformation(token, 20, ref value, size, ref size))
            {
                throw new Exception(StringTable.TokenInformationError() + Marshal.GetLastWin32Error().ToString());
            }
            if (value != 0)
            {
                elevated = true;
            }
            return elevated;
        }

        public static bool IsProcessElevated()
        {
            IntPtr token = IntPtr.Zero;
            bool result;
            // Returns the elevation state read from the process token; an open failure gives
            // false.
            if (NativeMethods.OpenProcessToken(NativeMethods.GetCurrentProcess(), 33554432, ref token))
            {
                result = ShellHelper.IsTokenElevated(token);
            }
            else
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Size is set first because SHGetStockIconInfo needs it. Hand, Exclamation, Asterisk and
        /// Question map to stock ids, and because Error and Stop equal Hand, Warning equals
        /// Exclamation and Information equals Asterisk, those aliases map too. Any exception in the
        /// try, including the NotSupportedException for other values, falls back to GetSystemIcon;
        /// for MessageBoxIcon.None that fallback throws again, so None always ends in
        /// NotSupportedException.
        /// </summary>
        public static Icon GetStockIcon(MessageBoxIcon icon)
        {
            NativeMethods.StockIconInfo info = default(NativeMethods.StockIconInfo);
            info.Size = checked((uint)Marshal.SizeOf(typeof(NativeMethods.StockIconInfo)));
            Icon result;
            try
            {
                NativeMethods.StockIconId id = NativeMethods.StockIconId.Information;
                switch (icon)
                {
                    case MessageBoxIcon.Hand:
                        id = NativeMethods.StockIconId.Error;
                        break;
                    case MessageBoxIcon.Exclamation:
                        id = NativeMethods.StockIconId.Warning;
                        break;
                    case MessageBoxIcon.Asterisk:
                        id = NativeMethods.StockIconId.Information;
                        break;
                    case MessageBoxIcon.Question:
                        id = NativeMethods.StockIconId.Question;
                        break;
                    default:
                        throw new NotSupportedException(StringTable.UnsupportedIconMessage());
                }
                NativeMethods.SHGetStockIconInfo(id, NativeMethods.StockIconFlags.Icon, ref info);

                // Icon.FromHandle wraps the native handle without taking ownership, so disposing
                // the returned Icon does not destroy the handle.
                result = Icon.FromHandle(info.Icon);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = ShellHelper.GetSystemIcon(icon);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Managed fallback that maps the same four MessageBoxIcon values to SystemIcons and throws
        /// NotSupportedException for anything else.
        /// </summary>
        private static Icon GetSystemIcon(MessageBoxIcon icon)
        {
            Icon result;
            switch (icon)
            {
                case MessageBoxIcon.Hand:
                    result = SystemIcons.Error;
                    break;
                case MessageBoxIcon.Question:
                    result = SystemIcons.Question;
                    break;
                case MessageBoxIcon.Exclamation:
                    result = SystemIcons.Warning;
                    break;
                case MessageBoxIcon.Asterisk:
                    result = SystemIcons.Information;
                    break;
                default:
                    throw new NotSupportedException(StringTable.UnsupportedIconMessage());
            }
            return result;
        }

        /// <summary>
        /// Passes the result of NativeMethods.IsOsFeatureAvailable through, which is false when the
        /// native call fails.
        /// </summary>
        public static bool IsFeatureSupported()
        {
            return NativeMethods.IsOsFeatureAvailable();
        }

    }

    /// <summary>
    /// Reads the running OS version from Environment.OSVersion and checks WMI data for
    /// virtual-machine markers.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule, ComVisible(true)]
    public sealed class OsInfo
    {
        // Methods
        public static int GetWindowsVersionCode()
        {
            // Returns 0 to 11, matching the positions of the WindowsVersion members from Win95 to
            // Win8; for example NT 6.1 gives 10, which is Win7. Minor versions not listed on
            // either platform, and any other platform, fall through to 0, the same code as Win95,
            // while an NT major version outside 3 to 6, such as 10, throws.
            OperatingSystem osVersion = Environment.OSVersion;
            PlatformID platform = osVersion.Platform;
            int minor;

            switch (platform)
            {
                case PlatformID.Win32Windows:
                    minor = osVersion.Version.Minor;
                    switch (minor)
                    {
                        case 0:
                            {
                                return 0;
                            }
                        case 10:
                            {
                                int revision = osVersion.Version.Revision;
                                // The revision is compared as text with a string from StringTable;
                                // a match gives 2 and any other revision gives 1.
                                if (Operators.CompareString(revision.ToString(), StringTable.CachedString1058(), false) == 0)
                                {
                                    return 2;
                                }
                                return 1;
                            }
                        case 90:
                            {
                                return 3;
                            }
                    }
                    break;

                case PlatformID.Win32NT:
                    int major = osVersion.Version.Major;
                    switch (major)
                    {
                        case 3:
                            {
                                return 4;
                            }
                        case 4:
                            {
                                return 5;
                            }
                        case 5:
                            {
                                int ntMinor = osVersion.Version.Minor;
                                switch (ntMinor)
                                {
                                    case 0:
                                        {
                                            return 6;
                                        }
                                    case 1:
                                        {
                                            return 7;
                                        }
                                    case 2:
                                        {
                                            return 8;
                                        }
                                }
                                break;
                            }
                        case 6:
                            {
                                switch (osVersion.Version.Minor)
                                {
                                    case 0:
                                        {
                                            return 9;
                                        }
                                    case 1:
                                        {
                                            return 10;
                                        }
                                    case 2:
                                        {
                                            return 11;
                                        }
                                }
                                break;
                            }
                        default:
                            {
                                throw new Exception(StringTable.UnknownWindowsVersionMessage());
                            }
                    }
                    break;
            }
            osVersion = null;
            return 0;
        }

        /// <summary>
        /// Runs the WMI query from StringTable and lowercases one property of each result; the
        /// first value that contains either marker returns true, and no match or only null values
        /// gives false. The non-short-circuit | evaluates both Contains calls but gives the same
        /// result as ||.
        /// </summary>
        public static bool IsVirtualMachine()
        {
            IEnumerator enumerator = new ManagementObjectSearcher(StringTable.VirtualMachineQuery()).Get().GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    object value = RuntimeHelpers.GetObjectValue(((ManagementObject)enumerator.Current)[StringTable.HardwarePropertyName()]);
                    if (value != null)
                    {
                        string text = value.ToString().ToLower();
                        if (text.Contains(StringTable.VirtualMachineMarker1()) | text.Contains(StringTable.VirtualMachineMarker2()))
                        {
                            return true;
                        }
                    }
                }
            }
            finally
            {
                // Runs even when the loop returns early, so the enumerator is always disposed.
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
            return false;
        }

        /// <summary>
        /// The ordinal values 0 to 11 of these members are the codes GetWindowsVersionCode returns.
        /// </summary>
        public enum WindowsVersion
        {
            // Fields
            Win95,
            Win98,
            Win98SE,
            WinMe,
            WinNT351,
            WinNT4,
            Win2000,
            WinXP,
            Win2003,
            WinVista,
            Win7,
            Win8
        }
    }

    /// <summary>
    /// Appends text lines to one file and opens and closes it for every line, so the file is not
    /// held open between calls.
    /// </summary>
    [ComVisible(true)]
    public class LogFileWriter
    {
        // Methods
        public LogFileWriter()
        {
            logFilePath = StringTable.DefaultLogFilePath();
        }

        /// <summary>
        /// The default path is assigned and then replaced by the argument, so a null or empty
        /// argument is kept and resolved on the first append.
        /// </summary>
        public LogFileWriter(string path)
        {
            logFilePath = StringTable.DefaultLogFilePath();
            logFilePath = path;
        }

        public string GetLogFilePath() => logFilePath;

        public void AppendLine(string line)
        {
            // CompareString treats null as an empty string, so a null path also lands here.
            // Path.GetTempFileName creates an empty file in the system temp folder, and only its
            // name is reused inside AppConfig's temp folder; the resulting path is kept for later
            // calls.
            if (Operators.CompareString(logFilePath, string.Empty, false) == 0)
            {
                logFilePath = Path.Combine(AppConfig.GetInstance().TempFolder(), Path.GetFileName(Path.GetTempFileName()));
            }
            // File.OpenWrite opens an existing file at its start or creates a new one, so moving
            // Position to Length makes the line append instead of overwriting earlier text.
            StreamWriter writer = new StreamWriter(File.OpenWrite(logFilePath), Encoding.Default);
            writer.BaseStream.Position = writer.BaseStream.Length;
            writer.WriteLine(line);
            // Close flushes the buffered line and releases the file handle.
            writer.Close();
        }

        /// <summary>
        /// Each element is converted with the Visual Basic Conversions.ToString and written by its
        /// own AppendLine call, so the file is reopened for every line.
        /// </summary>
        public void AppendLines(IList lines)
        {
            IEnumerator enumerator = null;
            try
            {
                enumerator = lines.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    string line = Conversions.ToString(enumerator.Current);
                    this.AppendLine(line);
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
        }

        // Fields
        private string logFilePath;
    }

    /// <summary>
    /// Converts a byte array to and from a single-entry zip archive that is held entirely in
    /// memory.
    /// </summary>
    [ComVisible(true)]
    public class ZipHelper
    {
        // Methods
        public static byte[] Compress(byte[] data)
        {
            ZipOutputStream zipStream = null;
            Stream stream = null;
            try
            {
                stream = new MemoryStream();
                zipStream = new ZipOutputStream(stream);
                // Level 9 is the highest compression level that ZipOutputStream accepts.
                zipStream.SetLevel(9);
                DateTime now = DateTime.Now;
                // The entry is named after the current tick count and stamped with the current
                // time; Decompress reads the first entry whatever its name.
                ZipEntry entry = new ZipEntry(now.Ticks.ToString())
                {
                    DateTime = DateTime.Now,
                    Size = data.Length
                };
                zipStream.PutNextEntry(entry);
                zipStream.Write(data, 0, data.Length);
                // Finish writes the archive's closing records, and the bytes are read before
                // finally closes the streams, so the returned array holds the complete archive.
                zipStream.Finish();
                zipStream.Flush();
                stream.Seek(0L, SeekOrigin.Begin);
                // Seeking back to 0 lets BinaryReader copy the whole memory stream, and the
                // checked cast throws OverflowException if the length exceeds the int range.
                return new BinaryReader(stream).ReadBytes(checked((int)stream.Length));
            }
            finally
            {
                // When data is null, the NullReferenceException at data.Length happens after both
                // streams exist, so they are still closed here.
                zipStream.Close();
                stream.Close();
            }
        }

        public static byte[] Decompress(byte[] data)
        {
            Stream stream = null;
            ZipInputStream zipStream = null;
            BinaryReader reader = null;
            try
            {
                stream = new MemoryStream(data);
                zipStream = new ZipInputStream(stream);
                // Only the first entry is read, and any further entries are ignored.
                ZipEntry entry = zipStream.GetNextEntry();
                reader = new BinaryReader(zipStream);
                // A size of -1 means the header did not record it, so the method throws
                // ArgumentException instead of reading an unknown amount.
                if (entry.Size != -1L)
                {
                    // Reads the entry's recorded size.
                    return reader.ReadBytes(checked((int)entry.Size));
                }
                throw new ArgumentException(StringTable.UnknownEntrySizeMessage());
            }
            finally
            {
                // The reader is null when an exception occurred before it was created.
                if (reader != null)
                {
                    reader.Close();
                }
                zipStream.Close();
                stream.Close();
            }
        }

    }


}
