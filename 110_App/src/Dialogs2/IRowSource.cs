/*
 * COM-visible row access: a DataRow, an ArrayList chosen by a filtered flag, and a read/write
 * DataTable.
 */
using System.Collections;
using System.Data;
using System.Runtime.InteropServices;

namespace Dialogs2
{
    [ComVisible(true)]
    public interface IRowSource
    {
        DataRow Row();

        ArrayList Filtered(bool filtered);

        DataTable Table();

        void Table(DataTable table);
    }
}
