using System;
using System.Drawing;

namespace OBVEVO.Common.CS.UI.DocumentPreview
{
    /// <summary>
    /// A picture of a file for the attachment preview, at most width x height: a picture file is
    /// scaled down keeping its proportions; any other file (or IconOnly) gives the icon of its type.
    /// </summary>
    public static class WindowsThumbnailProvider
    {
        public static Bitmap GetThumbnail(string fileName, int width, int height, ThumbnailOptions options)
        {
            if ((options & ThumbnailOptions.IconOnly) == 0)
            {
                try
                {
                    using (var image = Image.FromFile(fileName))
                    {
                        double scale = Math.Min(1.0, Math.Min((double)width / image.Width, (double)height / image.Height));
                        return new Bitmap(image, Math.Max(1, (int)(image.Width * scale)), Math.Max(1, (int)(image.Height * scale)));
                    }
                }
                catch (OutOfMemoryException)
                {
                    // Image.FromFile reports a file that is no picture this way.
                    if ((options & ThumbnailOptions.ThumbnailOnly) != 0) throw;
                }
            }
            using (var icon = Icon.ExtractAssociatedIcon(fileName))
            {
                return icon.ToBitmap();
            }
        }
    }
}
