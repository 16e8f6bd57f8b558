/*
 * Loads an image embedded as a manifest resource, with the name resolved against the given type's
 * namespace; returns null when no such resource exists.
 */
using System;
using System.Drawing;
using System.IO;

namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
    public class ImageHelper
    {
        private ImageHelper()
        {
        }

        public static Image LoadImageFromResurce(Type _type, string name)
        {
            Stream stream = _type.Assembly.GetManifestResourceStream(_type, name);
            if (stream == null)
                return null;
            return Image.FromStream(stream);
        }
    }
}
