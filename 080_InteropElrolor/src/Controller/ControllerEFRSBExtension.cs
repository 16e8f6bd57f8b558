/*
 * String extension that replaces each forward slash with a space; null or empty input is returned
 * unchanged.
 */
namespace Interop.Elrolor.Controller
{
    public static class ControllerEFRSBExtension
    {
        public static string ClearFileNameFromSpecialCharacters(this string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                return fileName;
            }
            return fileName.Replace("/", " ");
        }
    }
}
