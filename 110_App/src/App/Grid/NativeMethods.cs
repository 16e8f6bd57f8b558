/*
 * Win32 P/Invoke declarations from user32, kernel32, uxtheme, the HTML Help control and shell32,
 * with the constants and marshaling layouts they take. The Sequential layout attributes keep the
 * field order that mirrors the native layouts, so fields must not be reordered or retyped. Callers
 * such as ShellHelper fill these types and pass them to the extern methods. Nothing here holds
 * state.
 */
namespace App.Grid
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Text;

    public sealed class NativeMethods
    {
        /// <summary>
        /// Several constants share a value: Flag1 and AltFlag1 are both 1, and ModeTwo, AltModeTwo
        /// and AltModeTwoB are all 2. A number compared against them cannot tell which name it came
        /// from.
        /// </summary>
        public const int ShowCodeEleven = 11;
        public const int ShowCodeThirty = 30;
        public const int LeftButtonDown = 513;
        public const int LeftButtonUp = 514;
        public const int ShowMinimize = 6;
        public const int ShowNormal = 1;
        public const int ShowMinimized = 2;
        public const int ShowNoActivate = 4;
        public const int ShowNa = 8;
        public const int ShowHide = 0;
        public const int Flag1 = 1;
        public const int AltFlag1 = 1;
        public const int Flag2 = 2;
        public const int AltFlag3 = 3;
        public const int Flag3 = 3;
        public const int AltFlag4 = 4;
        public const int Flag5 = 5;
        public const int AltFlag6 = 6;
        public const int Flag7 = 7;
        public const int AltFlag8 = 8;
        public const int Flag9 = 9;
        public const int AltFlag10 = 10;
        public const int Flag11 = 11;
        public const int AltFlag11 = 11;
        public const int ModeTwo = 2;
        public const int AltModeTwo = 2;
        public const int ModeOne = 1;
        public const int AltModeTwoB = 2;
        public const int Flag4 = 4;
        public const int AltFlag16 = 16;
        public const int Flag32 = 32;
        public const int Flag64 = 64;
        public const int Flag128 = 128;
        public const int Flag256 = 256;
        public const int Flag512 = 512;
        public const int Flag1024 = 1024;
        public const int Flag2048 = 2048;
        public const int Flag4096 = 4096;
        public const int Flag8192 = 8192;
        public const int AltFlagOneT = 1;
        public const int FlagTwoU = 2;
        public const int AltFlag3U = 3;
        public const int FlagFourV = 4;
        public const int AltFlag64V = 64;
        public const int FlagOneTwentyEightW = 128;
        public const int AltFlag16W = 16;
        public const int FlagFourX = 4;
        public const int AltFlag256X = 256;

        /// <summary>
        /// Some imports declare window handles as uint and others as IntPtr. A handle from
        /// FindWindow goes straight into ShowWindow, SetForegroundWindow and GetWindowPlacement,
        /// which all take uint.
        /// </summary>
        [DllImport("USER32.DLL")]
        public static extern int SetForegroundWindow(uint windowHandle);
        [DllImport("USER32.DLL")]
        public static extern uint ShowWindow(uint windowHandle, int command);
        [DllImport("USER32.DLL")]
        public static extern bool BringWindowToTop(IntPtr windowHandle);
        [DllImport("USER32.DLL")]
        public static extern int EnumWindows(C callback, IntPtr parameter);
        [DllImport("USER32.DLL")]
        public static extern bool SendMessage(IntPtr windowHandle, int message, int wParam, int lParam);
        [DllImport("USER32.DLL")]
        public static extern int GetClassName(IntPtr windowHandle, [Out] StringBuilder className, int maxCount);
        /// <summary>
        /// placement is a class passed [In, Out], so the caller's own object receives the native
        /// results; its constructor presets Length beforehand.
        /// </summary>
        [DllImport("USER32.DLL")]
        public static extern uint GetWindowPlacement(uint windowHandle, [In, Out] WindowPlacement placement);
        [DllImport("USER32.DLL")]
        public static extern uint FindWindow(string className, string windowName);
        /// <summary>
        /// versionInfo is passed by ref, and GetVersionEx requires the caller to set Size to the
        /// struct's marshaled size first.
        /// </summary>
        [DllImport("kernel32.dll")]
        public static extern bool GetVersionEx(ref OsVersionInfo versionInfo);
        [DllImport("USER32.DLL")]
        public static extern int MessageBeep(int type);
        [DllImport("kernel32.dll", EntryPoint="GetUserDefaultLCID")]
        public static extern int GetUserDefaultLcid();
        /// <summary>
        /// ExactSpelling with Unicode binds the exact export name with no A/W suffix search. Each
        /// StringBuilder needs at least the capacity passed in the length argument after it.
        /// </summary>
        [DllImport("UXTHEME.DLL", CharSet=CharSet.Unicode, ExactSpelling=true)]
        public static extern int GetCurrentThemeName(StringBuilder themeFileName, int themeFileNameLength, StringBuilder colorName, int colorNameLength, StringBuilder sizeName, int sizeNameLength);
        [DllImport("USER32.DLL")]
        public static extern bool GetCursorPos(out Point point);
        [DllImport("HHCTRL.OCX", CharSet=CharSet.Auto)]
        public static extern uint HtmlHelp(IntPtr caller, string file, uint command, int data);
        /// <summary>
        /// The Auto character set matches FindData's, so the name buffers are read in the same
        /// character width the function writes them.
        /// </summary>
        [DllImport("kernel32.dll", CharSet=CharSet.Auto)]
        public static extern IntPtr FindFirstFile(string fileName, out FindData findData);
        [DllImport("kernel32.dll", CharSet=CharSet.Auto)]
        public static extern IntPtr FindFirstFileEx(string fileName, FindSearchOption infoLevel, IntPtr findData, FindInfoLevel searchOption, IntPtr searchFilter, uint additionalFlags);
        [DllImport("kernel32.dll", CharSet=CharSet.Auto)]
        public static extern bool FindNextFile(IntPtr findHandle, out FindData findData);
        [DllImport("kernel32.dll", CharSet=CharSet.Auto)]
        public static extern bool FindClose(IntPtr findHandle);
        [DllImport("shell32.dll", EntryPoint="SHFileOperation", CharSet=CharSet.Auto)]
        public static extern int ShFileOperation(ref FileOperation operation);

        /// <summary>
        /// Packs two 16-bit halves into one int: low is masked to its lower 16 bits and high is
        /// shifted up unmasked. MakeLong(5, 2) gives (2 &lt;&lt; 16) | 5 = 131077, MakeLong(-1, 0)
        /// gives 65535, and a high of 0x10000 shifts out to 0.
        /// </summary>
        public static int MakeLong(int low, int high) => 
            ((high << 0x10) | (low & 0xffff));

        private NativeMethods()
        {
        }

        [StructLayout(LayoutKind.Sequential)]
        public class NativePoint
        {
            /// <summary>
            /// X2 comes first and Y second, in the native point's x-then-y order.
            /// </summary>
            public int X2;
            public int Y;

            public NativePoint()
            {
            }

            public NativePoint(int x, int y)
            {
                this.X2 = x;
                this.Y = y;
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        public class NativeRect
        {
            /// <summary>
            /// Native rectangle order; Right and Bottom are edges, not a width and height.
            /// </summary>
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;

            public NativeRect()
            {
            }

            public NativeRect(int left, int top, int right, int bottom)
            {
                this.Left = left;
                this.Top = top;
                this.Right = right;
                this.Bottom = bottom;
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        public class WindowPlacement
        {
            public uint Length;
            public uint Flags;
            public uint ShowCmd;
            public NativeMethods.NativePoint MinPosition;
            public NativeMethods.NativePoint MaxPosition;
            public NativeMethods.NativeRect NormalPosition;

            public WindowPlacement()
            {
                // Length must equal the marshaled size before GetWindowPlacement reads the object,
                // so every new instance is ready for that call.
                this.Length = (uint) Marshal.SizeOf(this);
            }
        }

        public class ThemeNames
        {
            public const string NormalColor = "NormalColor";
            public const string Metallic = "Metallic";
            public const string HomeStead = "HomeStead";
        }

        /// <summary>
        /// The ByValTStr fields are inline buffers of 260 and 14 characters, which keeps the struct
        /// a fixed size; its byte size depends on the Auto character set.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto), Serializable]
        public struct FindData
        {
            public FileAttributes Attributes;
            public System.Runtime.InteropServices.ComTypes.FILETIME CreationTime;
            public System.Runtime.InteropServices.ComTypes.FILETIME LastAccessTime;
            public System.Runtime.InteropServices.ComTypes.FILETIME LastWriteTime;
            /// <summary>
            /// The file size is split in two: size = ((long)SizeHigh &lt;&lt; 32) | SizeLow. A 5
            /// GiB file has SizeHigh 1 and SizeLow 1073741824.
            /// </summary>
            public uint SizeHigh;
            public uint SizeLow;
            public uint Reserved0;
            public uint Reserved1;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
            public string FileName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst=14)]
            public string AlternateFileName;
        }

        public enum FindInfoLevel
        {
            Standard,
            Basic,
            Max
        }

        /// <summary>
        /// No CharSet is given, so default Ansi marshaling makes CsdVersion an inline 128-byte
        /// buffer, matching the GetVersionEx import, which also uses the default.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct OsVersionInfo
        {
            public int Size;
            public int MajorVersion;
            public int MinorVersion;
            public int BuildNumber;
            public int PlatformId;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst=0x80)]
            public string CsdVersion;
            public short ServicePackMajor;
            public short ServicePackMinor;
            public short SuiteMask;
            public byte ProductType;
            public byte Reserved;
        }

        public enum ShellStatus
        {
            /// <summary>
            /// Values run from 0 to 3, then jump to 15 and 18 (0x12).
            /// </summary>
            Zero,
            One,
            Two,
            Three,
            Fifteen = 15,
            Eighteen = 0x12
        }

        public enum FindSearchOption
        {
            SearchNameMatch
        }

        [StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto)]
        public struct FileOperation
        {
            public IntPtr Owner;
            /// <summary>
            /// Operation marshals as a 4-byte unsigned value and Aborted as a 4-byte Win32 BOOL,
            /// which keeps the native field sizes; the shell can write Aborted back through the ref
            /// call.
            /// </summary>
            [MarshalAs(UnmanagedType.U4)]
            public int Operation;
            public string SourcePath;
            public string DestinationPath;
            public int Flags;
            [MarshalAs(UnmanagedType.Bool)]
            public bool Aborted;
            public IntPtr NameMappings;
            public string ProgressTitle;
        }
    }
}
