/*
 * Loads an embedded assembly resource as a System.Drawing image, finding it by the given type's
 * namespace plus the resource name.
 */
namespace Documents
{
    using App.Resources;
    using System;
    using System.Drawing;
    using System.IO;
    using System.Reflection;

    public class ResourceImageLoader
    {
        private ResourceImageLoader()
        {
        }


        public static Image LoadImageResource(Type classType, string sResourceName)
        {
            Stream manifestResourceStream = classType.Assembly.GetManifestResourceStream(classType, sResourceName);
            if (manifestResourceStream == null)
            {
                return null;
            }
            // The stream has to stay open for as long as the returned image is used.
            return Image.FromStream(manifestResourceStream);
        }


    }
}
