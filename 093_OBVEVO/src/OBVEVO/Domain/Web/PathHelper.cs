/*
 * Builds file system paths for HTML form files. It takes the directory of the running assembly,
 * adds html\Forms, and then adds a caller's relative path.
 */
namespace OBVEVO.Domain.Web
{
    using System.IO;
    using System.Reflection;

    public class PathHelper
    {
        private const string FORMS_PATH = @"html\Forms";

        public static string ApplicationPath
        {
            get
            {
                return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }
        }

        public static string FormsPath
        {
            get
            {
                return Path.Combine(ApplicationPath, FORMS_PATH);
            }
        }

        /// <summary>
        /// If path is absolute, Path.Combine returns it as is and FormsPath is dropped.
        /// </summary>
        public static string GetPath(string path)
        {
            return Path.Combine(FormsPath, path);
        }
    }
}
