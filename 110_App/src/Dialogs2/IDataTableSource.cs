/*
 * A node with a read/write object value that points back to its INodeContainer through Source.
 */
using System.Runtime.InteropServices;

namespace Dialogs2
{
    [ComVisible(true)]
    public interface IDataTableSource
    {
        INodeContainer Source();

        object Value();

        void Value(object value);
    }
}
