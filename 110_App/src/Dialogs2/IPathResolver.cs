/*
 * Sets, checks and removes string paths, and returns the owning INodeContainer through Parent.
 */
using System.Runtime.InteropServices;

namespace Dialogs2
{
    [ComVisible(true)]
    public interface IPathResolver
    {
        INodeContainer Parent();

        void Path(string path);

        bool Exists(string path);

        bool Remove(string path);
    }
}
