/*
 * Turns raw image bytes into a base64 PNG string for print forms. The image is first padded to a
 * square with transparent margins and centred, so it keeps its proportions. Any decoding or
 * drawing error is logged, and null is returned instead of a string.
 */
using log4net;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;

namespace qualavik.obledor.Helpers
{
    /// <summary>
    /// Хелпер для обработки изображений
    /// </summary>
    internal static class ImageHelper
    {
        private static ILog _log = LogManager.GetLogger("ImageHelper");

        /// <summary>
        /// Подготовить изображение base64
        /// </summary>
        /// <param name="imageBytes">Данные изображения</param>
        /// <returns>Строка для вставки изображения на печатную форму</returns>
        internal static string PrepareAsBase64(this byte[] imageBytes)
        {
            try
            {
                // The using chain disposes the output stream, square bitmap, decoded image and
                // input stream in reverse order after the string is built.
                using (var inMs = new MemoryStream(imageBytes))
                using (var origImage = Image.FromStream(inMs))
                using (var image = DrawToSquare(origImage))
                using (var outMs = new MemoryStream())
                {
                    // PNG keeps the alpha channel, so the padding stays transparent.
                    image.Save(outMs, ImageFormat.Png);
                    return Convert.ToBase64String(outMs.ToArray());
                }
            }
            catch (Exception ex)
            {
                _log.Error("Ошибка при конвертации изображения в base64!", ex);
            }
            return null;
        }

        private static System.Drawing.Image DrawToSquare(System.Drawing.Image image)
        {
            // The side is the larger dimension: 300x200 gives a 300x300 canvas with x = 0 and y =
            // 50.
            var maxSide = image.Width > image.Height ? image.Width : image.Height;
            var bitmap = new System.Drawing.Bitmap(maxSide, maxSide);

            // Integer division rounds odd gaps down: 301x200 gives y = 101 / 2 = 50.
            var x = (maxSide - image.Width) / 2;
            var y = (maxSide - image.Height) / 2;
            using (var g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.Transparent);
                // SourceCopy writes the source pixels, alpha included, instead of blending them
                // over the cleared background.
                g.CompositingMode = CompositingMode.SourceCopy;
                g.CompositingQuality = CompositingQuality.HighQuality;
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.SmoothingMode = SmoothingMode.HighQuality;
                g.DrawImage(image, x, y, image.Width, image.Height);
            }
            // The caller owns the new bitmap and must dispose it.
            return bitmap;
        }
    }
}
