/*
 * Lists every screen that Windows Forms reports, with its device name, primary flag, pixel bounds
 * as "WxH" and a GDI scale percentage. The count comes separately from
 * SystemInformation.MonitorCount. Any exception ends the listing and keeps the screens already
 * added.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class Monitors
    {
        /// <summary>
        /// These are GetDeviceCaps indices: VERTRES is the logical screen height and DESKTOPVERTRES
        /// is the physical desktop height.
        /// </summary>
        public enum DeviceCap
        {
            VERTRES = 10,
            DESKTOPVERTRES = 117,
        }

        [DllImport("gdi32.dll")]
        static extern int GetDeviceCaps(IntPtr hdc, int nIndex);

        public static DiagnosticModel.monitors GetInfo()
        {
            var monitors = new DiagnosticModel.monitors();
            monitors.monitors_list = new List<DiagnosticModel.monitor>();
            monitors.count = SystemInformation.MonitorCount;

            try
            {
                foreach (var screen in Screen.AllScreens)
                {
                    var mon = new DiagnosticModel.monitor();
                    mon.name = screen.DeviceName;
                    mon.primary = screen.Primary;
                    mon.resolution = screen.Bounds.Width.ToString() + "x" + screen.Bounds.Height.ToString();
                    mon.scale = GetScale();
                    monitors.monitors_list.Add(mon);
                }
            }
            catch { }

            return monitors;
        }

        /// <summary>
        /// Reads both heights from the desktop device context rather than from a given screen, and
        /// truncates the ratio. For example, 1080 physical over 720 logical gives "150%", and 1080
        /// over 810 gives "133%".
        /// </summary>
        private static string GetScale()
        {
            //graphics object
            Graphics g = Graphics.FromHwnd(IntPtr.Zero);
            IntPtr desktop = g.GetHdc();
            int LogicalScreenHeight = GetDeviceCaps(desktop, (int)DeviceCap.VERTRES);
            int PhysicalScreenHeight = GetDeviceCaps(desktop, (int)DeviceCap.DESKTOPVERTRES);
            int ScreenScalingFactor = (int)((float)PhysicalScreenHeight / (float)LogicalScreenHeight * 100.0f);

            return string.Format("{0}%", ScreenScalingFactor.ToString());
        }
    }
}
