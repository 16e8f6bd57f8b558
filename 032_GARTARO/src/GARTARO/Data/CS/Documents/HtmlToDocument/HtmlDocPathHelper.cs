/*
 * Builds paths to the HTML generation assets, the template folder and the generator page by
 * joining PathHelper.FormsPath with fixed relative parts. Each property recomputes its path on
 * every read, so any change to FormsPath shows up at once.
 */
using System.IO;
using OBVEVO.WebForms.Helpers;

namespace GARTARO.Data.CS.Documents.HtmlToDocument
{
    /// <summary>
    /// Класс, хранящий пути для документов HTML с помощью относительного пути
    /// </summary>
    public static class HtmlDocPathHelper
    {
        public static string AssetsPath { get { return Path.Combine(PathHelper.FormsPath, "assets"); } }
        /// <summary>
        /// The header and style files lie under AssetsPath, so both follow it.
        /// </summary>
        public static string DefaultHeaderForWord { get { return Path.Combine(AssetsPath, "libs/inner/htmlGeneration/headerForWord.html"); } }
        public static string DefaultStylesForWord { get { return Path.Combine(AssetsPath, "libs/inner/htmlGeneration/wordStyles.html"); } }
        public static string PathToDocTemplates { get { return Path.Combine(PathHelper.FormsPath, "Documents/Templates"); } }
        public static string PathToDocGenerator { get { return Path.Combine(PathHelper.FormsPath, "Documents/Generator/generator.html"); } }
        public static string ExtractFundBuilding { get { return Path.Combine(PathToDocTemplates, "extractFundBuilding.html"); } }
    }
}
