using System.Windows;
using log4net;

namespace DuplicateControl
{
    /// <summary>
    /// Duplicate-contact tool: the start window connects to the database, the main window searches
    /// contacts, compares duplicates and merges them.
    /// </summary>
    public partial class App : Application
    {
        internal static readonly ILog Logger = LogManager.GetLogger(typeof(App));
    }
}
