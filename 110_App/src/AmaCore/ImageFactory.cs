/*
 * Builds small in-memory images: a filled, anti-aliased circle with an optional grey outline, or
 * an image decoded from a resource embedded in an assembly. The string overload of
 * CreateCircleImage only converts an HTML colour such as "#FF0000" and delegates to the Color
 * overload.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace AmaCore
{
    [ComVisible(true)]
    public class ImageFactory
    {

        public ImageFactory()
        {
        }
        public static Image CreateCircleImage(string htmlColor, int radius = 8, int borderWidth = 1)
        {
            return CreateCircleImage(System.Drawing.ColorTranslator.FromHtml(htmlColor), radius, borderWidth);
        }
        public static Image CreateCircleImage(Color color, int radius = 8, int borderWidth = 1)
        {
            // The bitmap is a square twice the radius wide, and checked arithmetic throws
            // OverflowException rather than wrapping. With the defaults (radius 8, border 1) the
            // bitmap is 16x16 and the ellipse box is 14x14.
            int size = checked(radius * 2);
            Bitmap bitmap = new Bitmap(size, size);
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                Brush brush = new SolidBrush(color);
                Pen pen = new Pen(System.Drawing.Color.Gray, checked((float)borderWidth));
                // A zero border width still draws an outline, but with a transparent pen, so
                // nothing visible appears.
                if (borderWidth == 0)
                {
                    pen = new Pen(System.Drawing.Color.Transparent, checked((float)borderWidth));
                }
                checked
                {
                    // Fill and outline share one box anchored at 0,0 and shrunk by twice the
                    // border width. The unused strip therefore lies along the right and bottom
                    // edges, two pixels wide with the defaults.
                    graphics.FillEllipse(brush, 0, 0, size - borderWidth * 2, size - borderWidth * 2);
                }
                checked
                {
                    graphics.DrawEllipse(pen, 0, 0, size - borderWidth * 2, size - borderWidth * 2);
                }
            }
            return bitmap;
        }
        /// <summary>
        /// Looks the name up in the namespace of the given type inside that type's assembly.
        /// Returns null when no such resource exists, otherwise an image decoded from the stream.
        /// </summary>
        public static Image LoadEmbeddedImage(Type type, string resourceName)
        {
            Stream manifestResourceStream = type.Assembly.GetManifestResourceStream(type, resourceName);
            Image image;
            if (Information.IsNothing(manifestResourceStream))
            {
                image = null;
            }
            else
            {
                image = Image.FromStream(manifestResourceStream);
            }
            return image;
        }
    }
}
