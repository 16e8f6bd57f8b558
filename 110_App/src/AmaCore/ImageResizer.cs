/*
 * Shrinks images so that neither side goes past the limits set at construction, keeping the aspect
 * ratio. ResizeFile loads the file into memory, gets a scaled copy from ResizeImage, and writes it
 * back in the original format through a temporary file. If loading fails or the image already
 * fits, the file is left as it is.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

namespace AmaCore
{
    [ComVisible(true)]
    public class ImageResizer
    {
        private int maxWidth;
        private int maxHeight;

        public ImageResizer(int maxWidth, int maxHeight)
        {
            this.maxWidth = maxWidth;
            this.maxHeight = maxHeight;
        }

        public int GetMaxWidth()
        {
            return maxWidth;
        }

        public int GetMaxHeight()
        {
            return maxHeight;
        }

        /// <summary>
        /// Уменьшает изображение в файле до допустимых размеров и перезаписывает файл
        /// </summary>
        public void ResizeFile(string fileName)
        {
            Image image = LoadImage(fileName);
            if (image == null)
                return;

            // The format is read first because ResizeImage disposes the source image.
            ImageFormat format = image.RawFormat;
            Image resized = ResizeImage(image);
            if (resized == null)
                return;

            // The original is deleted and replaced only after the save to the ".tmp" file has
            // finished.
            string tempName = fileName + ".tmp";
            using (FileStream stream = new FileStream(tempName, FileMode.Create))
            {
                resized.Save(stream, format);
            }
            File.Delete(fileName);
            File.Move(tempName, fileName);
        }

        /// <summary>
        /// Возвращает уменьшенную копию изображения или null, если уменьшать не нужно
        /// </summary>
        public Image ResizeImage(Image image)
        {
            if (image == null)
                return null;
            // Returns null without disposing the input when both sides already fit.
            if (image.Width <= GetMaxWidth() && image.Height <= GetMaxHeight())
                return null;

            // The side with the larger size-to-limit percent is set to its limit, and the other
            // side is scaled by 100/percent; for example, 2000x1000 with limits 800x600 gives 250
            // versus about 166.7, so the result is 800 by 1000/100*40 = 400.
            double widthPercent = GetPercent(GetMaxWidth(), image.Width);
            double heightPercent = GetPercent(GetMaxHeight(), image.Height);
            int newWidth;
            int newHeight;
            if (heightPercent > widthPercent)
            {
                double scale = 100d / heightPercent * 100d;
                newWidth = Convert.ToInt32(image.Width / 100d * scale);
                newHeight = GetMaxHeight();
            }
            else
            {
                double scale = 100d / widthPercent * 100d;
                newHeight = Convert.ToInt32(image.Height / 100d * scale);
                newWidth = GetMaxWidth();
            }

            Bitmap bitmap = new Bitmap(newWidth, newHeight);
            bitmap.MakeTransparent();
            Graphics graphics = Graphics.FromImage(bitmap);
            graphics.CompositingQuality = CompositingQuality.HighQuality;
            graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
            graphics.DrawImage(image, 0, 0, newWidth, newHeight);
            graphics.Flush();
            // The source is disposed here, so callers must not use it after a non-null return.
            image.Dispose();
            return bitmap;
        }

        private Image LoadImage(string fileName)
        {
            try
            {
                byte[] buffer;
                int length;
                using (FileStream fileStream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                {
                    // Files larger than int.MaxValue bytes throw here; that exception, a missing
                    // file and undecodable data all end in the catch, which returns null.
                    length = checked((int)fileStream.Length);
                    buffer = new byte[length + 1];
                    BinaryReader reader = new BinaryReader(fileStream);
                    reader.Read(buffer, 0, length);
                }
                // Decoding from a memory copy means the file handle is already closed before
                // ResizeFile deletes the file.
                MemoryStream memoryStream = new MemoryStream(buffer, 0, length);
                return Image.FromStream(memoryStream);
            }
            catch (Exception)
            {
                return null;
            }
        }

        private double GetPercent(int limit, int size)
        {
            return size / Convert.ToDouble(limit) * 100d;
        }
    }
}
