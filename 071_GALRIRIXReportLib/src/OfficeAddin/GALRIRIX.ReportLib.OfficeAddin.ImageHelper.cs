/*
 * Loads an image from a resource embedded in the assembly of a given type, named relative to that
 * type's namespace; returns null when absent.
 */
using System;
using System.Drawing;
using System.Reflection;


namespace GALRIRIX.ReportLib.OfficeAddin
{
    public class ImageHelper
    {
        private ImageHelper() { }

        public static Image LoadImageFromResurce(Type _type, string name)
        {
            System.IO.Stream st = _type.Assembly.GetManifestResourceStream(_type, name);
            if (st == null) return null;
            return Image.FromStream(st);
        }
    }
}
