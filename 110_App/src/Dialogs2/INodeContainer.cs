/*
 * Holds a settable IPathResolver for its children and a settable IDataTableSource node, linking
 * the three Dialogs2 node interfaces.
 */
using System.Runtime.InteropServices;

namespace Dialogs2
{
    [ComVisible(true)]
    public interface INodeContainer
    {
        IPathResolver Children();

        void Children(IPathResolver children);

        IDataTableSource Node();

        void Node(IDataTableSource node);
    }
}
