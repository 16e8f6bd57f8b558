/*
 * Loads an embedded image by file name, scoped to the namespace of this type, and returns null
 * when no such resource exists.
 */
using System;
using System.Drawing;
using System.IO;

namespace App.Lists
{
    /// <summary>
    /// Loads images embedded in the assembly.
    /// </summary>
    public class ResourceImages
    {
        public const string SearchIconFile = "control_search.png";
        public const string SpinnerIconFile = "spinner.gif";

        public static Image LoadImage(string name)
        {
            Type type = typeof(ResourceImages);
            Stream stream = type.Assembly.GetManifestResourceStream(type, name);
            if (stream == null)
            {
                return null;
            }
            // The stream is left open, because GDI+ needs it for the whole lifetime of the image.
            return Image.FromStream(stream);
        }
    }
}
