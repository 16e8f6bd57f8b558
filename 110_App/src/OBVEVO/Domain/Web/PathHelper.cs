/*
 * Builds file paths under the html\Forms folder next to the executing assembly by joining that
 * folder with the caller's relative path.
 */
using System.IO;
using System.Reflection;

namespace OBVEVO.Domain.Web
{
    public class PathHelper
    {
        private const string HTML_FORMS = @"html\Forms";

        /// <summary>
        /// Recomputed on each access from the location of the executing assembly.
        /// </summary>
        public static string ApplicationPath => Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

        public static string FormsPath => Path.Combine(ApplicationPath, HTML_FORMS);

        public static string GetPath(string path) => Path.Combine(FormsPath, path);
    }
}
