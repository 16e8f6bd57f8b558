/*
 * Extracts the watermark image embedded in the executing assembly to a temporary PNG file and
 * later deletes it; the two methods are used as a pair around PDF generation.
 */
using log4net;
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Drawing.Drawing2D;
using System.Reflection;

namespace OBVEVO.Reports.CS.ReportLib.PDFGenerator
{
    internal class ImageUtils
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(ImageUtils));


       

        public static string GetWatermarkPath()
        {
            // The file name is fixed, so every call writes to and returns the same path in the
            // user's temp folder, overwriting the previous copy.
            var tempImagePath = Path.Combine(Path.GetTempPath(), "wm" + ".png");
            var assembly = Assembly.GetExecutingAssembly();
            var resourceName = assembly.GetManifestResourceNames().FirstOrDefault(r => r.Contains("pattern_wm"));
            Bitmap bitmap = new Bitmap(assembly
                .GetManifestResourceStream(resourceName));


            bitmap.Save(tempImagePath);
            return tempImagePath;
        }

        public static void DeleteWatermarkImageAfterGeneration(string tempImagePath)
        {
            // A missing file is ignored, so a second call, or a call with a path that was never
            // created, does nothing.
            if (File.Exists(tempImagePath))
            {
                File.Delete(tempImagePath);   
            }
        }
    }
}
