/*
 * Loads images embedded as manifest resources of the assembly that holds IconList, looking each up
 * by file name scoped to IconList's namespace; the constants are resource names callers can pass.
 */
namespace GALRIRIX.Economic.Subjects.UI.Icons {
	using System;
    using System.Drawing;
    using System.Reflection;

	#region IconList

	/// <summary>
	/// Class for retrieving an image embedded in this assembly's resources.
	/// </summary>
    public class IconList {
        public const string ControlSearch = "control_search.png";
        public const string Spinner = "spinner.gif";

        public static Image GetImage(string imageName) {
            System.Type type = typeof(IconList);
            System.IO.Stream stream = type.Assembly.GetManifestResourceStream(type, imageName);
            
            // Returns null instead of throwing when no resource matches the given name.
            return stream is null ? null : Image.FromStream(stream);
        }
	}
	#endregion
}
